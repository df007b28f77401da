using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Web.Services.Protocols;

namespace Connectivity.Proxies.Utils
{
	/// <summary>
	/// Signs in again for a context whose ticket the server refused; true when the context now
	/// holds a fresh ticket.
	/// </summary>
	public delegate bool ReSignInHandler(SecurityContext expired);

	/// <summary>
	/// Calls a proxy's web method by name and waits for its answer. When the server refuses the
	/// ticket (error code 300) and a re-sign-in is registered, it signs in again and repeats the
	/// call once with the new ticket.
	/// </summary>
	public class SyncWebService
	{
		/// <summary>
		/// SecurityErrCodes.BadAuthenticationToken: the ticket is unknown or expired.
		/// </summary>
		private const string BAD_TICKET_CODE = "300";

		/// <summary>
		/// The re-sign-in, set by the security service client once a sign-in is remembered.
		/// </summary>
		public static ReSignInHandler ReSignIn;

		private ISecurityService m_service;

		public SyncWebService(ISecurityService service)
		{
			m_service = service;
		}

		/// <summary>
		/// Calls the method op with args and returns its result.
		/// </summary>
		public object CallMethod(string op, params object[] args)
		{
			object outArgs = null;
			return CallMethod(op, args, ref outArgs);
		}

		/// <summary>
		/// Calls the method op with args; outArgs leaves with the values of its out parameters in order.
		/// </summary>
		public object CallMethod(string op, object[] args, ref object outArgs)
		{
			if (args == null)
				args = new object[0];
			MethodInfo method = FindMethod(op, args.Length);
			try
			{
				return Invoke(method, args, ref outArgs);
			}
			catch (SoapException e)
			{
				ReSignInHandler reSignIn = ReSignIn;
				if (reSignIn == null || m_service.SecurityContext == null || SoapExceptionParser.GetErrorCode(e) != BAD_TICKET_CODE)
					throw;
				if (!reSignIn(m_service.SecurityContext))
					throw;
			}
			m_service.UpdateSecurityHeaderValue();
			return Invoke(method, args, ref outArgs);
		}

		private MethodInfo FindMethod(string op, int inCount)
		{
			foreach (MethodInfo method in m_service.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance))
			{
				if (method.Name != op)
					continue;
				int count = 0;
				foreach (ParameterInfo parameter in method.GetParameters())
				{
					if (!parameter.IsOut)
						count++;
				}
				if (count == inCount)
					return method;
			}
			throw new MissingMethodException(m_service.GetType().FullName, op);
		}

		private object Invoke(MethodInfo method, object[] args, ref object outArgs)
		{
			ParameterInfo[] parameters = method.GetParameters();
			object[] callArgs = new object[parameters.Length];
			int next = 0;
			for (int i = 0; i < parameters.Length; i++)
			{
				if (!parameters[i].IsOut)
					callArgs[i] = args[next++];
			}
			object result;
			try
			{
				result = method.Invoke(m_service, callArgs);
			}
			catch (TargetInvocationException e)
			{
				ExceptionDispatchInfo.Capture(e.InnerException).Throw();
				throw;
			}
			List<object> outValues = new List<object>();
			for (int i = 0; i < parameters.Length; i++)
			{
				if (parameters[i].IsOut)
					outValues.Add(callArgs[i]);
			}
			if (outValues.Count > 0)
				outArgs = outValues.ToArray();
			return result;
		}
	}
}
