using System;
using System.IO;
using System.Net;
using System.Collections.Generic;
using System.Web;

namespace Connectivity.Core.Util
{
	/// <summary>
	/// Shared helpers: per-call data, server and machine names, the web services folder and CRC-32.
	/// </summary>
	public static class Utilities
	{
		// The data of the call running on this thread, one slot per type. Kept per thread rather
		// than in the remoting CallContext: a call into a [Service] object is dispatched with the
		// call context captured when it was made, so what its sink sets there would not reach it.
		[ThreadStatic]
		private static Dictionary<Type, object> s_callData;

		/// <summary>
		/// Reads the value of type T kept for the current call (one slot per type).
		/// </summary>
		public static T GetCallcontextData<T>()
		{
			object data;
			if (s_callData == null || !s_callData.TryGetValue(typeof(T), out data))
				return default(T);
			return (T)data;
		}

		/// <summary>
		/// Keeps the value of type T for the current call; a null value empties the slot.
		/// </summary>
		public static void SetCallcontextData<T>(T data)
		{
			if (data == null)
			{
				if (s_callData != null)
					s_callData.Remove(typeof(T));
			}
			else
			{
				if (s_callData == null)
					s_callData = new Dictionary<Type, object>();
				s_callData[typeof(T)] = data;
			}
		}

		/// <summary>
		/// The folder of the running web application, or an empty string outside one.
		/// </summary>
		public static string FindWebServicesDirectory()
		{
			string path = null;
			try
			{
				path = HttpRuntime.AppDomainAppPath;
			}
			catch (Exception)
			{
			}
			return path == null ? string.Empty : path;
		}

		/// <summary>
		/// True when the host name names this machine (its name, localhost or one of its addresses).
		/// </summary>
		public static bool IsLocalMachine(string hostName)
		{
			if (hostName == null || hostName.Length == 0)
				return false;
			if (string.Compare(hostName, Environment.MachineName, true) == 0 ||
				string.Compare(hostName, "localhost", true) == 0 || hostName == ".")
				return true;
			try
			{
				IPAddress[] hostAddresses = Dns.GetHostAddresses(hostName);
				IPAddress[] localAddresses = Dns.GetHostAddresses(Dns.GetHostName());
				foreach (IPAddress address in hostAddresses)
				{
					if (IPAddress.IsLoopback(address))
						return true;
					foreach (IPAddress local in localAddresses)
					{
						if (address.Equals(local))
							return true;
					}
				}
			}
			catch (Exception)
			{
			}
			return false;
		}

		/// <summary>
		/// The name of the machine this server runs on.
		/// </summary>
		public static string GetServerName()
		{
			return Environment.MachineName;
		}

		public static int CalcCRC32(Stream stream)
		{
			long size;
			return CalcCRC32(stream, out size);
		}

		/// <summary>
		/// CRC-32 (IEEE 802.3) of the stream from its current position to its end; a seekable
		/// stream is put back where it was, so the caller can still read it whole.
		/// </summary>
		public static int CalcCRC32(Stream stream, out long size)
		{
			long start = stream.CanSeek ? stream.Position : 0;
			uint crc = 0xFFFFFFFF;
			byte[] buffer = new byte[65536];
			int read;
			size = 0;
			while ((read = stream.Read(buffer, 0, buffer.Length)) > 0)
			{
				for (int i = 0; i < read; i++)
				{
					crc = s_crcTable[(crc ^ buffer[i]) & 0xFF] ^ (crc >> 8);
				}
				size += read;
			}
			if (stream.CanSeek)
			{
				stream.Position = start;
			}
			return unchecked((int)(crc ^ 0xFFFFFFFF));
		}

		private static readonly uint[] s_crcTable = MakeCrcTable();

		private static uint[] MakeCrcTable()
		{
			uint[] table = new uint[256];
			for (uint n = 0; n < 256; n++)
			{
				uint c = n;
				for (int k = 0; k < 8; k++)
				{
					c = (c & 1) != 0 ? 0xEDB88320 ^ (c >> 1) : c >> 1;
				}
				table[n] = c;
			}
			return table;
		}
	}
}
