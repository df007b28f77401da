/*
 * Drives the services of one SiteHost shared by the class over HTTP. Two SOAP calls check a plain
 * answer and an encoded fault, and a GET checks the command file built from query parameters. A
 * last test starts a separate host over a broken site copy and checks that the failed start yields
 * status 500.
 */
using System;
using System.IO;
using System.Net;
using System.Xml;
using BackEnd.Tests;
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

		/// <summary>
		/// Finds the first element of that local name anywhere in the document, ignoring
		/// namespaces, and returns its text, or null when there is none.
		/// </summary>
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

			// The message carries the answer and the host's output, so a failing call shows what
			// the server wrote.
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

		// A site whose Application_Start throws (a facility whose key isn't the code's: refused) answers
		// each page with ASP.NET's error page, 500, instead of hanging.
		[Fact]
		public void A_site_whose_application_fails_to_start_answers_every_page_with_500()
		{
			string site = Path.Combine(Path.GetTempPath(), "webtest_" + Guid.NewGuid().ToString("N").Substring(0, 6));
			SiteServer.Copy(Path.Combine(SiteServer.Root(), "022_ConnectivityWebServices", "site"), site);
			string config = Path.Combine(site, "web.config");
			// Inserts one more facility as the first child of the facilities element in the copied
			// web.config.
			File.WriteAllText(config, File.ReadAllText(config).Replace("<facilities>", "<facilities><facility name=\"Nothing\" displayname=\"Nothing\" key=\"wrong\" />"));
			int port = SiteServer.FreePort();
			using (SiteServer server = new SiteServer(typeof(WebHost.Program).Assembly.Location, site, port))
			{
				// The host still reports ready; the failure shows only when a page is requested.
				Assert.True(server.Ready(), server.Output);
				foreach (string page in new[] { "InformationService.asmx", "EntityDataCommandRequest.aspx" })
				{
					HttpWebRequest request = (HttpWebRequest)WebRequest.Create("http://127.0.0.1:" + port + "/AutodeskDM/Services/" + page);
					request.Timeout = 60000;
					// GetResponse throws WebException on a 500, and the exception's Response
					// carries the status.
					WebException refused = Assert.Throws<WebException>(() => request.GetResponse());
					Assert.Equal(HttpStatusCode.InternalServerError, ((HttpWebResponse)refused.Response).StatusCode);
				}
			}
			Directory.Delete(site, true);
		}
	}
}
