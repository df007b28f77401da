// Stands in for Microsoft.Web.Services3.WebServicesClientProtocol (WSE 3.0 client proxy base).
using System.Web.Services.Protocols;

namespace Microsoft.Web.Services3
{
	/// <summary>
	/// Base of the WSE-enabled SOAP client proxies. Messages go as plain SOAP over HTTP; MTOM is not
	/// used here, so RequireMtom is false unless a caller sets it.
	/// </summary>
	public class WebServicesClientProtocol : SoapHttpClientProtocol
	{
		private bool m_requireMtom;

		public bool RequireMtom
		{
			get { return m_requireMtom; }
			set { m_requireMtom = value; }
		}
	}
}
