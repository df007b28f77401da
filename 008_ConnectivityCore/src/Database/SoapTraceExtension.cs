/*
 * SOAP extension whose hooks do nothing: both GetInitializer overloads return null, Initialize
 * ignores that value, and ProcessMessage leaves every message stage untouched, so registering it
 * does not change SOAP traffic.
 */
using System;
using System.Data.SqlClient;
using System.Web.Services.Protocols;

using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Database
{
	#region TRACE EXTENSION

	#region EXTENSION CLASS

	public class SoapTraceExtension : SoapExtension
	{
		public override object GetInitializer(Type t)
		{
			return null;
		}

		public override object GetInitializer(LogicalMethodInfo i, SoapExtensionAttribute a)
		{
			return null;
		}

		public override void Initialize(object initializer)
		{
		}

		#region CONSTRUCTORS

		public SoapTraceExtension()
		{
		}

		#endregion

		#region METHODS

		public override void ProcessMessage(SoapMessage message)
		{
		}

		#endregion
	}

	#endregion

	#endregion
}
