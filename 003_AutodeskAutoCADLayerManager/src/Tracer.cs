/*
 * A remoting proxy that forwards calls to the wrapped object. Field get and set messages are
 * handled by reflection: it searches the server's type, then each base type, for an instance field
 * of the given name, public or not. All other calls run on the server through
 * RemotingServices.ExecuteMessage.
 */
using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Reflection;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class Tracer : RealProxy
	{
		public Tracer(MarshalByRefObject o) : base(o.GetType())
		{
			AttachServer(o);
		}

		public override IMessage Invoke(IMessage msg)
		{
			IMethodCallMessage call = (IMethodCallMessage) msg;

			if (call.MethodName == "FieldSetter")
			{
				Type t = GetUnwrappedServer().GetType();
				FieldInfo field = null;
				while (field == null)
				{
					field = t.GetField((string) call.InArgs[1], BindingFlags.Instance|BindingFlags.NonPublic|BindingFlags.Public);
					t = t.BaseType;
				}
				field.SetValue(GetUnwrappedServer(), call.InArgs[2]);
				// A setter returns no value and zero out arguments.
				return new ReturnMessage(null, call.InArgs, 0, call.LogicalCallContext, call);
			}
   
			if (call.MethodName == "FieldGetter")
			{
				Type t = GetUnwrappedServer().GetType();
				FieldInfo field = null;
				while (field == null)
				{
					field = t.GetField((string) call.InArgs[1], BindingFlags.Instance|BindingFlags.NonPublic|BindingFlags.Public);
					t = t.BaseType;
				}
				object val = field.GetValue(GetUnwrappedServer());
				object[] outArgs = call.InArgs;
				// InArgs[2] is overwritten with the field value and returned as the single out
				// argument.
				outArgs[2] = val;
				return new ReturnMessage(null, outArgs, 1, call.LogicalCallContext, call);
			}


			IMethodReturnMessage res = RemotingServices.ExecuteMessage(GetUnwrappedServer(), call);
 
			return res;
 
		}
	}
}
