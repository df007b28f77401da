// Stands in for WSE 3.0's Microsoft.Web.Services3.RequestSoapContext (server side): the context of the SOAP request being served.
using System.Web;

namespace Microsoft.Web.Services3
{
	public sealed class RequestSoapContext
	{
		private RequestSoapContext()
		{
		}

		/// <summary>
		/// The context of the current request when it is a SOAP request (a POST carrying a SOAPAction header
		/// or a SOAP 1.2 body); null otherwise.
		/// </summary>
		public static RequestSoapContext Current
		{
			get
			{
				HttpContext http = HttpContext.Current;
				if (http == null)
					return null;
				HttpRequest request = http.Request;
				if (request.HttpMethod != "POST")
					return null;
				string contentType = request.ContentType ?? string.Empty;
				if (request.Headers["SOAPAction"] != null || contentType.StartsWith("application/soap+xml"))
					return new RequestSoapContext();
				return null;
			}
		}
	}
}
