using System;
using System.Collections;
using System.IO;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>A file or folder of a command, by its vault path.</summary>
	public class VaultHierarchyItem
	{
		public string Name { get; set; }
		public string VirtualPath { get; set; }
		public object Tag { get; set; }

		/// <summary>The longest folder path all items' vault paths share.</summary>
		public static string FindCommonRootPath(ArrayList items)
		{
			string common = null;
			foreach (VaultHierarchyItem item in items)
			{
				int slash = item.VirtualPath.LastIndexOf('/');
				string folder = slash < 0 ? item.VirtualPath : item.VirtualPath.Substring(0, slash);
				common = common == null ? folder : FolderUtils.FindCommonPath(common, folder);
			}
			return common ?? "$";
		}

		/// <summary>The local path of a vault path: the working folder of its folder plus its name.</summary>
		public static string FormLocalPathFromVirtualPath(string virtualPath)
		{
			int slash = virtualPath.LastIndexOf('/');
			string folder = slash < 0 ? "$" : virtualPath.Substring(0, slash);
			return Path.Combine(CurrentWorkingFolder.Instance.Retrieve(folder), virtualPath.Substring(slash + 1));
		}

		/// <summary>The local path of a vault path under virtualRoot, placed under localRoot.</summary>
		public static string FormLocalPathFromVirtualPath(string virtualPath, string virtualRoot, string localRoot)
		{
			string relative = virtualPath.Substring(Math.Min(virtualRoot.Length, virtualPath.Length)).TrimStart('/');
			return Path.Combine(localRoot, relative.Replace('/', Path.DirectorySeparatorChar));
		}
	}

	public delegate bool EnhancedHierarchyItemDownloadDelegate(EnhancedHierarchyItem item);

	/// <summary>A file version of a command with its vault path and its local copy.</summary>
	public class EnhancedHierarchyItem : VaultHierarchyItem
	{
		private string m_localPath;

		public EnhancedHierarchyItem(string virtualPath, FileVersion fileVersion)
		{
			VirtualPath = virtualPath;
			FileVersion = fileVersion;
			Name = fileVersion == null ? Path.GetFileName(virtualPath) : fileVersion.Name;
		}

		public FileVersion FileVersion { get; set; }

		public File File
		{
			get { return FileVersion == null ? null : FileVersion.File; }
		}

		/// <summary>The local copy: set, or the working folder's copy of the vault path.</summary>
		public string LocalPath
		{
			get
			{
				if (m_localPath == null && !string.IsNullOrEmpty(VirtualPath))
					m_localPath = FormLocalPathFromVirtualPath(VirtualPath);
				return m_localPath;
			}
			set { m_localPath = value; }
		}

		public long Size { get; set; }

		/// <summary>The index of the item of virtualPath (or of file) in list, or -1.</summary>
		public static int FindMatchingFileInList(ArrayList list, string virtualPath, File file, out EnhancedHierarchyItem match)
		{
			match = null;
			for (int i = 0; i < list.Count; i++)
			{
				EnhancedHierarchyItem item = list[i] as EnhancedHierarchyItem;
				if (item == null)
					continue;
				if (string.Equals(item.VirtualPath, virtualPath, StringComparison.OrdinalIgnoreCase)
					|| (file != null && item.File != null && item.File.MasterId == file.MasterId))
				{
					match = item;
					return i;
				}
			}
			return -1;
		}

		/// <summary>The index of the item of the file version's file in list, or -1.</summary>
		public static int FindMatchingFileInList(ArrayList list, FileVersion fileVersion, out EnhancedHierarchyItem match)
		{
			return FindMatchingFileInList(list, null, fileVersion.File, out match);
		}

		/// <summary>Sets each item's size from its file version.</summary>
		public static void GetEnhancedHierarchyItemSizes(ref ArrayList items)
		{
			foreach (EnhancedHierarchyItem item in items)
			{
				if (item.FileVersion != null)
					item.Size = item.FileVersion.FileSize;
			}
		}

		/// <summary>
		/// The file version (one item per vault path) followed by its related files' paths:
		/// children one level or all levels, parents and both by the server's path associations.
		/// </summary>
		public static ArrayList GetDependencyList(FileVersion fileVersion, FileVersion.DependencyRelationEnum relations, bool getLatest, bool recurseChildren, bool recurseParents, File.Attributes fileAttribs)
		{
			ArrayList items = new ArrayList();
			foreach (Folder folder in fileVersion.File.ParentFolders)
				items.Add(new EnhancedHierarchyItem(folder.FullName.TrimEnd('/') + "/" + fileVersion.Name, fileVersion));
			ArrayList paths;
			if (relations == FileVersion.DependencyRelationEnum.None)
				paths = new ArrayList();
			else if (relations == FileVersion.DependencyRelationEnum.Children)
				paths = fileVersion.GetChildPaths(recurseChildren, getLatest, fileAttribs);
			else
				paths = fileVersion.GetPathsByDependencies(relations, getLatest, fileAttribs);
			foreach (FileVersion.Path path in paths)
			{
				// The server gives a related file's path as its folder's path or as the file's own.
				string virtualPath = path.VirtualPath.EndsWith("/" + path.FileVersion.Name, StringComparison.OrdinalIgnoreCase)
					? path.VirtualPath : path.VirtualPath.TrimEnd('/') + "/" + path.FileVersion.Name;
				EnhancedHierarchyItem match;
				if (FindMatchingFileInList(items, virtualPath, path.FileVersion.File, out match) < 0)
					items.Add(new EnhancedHierarchyItem(virtualPath, path.FileVersion));
			}
			return items;
		}

		public static void FormLocalPathsFromVirtualPaths(ArrayList items, string root, string dir)
		{
			foreach (EnhancedHierarchyItem item in items)
			{
				string relative = item.VirtualPath.Substring(Math.Min(root.Length, item.VirtualPath.Length)).TrimStart('/');
				item.LocalPath = Path.Combine(dir, relative.Replace('/', Path.DirectorySeparatorChar));
			}
		}

		/// <summary>Makes each item's local folder, then hands the item to download; false when one fails.</summary>
		public static bool DownloadDirCreationHelper(ArrayList items, EnhancedHierarchyItemDownloadDelegate download)
		{
			foreach (EnhancedHierarchyItem item in items)
			{
				Directory.CreateDirectory(Path.GetDirectoryName(item.LocalPath));
				if (!download(item))
					return false;
			}
			return true;
		}
	}

	/// <summary>The files a command works on: the selection and the files related to it.</summary>
	public interface IGetDependencies
	{
		ArrayList GetSelectionList();
		ArrayList GetDependencyList(FileVersion.DependencyRelationEnum relations, bool getLatest, bool recurseChildren, bool recurseParents, File.Attributes fileAttribs);
		int NumSelections { get; }
		string GetSelectionName(int index);
		bool AllSelectionsInList(ArrayList ehiList);
	}
}
