using System;

namespace Connectivity.Common.Utils
{
	public class Path
	{
		/// <summary>
		/// Whether the file name ends in one of the extensions (".dwg" or "dwg"), ignoring case.
		/// </summary>
		public static bool HasExtension(string fileName, params string[] extensions)
		{
			string extension = System.IO.Path.GetExtension(fileName);
			if (extension == null || extension.Length == 0)
				return false;
			foreach (string candidate in extensions)
			{
				if (candidate == null)
					continue;
				string dotted = candidate.StartsWith(".") ? candidate : "." + candidate;
				if (String.Compare(extension, dotted, StringComparison.OrdinalIgnoreCase) == 0)
					return true;
			}
			return false;
		}
	}
}
