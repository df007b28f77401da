using System;
using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace Connectivity.Core.Replication.SiteServiceProxy
{
	/// <summary>
	/// SOAP client of the site service (022 SiteService.asmx), written to its contract: the
	/// signed sign-in that returns the security header and the ranged resource download.
	/// </summary>
	[WebServiceBinding(Name = "SiteServiceSoap", Namespace = SiteServiceWse.ServiceNamespace)]
	public class SiteServiceWse : SoapHttpClientProtocol
	{
		internal const string ServiceNamespace = "http://AutodeskDM/Services/Site/01/02/2007/";

		private SecurityHeader securityHeaderValueField;

		public SiteServiceWse()
		{
			this.Url = "http://localhost/AutodeskDM/Services/SiteService.asmx";
		}

		public SecurityHeader SecurityHeaderValue
		{
			get { return this.securityHeaderValueField; }
			set { this.securityHeaderValueField = value; }
		}

		/// <summary>
		/// MTOM encoding is not available to this client; binary parts travel inline (base64).
		/// </summary>
		public bool RequireMtom
		{
			get { return false; }
		}

		[SoapHeader("SecurityHeaderValue")]
		[SoapDocumentMethod(ServiceNamespace + "DownloadResource", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace,
			Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		[return: XmlElement(DataType = "base64Binary")]
		public byte[] DownloadResource(long resourceid, long versionid, int version, string extension, long firstByte, long lastByte)
		{
			object[] results = this.Invoke("DownloadResource", new object[] { resourceid, versionid, version, extension, firstByte, lastByte });
			return (byte[])results[0];
		}

		[SoapHeader("SecurityHeaderValue", Direction = SoapHeaderDirection.Out)]
		[SoapDocumentMethod(ServiceNamespace + "SignInSite", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace,
			Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public void SignInSite(string fromsite, [XmlElement(DataType = "base64Binary")] byte[] data,
			[XmlElement(DataType = "base64Binary")] byte[] signature, Guid knowledgeguid)
		{
			this.Invoke("SignInSite", new object[] { fromsite, data, signature, knowledgeguid });
		}
	}

	/// <summary>
	/// The site service's security header: the signed-in user and ticket.
	/// </summary>
	[XmlType(Namespace = SiteServiceWse.ServiceNamespace)]
	[XmlRoot(Namespace = SiteServiceWse.ServiceNamespace, IsNullable = false)]
	public class SecurityHeader : SoapHeader
	{
		private string ticketField;
		private long userIdField;

		public string Ticket
		{
			get { return this.ticketField; }
			set { this.ticketField = value; }
		}

		public long UserId
		{
			get { return this.userIdField; }
			set { this.userIdField = value; }
		}
	}

	public class DownloadResourceCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal DownloadResourceCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
			: base(exception, cancelled, userState)
		{
			this.results = results;
		}

		public byte[] Result
		{
			get
			{
				this.RaiseExceptionIfNecessary();
				return (byte[])this.results[0];
			}
		}
	}
}
