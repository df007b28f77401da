using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Web.Services.Protocols;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>Whether the check-in dialog is skipped (its settings used as they are).</summary>
	public static class ExplorerCheckInDialogOptions
	{
		public static bool Suppressed
		{
			get { return ExplorerApp.GlobalPreferences.Get("ExplorerCheckInDialogOptions", "Suppressed", false); }
			set { ExplorerApp.GlobalPreferences.Set("ExplorerCheckInDialogOptions", "Suppressed", value); }
		}
	}

	/// <summary>Which files the folder lists show: hidden files too when "show hidden files" is set.</summary>
	public static class HiddenFilesVisibility
	{
		public static File.Attributes Setting
		{
			get { return ExplorerApp.GlobalPreferences.Get("GeneralOptions", "ShowHiddenFiles", false) ? File.Attributes.Hidden : File.Attributes.None; }
		}
	}

	public static class UseLargeStatusIcons
	{
		public static bool Setting
		{
			get { return ExplorerApp.GlobalPreferences.Get("GeneralOptions", "UseLargeStatusIcons", false); }
		}
	}

	public static class ShowWorkingFolderInTitleBar
	{
		public static bool Setting
		{
			get { return ExplorerApp.GlobalPreferences.Get("GeneralOptions", "ShowWorkingFolderInTitleBar", true); }
		}
	}

	/// <summary>
	/// The local working folder of each vault folder: under the working folder root (a
	/// preference, by default "Vault" in the user's documents) at the folder's vault path.
	/// </summary>
	public class CurrentWorkingFolder
	{
		private static readonly CurrentWorkingFolder m_instance = new CurrentWorkingFolder();

		public static event EventHandler WorkingFolderRefreshed;

		public static CurrentWorkingFolder Instance
		{
			get { return m_instance; }
		}

		public string Root
		{
			get
			{
				string fallback = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Vault");
				return ExplorerApp.GlobalPreferences.Get("WorkingFolder", "Root", fallback);
			}
			set
			{
				ExplorerApp.GlobalPreferences.Set("WorkingFolder", "Root", value);
				EventHandler handler = WorkingFolderRefreshed;
				if (handler != null)
					handler(this, EventArgs.Empty);
			}
		}

		/// <summary>The local folder of a vault folder ("$/A/B" → root/A/B).</summary>
		public string Retrieve(string folderFullName)
		{
			string relative = (folderFullName ?? string.Empty).TrimStart('$').Trim('/');
			return relative.Length == 0 ? Root : Path.Combine(Root, relative.Replace('/', Path.DirectorySeparatorChar));
		}
	}

	/// <summary>Checksums of local files (CRC-32, as the server computes them), cached by path, size and time.</summary>
	public class LocalFileChecksumCache
	{
		private static readonly LocalFileChecksumCache m_instance = new LocalFileChecksumCache();
		private static readonly uint[] m_table = MakeTable();
		private readonly Hashtable m_cache = new Hashtable();

		public static LocalFileChecksumCache Instance
		{
			get { return m_instance; }
		}

		public long GetChecksum(string path)
		{
			FileInfo info = new FileInfo(path);
			if (!info.Exists)
				return 0;
			string key = info.FullName + "|" + info.Length + "|" + info.LastWriteTimeUtc.Ticks;
			object cached = m_cache[key];
			if (cached != null)
				return (long)cached;
			uint crc = 0xFFFFFFFF;
			using (Stream stream = info.OpenRead())
			{
				byte[] buffer = new byte[65536];
				int read;
				while ((read = stream.Read(buffer, 0, buffer.Length)) > 0)
				{
					for (int i = 0; i < read; i++)
						crc = m_table[(crc ^ buffer[i]) & 0xFF] ^ (crc >> 8);
				}
			}
			long checksum = unchecked((int)(crc ^ 0xFFFFFFFF));
			m_cache[key] = checksum;
			return checksum;
		}

		private static uint[] MakeTable()
		{
			uint[] table = new uint[256];
			for (uint n = 0; n < 256; n++)
			{
				uint c = n;
				for (int k = 0; k < 8; k++)
					c = (c & 1) != 0 ? 0xEDB88320 ^ (c >> 1) : c >> 1;
				table[n] = c;
			}
			return table;
		}
	}

	/// <summary>Vault folders by path, each read from the server once.</summary>
	public class FolderPathCache
	{
		private readonly Hashtable m_folders = new Hashtable();

		public FolderPathCache()
		{
		}

		public Folder GetFolderByPath(string path)
		{
			Folder folder = m_folders[path] as Folder;
			if (folder == null)
			{
				folder = Folders.GetFolderByPath(path);
				m_folders[path] = folder;
			}
			return folder;
		}
	}

	/// <summary>Reads thumbnails stored as a clipboard format (a device-independent bitmap or an image file's bytes).</summary>
	public static class ImageThumbnailUtil
	{
		public static Image ClipBoardFormatToImage(byte[] data)
		{
			if (data == null || data.Length == 0)
				return null;
			try
			{
				using (MemoryStream stream = new MemoryStream(data))
					return new Bitmap(Image.FromStream(stream));
			}
			catch (ArgumentException)
			{
				return null;
			}
		}
	}

	/// <summary>The document images (16x16), indexed in the explorer's stock list.</summary>
	public static class DocumentImages
	{
		public enum ImageIds16
		{
			File,
			FileCO,
			FileLock,
			FileMCO,
			File_LG,
			FileCO_LG,
			FileLock_LG,
			FileMCO_LG,
			Folder,
			FolderOpen,
			Vault
		}

		private static readonly Hashtable m_images = new Hashtable();

		public static Image GetImage(ImageIds16 id)
		{
			Image image = m_images[id] as Image;
			if (image == null)
			{
				switch (id)
				{
					case ImageIds16.File: case ImageIds16.File_LG: image = FrameworkImages.Draw(Color.SteelBlue, "f"); break;
					case ImageIds16.FileCO: case ImageIds16.FileCO_LG: image = FrameworkImages.Draw(Color.Firebrick, "o"); break;
					case ImageIds16.FileMCO: case ImageIds16.FileMCO_LG: image = FrameworkImages.Draw(Color.ForestGreen, "m"); break;
					case ImageIds16.FileLock: case ImageIds16.FileLock_LG: image = FrameworkImages.Draw(Color.DimGray, "L"); break;
					case ImageIds16.Folder: image = FrameworkImages.Draw(Color.Goldenrod, "F"); break;
					case ImageIds16.FolderOpen: image = FrameworkImages.Draw(Color.Gold, "F"); break;
					default: image = FrameworkImages.Draw(Color.DarkSlateBlue, "$"); break;
				}
				m_images[id] = image;
			}
			return image;
		}

		public static int GetImageIndex(ImageIds16 id)
		{
			return ExplorerApp.ImageManager.GetStockIndex(GetImage(id));
		}

		/// <summary>The image of a file's state: checked out (by this machine or another), locked, or checked in.</summary>
		public static ImageIds16 ForFile(File file)
		{
			if (file.Locked)
				return ImageIds16.FileLock;
			if (!file.CheckedOut)
				return ImageIds16.File;
			return string.Equals(file.CheckedOutMachine, Environment.MachineName, StringComparison.OrdinalIgnoreCase) ? ImageIds16.FileMCO : ImageIds16.FileCO;
		}
	}

	/// <summary>
	/// Answers a server's question whether a file kept at another site may be copied here: with
	/// allow set it may, else the user is asked.
	/// </summary>
	public class MultiSiteSyncProvider : Connectivity.Proxies.Document.DocumentServiceMethods.IMultiSiteSyncProvider
	{
		private readonly object m_owner;
		private readonly bool m_allow;

		public MultiSiteSyncProvider(object owner, bool allow)
		{
			m_owner = owner;
			m_allow = allow;
		}

		public bool AskToAllowSynchWithRemoteSite(object contextObject, string fileName)
		{
			if (m_allow)
				return true;
			return MessageBox.Show(m_owner as IWin32Window, "The file " + fileName + " is kept at another site. Copy it to this site?", "Multi-Site", MessageBoxButtons.YesNo) == DialogResult.Yes;
		}
	}

	/// <summary>A copy from another site was refused.</summary>
	public class MultiSyncException : Exception
	{
		public MultiSyncException(string message) : base(message)
		{
		}
	}

	/// <summary>Helpers of the document commands.</summary>
	public static class Utilities
	{
		/// <summary>The Document part's strings.</summary>
		public static class ResourceUtil
		{
			private static readonly Connectivity.Common.ResourceUtil m_util = new Connectivity.Common.ResourceUtil("Connectivity.Explorer.Document.Strings", typeof(Utilities).Assembly);

			public static string GetString(string key)
			{
				return m_util.GetString(key);
			}

			public static string Format(string key, params object[] args)
			{
				return m_util.Format(key, args);
			}
		}

		/// <summary>The one folder all the file versions are in (their first parent folder), or null when they differ.</summary>
		public static Folder FindCommonFolder(ArrayList fileVersions)
		{
			Folder common = null;
			if (fileVersions == null)
				return null;
			foreach (FileVersion version in fileVersions)
			{
				Folder[] parents = version.File.ParentFolders;
				if (parents == null || parents.Length == 0)
					return null;
				if (common == null)
					common = parents[0];
				else if (!common.Equals(parents[0]))
					return common.IsVaultRoot ? common : Folders.GetRootFolder();
			}
			return common;
		}

		public static string FormatDateTime(DateTime value)
		{
			return value.ToLocalTime().ToString("g");
		}

		public static Folder GetFolderForSelectedFile(File file, bool useNavigation)
		{
			if (useNavigation)
			{
				ExplorerForm form = ExplorerApp.Application.ExplorerForm;
				Folder nav = form == null ? null : form.NavigationControl.SelectionSet.GetSingleSelection() as Folder;
				if (nav != null)
					return nav;
			}
			Folder[] parents = file.ParentFolders;
			return parents == null || parents.Length == 0 ? null : parents[0];
		}

		public static string GetExceptionErrorCode(SoapException ex)
		{
			return ExceptionParser.Instance.GetErrorCode(ex);
		}

		public static string GetTemporaryDirName()
		{
			string dir = Path.Combine(Path.GetTempPath(), "VaultTemp" + Guid.NewGuid().ToString("N").Substring(0, 8));
			Directory.CreateDirectory(dir);
			return dir;
		}

		public static void DeleteTempDirectory(string dir)
		{
			try
			{
				if (Directory.Exists(dir))
					Directory.Delete(dir, true);
			}
			catch (IOException)
			{
			}
			catch (UnauthorizedAccessException)
			{
			}
		}
	}

	public static class FolderUtils
	{
		/// <summary>The file's path relative to folder (its name when it is in folder, else its folder's path from there).</summary>
		public static string GetRelativePath(Folder folder, File file)
		{
			Folder[] parents = file.ParentFolders;
			if (parents == null || parents.Length == 0 || folder == null)
				return file.Name;
			string fileFolder = parents[0].FullName;
			string common = FindCommonPath(folder.FullName, fileFolder);
			string rest = fileFolder.Substring(common.Length).Trim('/');
			return rest.Length == 0 ? file.Name : rest + "/" + file.Name;
		}

		/// <summary>The longest common folder path of two vault paths.</summary>
		public static string FindCommonPath(string a, string b)
		{
			string[] pa = a.Split('/');
			string[] pb = b.Split('/');
			int n = 0;
			while (n < pa.Length && n < pb.Length && string.Equals(pa[n], pb[n], StringComparison.OrdinalIgnoreCase))
				n++;
			return string.Join("/", pa, 0, n);
		}
	}

	public static class VaultUtils
	{
		/// <summary>The answer to copies from other sites during commands: allowed.</summary>
		public static MultiSiteSyncProvider CommandMultiSiteSyncProvider
		{
			get { return new MultiSiteSyncProvider(null, true); }
		}

		/// <summary>The latest file version of each file the ids name (File.Id, the file's master id).</summary>
		public static ArrayList RefreshFileVersionListFromSelectionSet(ArrayList fileIds)
		{
			ArrayList versions = new ArrayList();
			if (fileIds == null)
				return versions;
			foreach (long fileId in fileIds)
				versions.Add(Files.GetFileByMasterId(fileId).FileVersion);
			return versions;
		}
	}
}

namespace Connectivity.Explorer.Document
{
	public static class FileUtils
	{
		/// <summary>True when the file is checked out by the signed-in user.</summary>
		public static bool IsFileCheckedOutToCurrentUser(File file)
		{
			Connectivity.Proxies.Utils.SecurityContext context = Connectivity.Application.VaultBase.VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext;
			return file.CheckedOut && context != null && file.CheckedOutUserId == context.UserID;
		}
	}
}
