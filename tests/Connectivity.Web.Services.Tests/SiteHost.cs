/*
 * Starts one web host process over a site folder on a free local port and gives helpers to post
 * SOAP calls or plain GETs to its services URL. The constructor fails with the host's output if
 * the host never becomes ready, and Dispose stops the process.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;
using BackEnd.Tests;

namespace Connectivity.Web.Services.Tests
{
	// Runs the web host over 022's site on a free port for the tests of one class, as scripts/server.sh does.
	public sealed class SiteHost : IDisposable
	{
		readonly SiteServer m_server;

		public string BaseUrl { get; private set; }

		public SiteHost()
		{
			string site = Path.Combine(SiteServer.Root(), "022_ConnectivityWebServices", "site");
			int port = SiteServer.FreePort();
			m_server = new SiteServer(typeof(WebHost.Program).Assembly.Location, site, port);
			if (!m_server.Ready())
				throw new Exception("web host did not start: " + Output);
			BaseUrl = "http://127.0.0.1:" + port + "/AutodeskDM/Services/";
		}

		public string Output
		{
			get { return m_server.Output; }
		}

		// Posts a SOAP 1.1 request and returns the status and the answer's envelope.
		public HttpStatusCode Soap(string service, string ns, string method, string bodyXml, out XmlDocument answer)
		{
			// The SOAPAction joins namespace and method with one slash: a namespace without a
			// trailing slash gets one added, and one ending in "/" is used as is.
			HttpWebResponse response = SiteServer.Soap(BaseUrl + service, ns + (ns.EndsWith("/") ? "" : "/") + method, ns, method, bodyXml, null, 120000);
			using (response)
			{
				answer = new XmlDocument();
				answer.Load(response.GetResponseStream());
				return response.StatusCode;
			}
		}

		public string Get(string relativeUrl, out HttpStatusCode status)
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(BaseUrl + relativeUrl);
			request.Timeout = 120000;
			HttpWebResponse response;
			try { response = (HttpWebResponse)request.GetResponse(); }
			catch (WebException e) when (e.Response != null) { response = (HttpWebResponse)e.Response; }
			using (response)
			using (StreamReader reader = new StreamReader(response.GetResponseStream()))
			{
				status = response.StatusCode;
				return reader.ReadToEnd();
			}
		}

		public void Dispose()
		{
			m_server.Dispose();
		}
	}
}
