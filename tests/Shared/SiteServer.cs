using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace BackEnd.Tests
{
	// What the tests' own servers share: the repository's root, a copy of the site, a free port, the
	// web host serving a site (its output kept) and SOAP 1.1 posts. Each test project compiles this file.
	public sealed class SiteServer : IDisposable
	{
		readonly Process m_process;
		readonly StringBuilder m_output = new StringBuilder();
		readonly ManualResetEvent m_ready = new ManualResetEvent(false);

		// Starts the web host (webHost: its exe) over the site on the port; Ready waits until it serves.
		public SiteServer(string webHost, string site, int port)
		{
			ProcessStartInfo start = new ProcessStartInfo("mono",
				"\"" + webHost + "\" --site \"" + site + "\" --port " + port);
			start.UseShellExecute = false;
			start.RedirectStandardOutput = true;
			start.RedirectStandardError = true;
			m_process = Process.Start(start);
			m_process.OutputDataReceived += (s, e) => { lock (m_output) m_output.AppendLine(e.Data); if (e.Data != null && e.Data.StartsWith("Serving")) m_ready.Set(); };
			m_process.ErrorDataReceived += (s, e) => { lock (m_output) m_output.AppendLine(e.Data); };
			m_process.BeginOutputReadLine();
			m_process.BeginErrorReadLine();
		}

		public string Output
		{
			get { lock (m_output) return m_output.ToString(); }
		}

		// Whether the host serves within a minute.
		public bool Ready()
		{
			return m_ready.WaitOne(60000);
		}

		// The folder of BackEnd.slnx above the tests' output.
		public static string Root()
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(root, "BackEnd.slnx")))
				root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
			return root;
		}

		public static int FreePort()
		{
			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			return port;
		}

		public static void Copy(string from, string to)
		{
			Directory.CreateDirectory(to);
			foreach (string file in Directory.GetFiles(from))
				File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
			foreach (string dir in Directory.GetDirectories(from))
				Copy(dir, Path.Combine(to, Path.GetFileName(dir)));
		}

		// Posts a SOAP 1.1 request (a soap:Header when headerXml isn't null) with the SOAPAction given;
		// returns the response, a fault's too. The caller disposes it.
		public static HttpWebResponse Soap(string url, string action, string ns, string method, string bodyXml, string headerXml, int timeout)
		{
			string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
				"<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" + (headerXml == null ? "" : "<soap:Header>" + headerXml + "</soap:Header>") + "<soap:Body>" +
				"<" + method + " xmlns=\"" + ns + "\">" + bodyXml + "</" + method + "></soap:Body></soap:Envelope>";
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
			request.Method = "POST";
			request.ContentType = "text/xml; charset=utf-8";
			request.Headers.Add("SOAPAction", "\"" + action + "\"");
			request.Timeout = timeout;
			byte[] bytes = Encoding.UTF8.GetBytes(envelope);
			using (Stream s = request.GetRequestStream())
				s.Write(bytes, 0, bytes.Length);
			try { return (HttpWebResponse)request.GetResponse(); }
			catch (WebException e) when (e.Response != null) { return (HttpWebResponse)e.Response; }
		}

		public void Dispose()
		{
			try { if (!m_process.HasExited) m_process.Kill(); } catch (Exception) { }
			m_process.WaitForExit(10000);
		}
	}
}
