using System;
using System.IO;

namespace Connectivity.Proxies.Utils
{
	/// <summary>
	/// Helpers for the web service proxies: pointing a proxy at a host, its timeout, saving what
	/// it returns.
	/// </summary>
	public static class SecurityUtilities
	{
		/// <summary>
		/// The URL with its host (and port) replaced by host, which may carry ":port".
		/// </summary>
		public static string AdjustWebMethodUrlHostName(string url, string host)
		{
			if (host == null || host.Length == 0)
				return url;
			UriBuilder builder = new UriBuilder(url);
			int colon = host.LastIndexOf(':');
			int port;
			if (colon > 0 && int.TryParse(host.Substring(colon + 1), out port))
			{
				builder.Host = host.Substring(0, colon);
				builder.Port = port;
			}
			else
			{
				builder.Host = host;
			}
			return builder.Uri.AbsoluteUri;
		}

		/// <summary>
		/// The timeout for a proxy call: the proxy's own.
		/// </summary>
		public static int GetWebMethodTimeout(int timeout)
		{
			return timeout;
		}

		/// <summary>
		/// Writes the bytes to dir/fileName, making dir first; null bytes give an empty file.
		/// </summary>
		public static void SaveFileToDisk(byte[] data, string dir, string fileName)
		{
			Directory.CreateDirectory(dir);
			File.WriteAllBytes(Path.Combine(dir, fileName), data == null ? new byte[0] : data);
		}

		/// <summary>
		/// The whole content of the file at path.
		/// </summary>
		public static byte[] GetFileStream(string path)
		{
			return File.ReadAllBytes(path);
		}
	}
}
