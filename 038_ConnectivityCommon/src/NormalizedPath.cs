using System;
using System.IO;

namespace Connectivity.Common
{
	/// <summary>
	/// The one form of a local path that the server is told about at check-out.
	/// </summary>
	public class NormalizedPath
	{
		/// <summary>
		/// The absolute form of path, with "." and ".." resolved against the current directory.
		/// </summary>
		public static string GetNormalizedPath(string path)
		{
			return Path.GetFullPath(path);
		}
	}
}
