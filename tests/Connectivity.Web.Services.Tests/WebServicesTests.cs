using System.Net;
using System.Xml;
using Xunit;

namespace Connectivity.Web.Services.Tests
{
	public class WebServicesTests : IClassFixture<SiteHost>
	{
		const string InformationNs = "http://AutodeskDM/Services/InformationService";
		const string AdminNs = "http://AutodeskDM/Services/AdminService/01/02/2007/";

		readonly SiteHost m_host;

		public WebServicesTests(SiteHost host)
		{
			m_host = host;
		}

		static string Text(XmlDocument doc, string localName)
		{
			XmlNode node = doc.SelectSingleNode("//*[local-name()='" + localName + "']");
			return node == null ? null : node.InnerText;
		}

		[Fact]
		public void InformationService_GetServerName_answers_over_soap()
		{
			XmlDocument answer;
			HttpStatusCode status = m_host.Soap("InformationService.asmx", InformationNs, "GetServerName", "", out answer);

			Assert.True(status == HttpStatusCode.OK, answer.OuterXml + m_host.Output);
			Assert.False(string.IsNullOrEmpty(Text(answer, "GetServerNameResult")));
		}

		[Fact]
		public void AdminService_without_sign_in_answers_the_encoded_fault()
		{
			XmlDocument answer;
			HttpStatusCode status = m_host.Soap("AdminService.asmx", AdminNs, "GetAllUsers", "", out answer);

			Assert.Equal(HttpStatusCode.InternalServerError, status);
			// CoreErrCodes.TransactionInvalidPrincipal: the anonymous principal may not call it.
			Assert.Equal("106", Text(answer, "faultstring"));
		}

		[Fact]
		public void EntityDataCommandRequest_sends_the_command_file_for_the_query()
		{
			HttpStatusCode status;
			string acr = m_host.Get("EntityDataCommandRequest.aspx?Vault=Vault1&ObjectType=File&ObjectID=12,13&Command=Open", out status);

			Assert.Equal(HttpStatusCode.OK, status);
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(acr);
			Assert.Equal(new System.Uri(m_host.BaseUrl).Authority, Text(doc, "Server"));
			Assert.Equal("Vault1", Text(doc, "Vault"));
			Assert.Equal("File", doc.SelectSingleNode("//*[local-name()='Operation']/@ObjectType").Value);
			Assert.Equal("12,13", Text(doc, "ObjectID"));
			Assert.Equal("Open", Text(doc, "Command"));
		}
	}
}
