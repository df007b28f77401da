// Stands in for the web server (IIS): one request handed to ASP.NET with its verb, headers and body.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace WebHost
{
	public class Worker : SimpleWorkerRequest
	{
		readonly RequestData m_request;
		readonly ResponseData m_response = new ResponseData();
		readonly MemoryStream m_body = new MemoryStream();
		readonly ManualResetEvent m_done = new ManualResetEvent(false);
		readonly string m_path, m_query, m_filePath, m_pathInfo;

		public Worker(RequestData request)
			: base(string.Empty, string.Empty, TextWriter.Null)
		{
			m_request = request;
			string url = request.RawUrl;
			int q = url.IndexOf('?');
			m_path = HttpUtility.UrlDecode(q < 0 ? url : url.Substring(0, q));
			m_query = q < 0 ? string.Empty : url.Substring(q + 1);

			// The file is the longest leading part of the path that exists in the site; the
			// rest is the path info (as in "Service.asmx/Method").
			m_filePath = m_path;
			m_pathInfo = string.Empty;
			string appPath = HttpRuntime.AppDomainAppVirtualPath.TrimEnd('/');
			if (m_path.StartsWith(appPath + "/", StringComparison.OrdinalIgnoreCase))
			{
				string[] parts = m_path.Substring(appPath.Length + 1).Split('/');
				string prefix = appPath;
				for (int i = 0; i < parts.Length; i++)
				{
					prefix += "/" + parts[i];
					if (File.Exists(Physical(prefix)))
					{
						m_filePath = prefix;
						m_pathInfo = m_path.Substring(prefix.Length);
						break;
					}
				}
			}
		}

		string Physical(string virtualPath)
		{
			string appPath = HttpRuntime.AppDomainAppVirtualPath.TrimEnd('/');
			string relative = virtualPath.Length > appPath.Length ? virtualPath.Substring(appPath.Length + 1) : string.Empty;
			return Path.Combine(HttpRuntime.AppDomainAppPath, relative.Replace('/', Path.DirectorySeparatorChar));
		}

		string Header(string name)
		{
			for (int i = 0; i < m_request.HeaderNames.Length; i++)
				if (string.Equals(m_request.HeaderNames[i], name, StringComparison.OrdinalIgnoreCase))
					return m_request.HeaderValues[i];
			return null;
		}

		public ResponseData WaitForResponse()
		{
			m_done.WaitOne();
			m_response.Body = m_body.ToArray();
			return m_response;
		}

		public override string GetHttpVerbName() { return m_request.Verb; }
		public override string GetHttpVersion() { return m_request.Protocol; }
		public override string GetRawUrl() { return m_request.RawUrl; }
		public override string GetUriPath() { return m_path; }
		public override string GetFilePath() { return m_filePath; }
		public override string GetFilePathTranslated() { return Physical(m_filePath); }
		public override string GetPathInfo() { return m_pathInfo; }
		public override string GetQueryString() { return m_query; }
		public override byte[] GetQueryStringRawBytes() { return Encoding.ASCII.GetBytes(m_query); }
		public override string GetRemoteAddress() { return m_request.RemoteAddress; }
		public override int GetRemotePort() { return m_request.RemotePort; }
		public override string GetLocalAddress() { return m_request.LocalAddress; }
		public override int GetLocalPort() { return m_request.LocalPort; }

		public override string GetServerName()
		{
			string host = Header("Host");
			if (string.IsNullOrEmpty(host))
				return m_request.LocalAddress;
			int colon = host.LastIndexOf(':');
			return colon > 0 && host.IndexOf(']') < colon ? host.Substring(0, colon) : host;
		}

		public override string GetKnownRequestHeader(int index)
		{
			return Header(GetKnownRequestHeaderName(index));
		}

		public override string GetUnknownRequestHeader(string name)
		{
			return Header(name);
		}

		public override string[][] GetUnknownRequestHeaders()
		{
			List<string[]> unknown = new List<string[]>();
			for (int i = 0; i < m_request.HeaderNames.Length; i++)
				if (GetKnownRequestHeaderIndex(m_request.HeaderNames[i]) < 0)
					unknown.Add(new string[] { m_request.HeaderNames[i], m_request.HeaderValues[i] });
			return unknown.ToArray();
		}

		public override byte[] GetPreloadedEntityBody() { return m_request.Body; }
		public override int GetPreloadedEntityBodyLength() { return m_request.Body.Length; }
		public override int GetTotalEntityBodyLength() { return m_request.Body.Length; }
		public override bool IsEntireEntityBodyIsPreloaded() { return true; }
		/// <summary>
		/// Always 0 in this stub: the whole body counts as preloaded, whereas a real server can
		/// read the rest of a large body from the connection.
		/// </summary>
		public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

		public override void SendStatus(int statusCode, string statusDescription)
		{
			m_response.Status = statusCode;
			m_response.StatusDescription = statusDescription;
		}

		public override void SendKnownResponseHeader(int index, string value)
		{
			SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
		}

		public override void SendUnknownResponseHeader(string name, string value)
		{
			m_response.HeaderNames.Add(name);
			m_response.HeaderValues.Add(value);
		}

		public override void SendResponseFromMemory(byte[] data, int length)
		{
			m_body.Write(data, 0, length);
		}

		public override void SendResponseFromFile(string filename, long offset, long length)
		{
			using (FileStream file = File.OpenRead(filename))
			{
				if (length < 0)
					length = file.Length - offset;
				file.Seek(offset, SeekOrigin.Begin);
				byte[] buffer = new byte[length];
				int read = 0, n;
				while (read < length && (n = file.Read(buffer, read, (int)length - read)) > 0)
					read += n;
				m_body.Write(buffer, 0, read);
			}
		}

		public override void SendResponseFromFile(IntPtr handle, long offset, long length)
		{
			// A file handle as response is refused here, though a real server sends from it.
			throw new NotSupportedException();
		}

		/// <summary>
		/// Flushing sends nothing here: all output stays in memory until WaitForResponse, while a
		/// real server passes flushed output on to the client.
		/// </summary>
		public override void FlushResponse(bool finalFlush) { }

		// A request ASP.NET can't run (Application_Start threw) ends here, with its error page,
		// and not in EndOfRequest.
		public override void CloseConnection()
		{
			m_done.Set();
		}

		public override void EndOfRequest()
		{
			m_done.Set();
		}
	}
}
