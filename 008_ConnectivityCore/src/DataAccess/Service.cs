/*
 * Forces each instance of a class marked with this attribute into a new remoting context that
 * carries a ServiceMgmtContextProperty.
 */
using System;

using System.Runtime.Remoting;
using System.Runtime.Remoting.Activation;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Contexts;

namespace Connectivity.Core.DataAccess
{
	[AttributeUsage(AttributeTargets.Class)]
	public class Service: ContextAttribute
	{
		public Service() : base("Service") {}

		/// <summary>
		/// Returning false rejects every existing context, so the runtime always builds a new one
		/// for the instance.
		/// </summary>
		public override bool IsContextOK(Context ctx, IConstructionCallMessage ctor)
		{
			return false;
		}

		public override void GetPropertiesForNewContext(IConstructionCallMessage ctor)
		{
			ctor.ContextProperties.Add(new ServiceMgmtContextProperty());
		}

	}
}
