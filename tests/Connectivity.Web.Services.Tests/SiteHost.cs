using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml;

namespace Connectivity.Web.Services.Tests
{
	// Runs the web host over 022's site on a free port for the tests of one class, as scripts/server.sh does.
	public sealed class SiteHost : IDisposable
	{
		readonly Process m_process;
		readonly StringBuilder m_output = new StringBuilder();

		public string BaseUrl { get; private set; }

		public SiteHost()
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(root, "BackEnd.slnx")))
				root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
			string site = Path.Combine(root, "022_ConnectivityWebServices", "site");

			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();

			ProcessStartInfo start = new ProcessStartInfo("mono",
				"\"" + typeof(WebHost.Program).Assembly.Location + "\" --site \"" + site + "\" --port " + port);
			start.UseShellExecute = false;
			start.RedirectStandardOutput = true;
			start.RedirectStandardError = true;
			m_process = Process.Start(start);
			ManualResetEvent ready = new ManualResetEvent(false);
			m_process.OutputDataReceived += (s, e) => { lock (m_output) m_output.AppendLine(e.Data); if (e.Data != null && e.Data.StartsWith("Serving")) ready.Set(); };
			m_process.ErrorDataReceived += (s, e) => { lock (m_output) m_output.AppendLine(e.Data); };
			m_process.BeginOutputReadLine();
			m_process.BeginErrorReadLine();
			if (!ready.WaitOne(60000))
				throw new Exception("web host did not start: " + Output);
			BaseUrl = "http://127.0.0.1:" + port + "/AutodeskDM/Services/";
		}

		public string Output
		{
			get { lock (m_output) return m_output.ToString(); }
		}

		// Posts a SOAP 1.1 request and returns the status and the answer's envelope.
		public HttpStatusCode Soap(string service, string ns, string method, string bodyXml, out XmlDocument answer)
		{
			string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
				"<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" +
				"<" + method + " xmlns=\"" + ns + "\">" + bodyXml + "</" + method + "></soap:Body></soap:Envelope>";
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(BaseUrl + service);
			request.Method = "POST";
			request.ContentType = "text/xml; charset=utf-8";
			request.Headers.Add("SOAPAction", "\"" + ns + (ns.EndsWith("/") ? "" : "/") + method + "\"");
			request.Timeout = 120000;
			byte[] bytes = Encoding.UTF8.GetBytes(envelope);
			using (Stream s = request.GetRequestStream())
				s.Write(bytes, 0, bytes.Length);
			HttpWebResponse response;
			try { response = (HttpWebResponse)request.GetResponse(); }
			catch (WebException e) when (e.Response != null) { response = (HttpWebResponse)e.Response; }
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
			try { if (!m_process.HasExited) m_process.Kill(); } catch (Exception) { }
			m_process.WaitForExit(10000);
		}
	}
}
