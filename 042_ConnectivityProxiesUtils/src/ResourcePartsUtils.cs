using System;
using System.IO;

namespace Connectivity.Proxies.Utils
{
	/// <summary>
	/// Transfers of large files in parts: the part size, part file names and putting the parts
	/// back together.
	/// </summary>
	public static class ResourcePartsUtils
	{
		private const string CHUNK_FILE_PREFIX = "part";

		/// <summary>
		/// Size of one downloaded part (4 MB).
		/// </summary>
		public static long PartSizeInBytes
		{
			get { return 4L * 1024 * 1024; }
		}

		public static string BuildChunkFileName(int partNumber)
		{
			return CHUNK_FILE_PREFIX + partNumber.ToString("D6");
		}

		/// <summary>
		/// Concatenates the parts 1..partTotal found in tmpDir into downloadToPath/fileName.
		/// </summary>
		public static void RebuildFileFromParts(string fileName, int partTotal, int partSize, string downloadToPath, string tmpDir)
		{
			Directory.CreateDirectory(downloadToPath);
			using (FileStream target = new FileStream(Path.Combine(downloadToPath, fileName), FileMode.Create, FileAccess.Write))
			{
				for (int part = 1; part <= partTotal; part++)
				{
					using (FileStream source = File.OpenRead(Path.Combine(tmpDir, BuildChunkFileName(part))))
					{
						source.CopyTo(target);
					}
				}
			}
		}

		public static void CleanupTempDir(string dir)
		{
			if (Directory.Exists(dir))
				Directory.Delete(dir, true);
		}
	}
}
