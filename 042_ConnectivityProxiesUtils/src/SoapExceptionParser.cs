using System;
using System.Web.Services.Protocols;
using System.Xml;

namespace Connectivity.Proxies.Utils
{
	/// <summary>
	/// Reads the error code the server puts in a SOAP fault.
	/// </summary>
	public static class SoapExceptionParser
	{
		private const string FAULT_NAMESPACE = "http://faults.example/faultschema";

		/// <summary>
		/// The errorcode element of the fault detail, or the fault string when there is none.
		/// </summary>
		public static string GetErrorCode(SoapException e)
		{
			if (e.Detail != null)
			{
				XmlNamespaceManager ns = new XmlNamespaceManager(e.Detail.OwnerDocument != null ? e.Detail.OwnerDocument.NameTable : new NameTable());
				ns.AddNamespace("sl", FAULT_NAMESPACE);
				XmlNode code = e.Detail.SelectSingleNode(".//sl:errorcode", ns);
				if (code != null)
					return code.InnerText.Trim();
			}
			return e.Message;
		}
	}
}
