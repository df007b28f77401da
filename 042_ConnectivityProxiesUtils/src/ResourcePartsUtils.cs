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

		/// <summary>
		/// Size of one uploaded piece (1 MB).
		/// </summary>
		public static long FileReadBufferSizeInBytes
		{
			get { return 1024L * 1024; }
		}

		/// <summary>
		/// A new, empty directory for the parts of one transfer.
		/// </summary>
		public static string GetChunkingTempDir()
		{
			string dir = Path.Combine(Path.GetTempPath(), "chunks-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			return dir;
		}

		/// <summary>
		/// The next count bytes of the stream from its current position (fewer at its end).
		/// </summary>
		public static byte[] GetFileBytes(FileStream stream, long count)
		{
			byte[] bytes = new byte[count];
			int read = 0;
			while (read < count)
			{
				int n = stream.Read(bytes, read, (int)(count - read));
				if (n <= 0)
					break;
				read += n;
			}
			if (read < count)
				Array.Resize(ref bytes, read);
			return bytes;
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
