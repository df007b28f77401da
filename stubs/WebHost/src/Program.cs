// Stands in for the web server (IIS): serves an ASP.NET site folder on 127.0.0.1 through an HttpListener.
using System;
using System.IO;
using System.Net;
using System.Threading;
using System.Web.Hosting;

namespace WebHost
{
	public static class Program
	{
		public const string DefaultVirtualPath = "/AutodeskDM/Services";

		// WebHost.exe [--site DIR] [--port N] [--vpath /virtual/path]
		// The port falls back to BACKEND_WEB_PORT, then 8280; the site to BACKEND_WEB_SITE.
		public static int Main(string[] args)
		{
			string site = Environment.GetEnvironmentVariable("BACKEND_WEB_SITE");
			string port = Environment.GetEnvironmentVariable("BACKEND_WEB_PORT");
			string vpath = DefaultVirtualPath;
			for (int i = 0; i + 1 < args.Length; i += 2)
			{
				switch (args[i])
				{
					case "--site": site = args[i + 1]; break;
					case "--port": port = args[i + 1]; break;
					case "--vpath": vpath = args[i + 1]; break;
					default: Console.Error.WriteLine("usage: WebHost.exe [--site DIR] [--port N] [--vpath /path]"); return 2;
				}
			}
			if (string.IsNullOrEmpty(site) || !Directory.Exists(site))
			{
				Console.Error.WriteLine("site folder not found: " + site);
				return 2;
			}
			// The port defaults to 8280 here, where the default site in IIS listens on port 80.
			if (string.IsNullOrEmpty(port))
				port = "8280";
			site = Path.GetFullPath(site);
			// Relative paths in the site's configuration are taken from the site folder.
			Directory.SetCurrentDirectory(site);

			CopyHostToBin(site);
			s_site = site;
			s_vpath = vpath;
			s_host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), vpath, site);

			HttpListener listener = new HttpListener();
			listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
			listener.Start();
			Console.WriteLine("Serving " + site + " at http://127.0.0.1:" + port + vpath + "/");
			Console.Out.Flush();

			Console.CancelKeyPress += delegate { listener.Stop(); };
			while (listener.IsListening)
			{
				HttpListenerContext context;
				try { context = listener.GetContext(); }
				catch (HttpListenerException) { break; }
				catch (ObjectDisposedException) { break; }
				ThreadPool.QueueUserWorkItem(delegate { Serve(context); });
			}
			s_host.Stop();
			return 0;
		}

		static string s_site, s_vpath;
		static Host s_host;
		static readonly object s_hostLock = new object();

		// ASP.NET unloads the site's domain when web.config or bin/ change: a new one takes over.
		static Host Renew(Host unloaded)
		{
			lock (s_hostLock)
			{
				if (s_host == unloaded)
				{
					CopyHostToBin(s_site);
					s_host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), s_vpath, s_site);
				}
				return s_host;
			}
		}

		// Hands one request to the site's application domain and writes its answer back.
		static void Serve(HttpListenerContext context)
		{
			HttpListenerRequest request = context.Request;
			HttpListenerResponse response = context.Response;
			try
			{
				RequestData data = new RequestData();
				data.Verb = request.HttpMethod;
				data.RawUrl = request.RawUrl;
				data.Protocol = "HTTP/" + request.ProtocolVersion;
				data.RemoteAddress = request.RemoteEndPoint.Address.ToString();
				data.RemotePort = request.RemoteEndPoint.Port;
				data.LocalAddress = request.LocalEndPoint.Address.ToString();
				data.LocalPort = request.LocalEndPoint.Port;
				data.HeaderNames = request.Headers.AllKeys;
				data.HeaderValues = new string[data.HeaderNames.Length];
				for (int i = 0; i < data.HeaderNames.Length; i++)
					data.HeaderValues[i] = request.Headers[data.HeaderNames[i]];
				using (MemoryStream body = new MemoryStream())
				{
					if (request.HasEntityBody)
						request.InputStream.CopyTo(body);
					data.Body = body.ToArray();
				}

				Host host = s_host;
				ResponseData answer;
				try { answer = host.Process(data); }
				catch (AppDomainUnloadedException) { answer = Renew(host).Process(data); }

				response.StatusCode = answer.Status;
				if (!string.IsNullOrEmpty(answer.StatusDescription))
					response.StatusDescription = answer.StatusDescription;
				for (int i = 0; i < answer.HeaderNames.Count; i++)
				{
					string name = answer.HeaderNames[i], value = answer.HeaderValues[i];
					if (string.Equals(name, "Content-Type", StringComparison.OrdinalIgnoreCase))
						response.ContentType = value;
					else if (string.Equals(name, "Content-Length", StringComparison.OrdinalIgnoreCase) ||
					         string.Equals(name, "Transfer-Encoding", StringComparison.OrdinalIgnoreCase) ||
					         string.Equals(name, "Connection", StringComparison.OrdinalIgnoreCase) ||
					         string.Equals(name, "Keep-Alive", StringComparison.OrdinalIgnoreCase))
						continue;
					else
						response.AddHeader(name, value);
				}
				byte[] bytes = answer.Body;
				response.ContentLength64 = bytes.Length;
				if (request.HttpMethod != "HEAD")
					response.OutputStream.Write(bytes, 0, bytes.Length);
			}
			catch (Exception e)
			{
				Console.Error.WriteLine(e);
				try { response.StatusCode = 500; } catch (Exception) { }
			}
			finally
			{
				try { response.Close(); } catch (Exception) { }
			}
		}

		// ApplicationHost loads the host's assembly in the site's domain, which probes only the
		// site's bin/ folder: the host puts itself there (through a rename, so that a running
		// copy keeps its file).
		static void CopyHostToBin(string site)
		{
			string self = typeof(Program).Assembly.Location;
			string bin = Path.Combine(site, "bin");
			Directory.CreateDirectory(bin);
			string target = Path.Combine(bin, Path.GetFileName(self));
			byte[] own = File.ReadAllBytes(self);
			if (File.Exists(target) && SameBytes(own, File.ReadAllBytes(target)))
				return;
			string temp = target + "." + Guid.NewGuid().ToString("N") + ".tmp";
			File.WriteAllBytes(temp, own);
			if (File.Exists(target))
				File.Delete(target);
			File.Move(temp, target);
		}

		static bool SameBytes(byte[] a, byte[] b)
		{
			if (a.Length != b.Length)
				return false;
			for (int i = 0; i < a.Length; i++)
				if (a[i] != b[i])
					return false;
			return true;
		}
	}
}
