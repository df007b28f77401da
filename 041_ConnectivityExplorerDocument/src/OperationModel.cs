using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>One file of a copy, rename, move or replace: its version, paths, the operation chosen and those allowed.</summary>
	public class PluginOperationNode
	{
		[Flags]
		public enum FileOperationType
		{
			NONE = 0,
			Nothing = 0x1,
			COPY = 0x2,
			Copy = 0x4,
			CopyNew = 0x8,
			FixedCopy = 0x10,
			RelativeCopy = 0x20,
			OutOfScopeCopy = 0x40,
			REFERENCE = 0x80,
			NEW = 0x100,
			AddNew = 0x200,
			Stub = 0x400,
			Exclude = 0x800,
			Export = 0x1000,
			Download = 0x2000,
			Modify = 0x4000,
			Move = 0x8000,
			MoveNew = 0x10000,
			CheckIn = 0x20000,
			AffectedRename = 0x40000,
			FixedRename = 0x80000,
			OutOfScopeRename = 0x100000,
			UnchangedButReplacedDependent = 0x200000,
			TEMP_DIR_CONTAINER_IN_ROOT = 0x400000,
			SEPARATE_FOLDER_AND_FILENAME = 0x800000
		}

		/// <summary>How a copy's new name is made: the same name, a stamped name, or synced with its parent's.</summary>
		public enum GenCopyFileName
		{
			SAME,
			Stamped,
			Synced
		}

		public enum IncludeInOpType : byte
		{
			Included = 0,
			Dependent = 1,
			Disabled = 2
		}

		private string m_newFileName;
		private string m_newFilePath;

		public PluginOperationNode(FileVersion fileVersion, string virtualPath)
		{
			FileVersion = fileVersion;
			VirtualPath = virtualPath;
			VirtualPaths = new ArrayList();
			if (virtualPath != null)
				VirtualPaths.Add(virtualPath);
			ChildDependencies = new ArrayList();
			ParentDependencies = new ArrayList();
			SharedDirs = new ArrayList();
			OriginalFileName = fileVersion == null ? null : fileVersion.Name;
			CheckoutAllowed = true;
			CopyNameType = GenCopyFileName.SAME;
		}

		public FileVersion FileVersion { get; set; }
		public string LocalPath { get; set; }
		public string VirtualPath { get; set; }
		public ArrayList VirtualPaths { get; set; }
		public string OriginalFileName { get; set; }
		public string NewVirtualPath { get; set; }

		/// <summary>The new name; the original name until one is set.</summary>
		public string NewFileName
		{
			get { return m_newFileName ?? OriginalFileName; }
			set { m_newFileName = value; }
		}

		/// <summary>The new local folder; the local copy's folder until one is set.</summary>
		public string NewFilePath
		{
			get { return m_newFilePath ?? (LocalPath == null ? null : Path.GetDirectoryName(LocalPath)); }
			set { m_newFilePath = value; }
		}

		public string FullyQualifiedNewFile
		{
			get { return Path.Combine(NewFilePath ?? string.Empty, NewFileName ?? string.Empty); }
		}

		public FileOperationType OperationType { get; set; }
		public FileOperationType AvailableOperations { get; set; }

		/// <summary>
		/// Whether op is among the node's available operations; with checkRestriction a copy
		/// handler's state restriction on it also rules it out.
		/// </summary>
		public bool IsOperationSupported(FileOperationType op, bool checkRestriction, object handler)
		{
			if ((AvailableOperations & op) != op || op == FileOperationType.NONE && AvailableOperations != 0)
				return op == FileOperationType.NONE;
			ICopyExtensionHandler copyHandler = handler as ICopyExtensionHandler;
			if (checkRestriction && copyHandler != null)
				return string.IsNullOrEmpty(copyHandler.GetOperationStateRestriction(op, this));
			return true;
		}

		public void SetOperationSupported(FileOperationType op, bool supported)
		{
			if (supported)
				AvailableOperations |= op;
			else
				AvailableOperations &= ~op;
		}

		public byte IncludeInOperation { get; set; }
		public bool CheckoutAllowed { get; set; }
		public bool TempCheckoutAllowedReset { get; set; }
		public bool Processed { get; set; }
		public bool OperationProcessed { get; set; }
		public bool RetrievedChildDeps { get; set; }

		/// <summary>The node's references, as PluginVersionDependency items.</summary>
		public ArrayList ChildDependencies { get; set; }

		/// <summary>The nodes that reference this one.</summary>
		public ArrayList ParentDependencies { get; set; }

		/// <summary>Drops child from the references of this node and this node from child's parents.</summary>
		public void RemoveChildNode(PluginOperationNode child)
		{
			for (int i = ChildDependencies.Count - 1; i >= 0; i--)
			{
				PluginVersionDependency dependency = ChildDependencies[i] as PluginVersionDependency;
				if (ChildDependencies[i] == child || (dependency != null && dependency.OperationNode == child))
					ChildDependencies.RemoveAt(i);
			}
			child.ParentDependencies.Remove(this);
		}

		public GenCopyFileName CopyNameType { get; set; }
		public PluginOperationNode ProjectFile { get; set; }
		public PluginOperationNode Factory { get; set; }
		public ArrayList SharedDirs { get; set; }
		public bool UpdatePartNumber { get; set; }

		/// <summary>A DWF published from its parent design file (documentation the server makes).</summary>
		public bool IsAutoPublishingDocumentation()
		{
			return FileVersion != null
				&& FileVersion.FileClass == Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.DesignVisualization;
		}

		public override string ToString()
		{
			return VirtualPath ?? OriginalFileName;
		}
	}

	/// <summary>A reference of a node to a child node.</summary>
	public class PluginVersionDependency
	{
		public PluginVersionDependency(PluginOperationNode operationNode, string linkType, bool manualAdd)
		{
			OperationNode = operationNode;
			LinkType = linkType;
			ManualAdd = manualAdd;
		}

		public PluginOperationNode OperationNode { get; set; }
		public string LinkType { get; set; }
		public bool ManualAdd { get; set; }
	}

	/// <summary>The outcome of one file of an operation, shown in the results list.</summary>
	public class PluginStatus
	{
		public enum PluginStatusCode
		{
			Success,
			Information,
			Warning,
			WARNING = Warning,
			Error,
			Failed,
			Cancelled
		}

		public PluginStatus(string name, PluginStatusCode code, string message)
		{
			Name = name;
			Code = code;
			Message = message;
		}

		public string Name { get; private set; }
		public PluginStatusCode Code { get; private set; }
		public string Message { get; private set; }

		public bool Success
		{
			get { return Code == PluginStatusCode.Success || Code == PluginStatusCode.Information || Code == PluginStatusCode.Warning; }
		}

		public override string ToString()
		{
			return Name + ": " + Message;
		}
	}

	/// <summary>What a copy does to the state of the copied file.</summary>
	public enum PluginStateChangeAction
	{
		None,
		Warn,
		SetWIP
	}

	/// <summary>The outcome of one rename, repair or reference update.</summary>
	public abstract class RenameResult
	{
		private string m_oldFileName;
		private string m_newFileName;
		private bool m_success;

		protected RenameResult(string oldFileName, string newFileName, bool success)
		{
			m_oldFileName = oldFileName;
			m_newFileName = newFileName;
			m_success = success;
		}

		public bool Success
		{
			get { return m_success; }
		}

		public abstract string Message { get; }

		protected string OldFileName
		{
			get { return m_oldFileName; }
		}

		protected string NewFileName
		{
			get { return m_newFileName; }
		}

		/// <summary>The file name of a local path or vault path.</summary>
		protected string StripOffPath(string path)
		{
			if (path == null)
				return null;
			int slash = Math.Max(path.LastIndexOf('/'), path.LastIndexOf('\\'));
			return slash < 0 ? path : path.Substring(slash + 1);
		}

		public override string ToString()
		{
			return Message;
		}
	}

	/// <summary>A table member whose name was changed with its factory's, with a warning.</summary>
	public class UpdateMemberNameRenameResult : RenameResult
	{
		private string m_warning;

		public UpdateMemberNameRenameResult(string oldName, string newName, string warning)
			: base(oldName, newName, true)
		{
			m_warning = warning;
		}

		public override string Message
		{
			get { return string.IsNullOrEmpty(m_warning) ? StripOffPath(OldFileName) + " -> " + StripOffPath(NewFileName) : m_warning; }
		}
	}

	/// <summary>
	/// Builds the operation nodes of a file and the files around it from the server's
	/// dependencies: one node per file, linked to its parents and children.
	/// </summary>
	public class GetFileVersionDependentsHelper
	{
		public delegate bool FilterParentDelegate(FileVersion parent);

		private FileVersion m_root;
		private Hashtable m_nodes = new Hashtable();

		public GetFileVersionDependentsHelper()
		{
		}

		public GetFileVersionDependentsHelper(FileVersion root)
		{
			m_root = root;
		}

		/// <summary>The node of fileVersion's file, made once; the first node built is the root when none was given.</summary>
		public PluginOperationNode BuildNode(FileVersion fileVersion)
		{
			if (m_root == null)
				m_root = fileVersion;
			long key = fileVersion.File.MasterId;
			PluginOperationNode node = m_nodes[key] as PluginOperationNode;
			if (node == null)
			{
				node = new PluginOperationNode(fileVersion, null);
				m_nodes[key] = node;
			}
			return node;
		}

		public void ClearProcessed()
		{
			foreach (PluginOperationNode node in m_nodes.Values)
				node.Processed = false;
		}

		/// <summary>The root's node first, then the nodes of its references (all levels with recurse).</summary>
		public ArrayList GetChildDependents(bool recurse, bool getLatest, File.Attributes fileAttribs)
		{
			ArrayList result = new ArrayList();
			PluginOperationNode rootNode = BuildNode(m_root);
			result.Add(rootNode);
			foreach (FileVersion.Dependency dependency in m_root.GetChildDependencies(recurse, getLatest, fileAttribs))
				Link(dependency, result, true);
			rootNode.RetrievedChildDeps = true;
			return result;
		}

		public ArrayList GetImmediateParents(ArrayList nodes, bool getLatest)
		{
			return GetFilteredImmediateParents(nodes, null, getLatest, File.Attributes.None);
		}

		/// <summary>
		/// The nodes of the files that reference a version of the given nodes' files and pass
		/// filter: the latest checked-in version of each (an older version of a file references
		/// nothing now).
		/// </summary>
		public ArrayList GetFilteredImmediateParents(ArrayList nodes, FilterParentDelegate filter, bool getLatest, File.Attributes fileAttribs)
		{
			ArrayList result = new ArrayList();
			foreach (PluginOperationNode node in new ArrayList(nodes))
			{
				FileVersion[] versions = (FileVersion[])Files.GetFileVersions(node.FileVersion.File).ToArray(typeof(FileVersion));
				foreach (ArrayList dependencies in FileVersions.GetDependencyAssociations(versions, FileVersion.DependencyRelationEnum.Parents, false, getLatest, fileAttribs))
				{
					foreach (FileVersion.Dependency dependency in dependencies)
					{
						if (dependency.Parent.VersionNumber != dependency.Parent.File.MaxCheckedInVersionNumber || (filter != null && !filter(dependency.Parent)))
							continue;
						Link(dependency, result, false);
					}
				}
			}
			return result;
		}

		/// <summary>The nodes of the files the given nodes' files reference, one level.</summary>
		public ArrayList GetImmediateChildren(ArrayList nodes, bool getLatest, File.Attributes fileAttribs)
		{
			ArrayList result = new ArrayList();
			foreach (PluginOperationNode node in new ArrayList(nodes))
			{
				foreach (FileVersion.Dependency dependency in node.FileVersion.GetChildDependencies(false, getLatest, fileAttribs))
					Link(dependency, result, true);
				node.RetrievedChildDeps = true;
			}
			return result;
		}

		/// <summary>Fills each node's vault paths (its parent folders, as the handlers read them) and its local path.</summary>
		public void GetVirtualPaths(ArrayList nodes)
		{
			foreach (PluginOperationNode node in nodes)
			{
				node.VirtualPaths = new ArrayList();
				foreach (Folder folder in node.FileVersion.File.ParentFolders)
					node.VirtualPaths.Add(folder.FullName.TrimEnd('/'));
				if (node.VirtualPaths.Count > 0)
				{
					node.VirtualPath = (string)node.VirtualPaths[0];
					if (node.LocalPath == null)
						node.LocalPath = VaultHierarchyItem.FormLocalPathFromVirtualPath(node.VirtualPath + "/" + node.FileVersion.Name);
				}
			}
		}

		/// <summary>Links the dependency's two nodes; adds the new end (child or parent) to result once.</summary>
		private void Link(FileVersion.Dependency dependency, ArrayList result, bool childSide)
		{
			PluginOperationNode parent = BuildNode(dependency.Parent);
			PluginOperationNode child = BuildNode(dependency.Child);
			bool linked = false;
			foreach (PluginVersionDependency existing in parent.ChildDependencies)
				linked |= existing.OperationNode == child;
			if (!linked)
			{
				parent.ChildDependencies.Add(new PluginVersionDependency(child, dependency.LinkType, dependency.IsManulAdd));
				child.ParentDependencies.Add(parent);
			}
			PluginOperationNode added = childSide ? child : parent;
			if (!result.Contains(added) && added.FileVersion.File.MasterId != (m_root == null ? -1 : m_root.File.MasterId))
				result.Add(added);
		}
	}

	/// <summary>The nodes of a rename: the file, its parents, and the associated DWF.</summary>
	public static class RenameExtHandler
	{
		/// <summary>
		/// The nodes to rename or repair: fileVersion's node first, then its parents (those filter
		/// keeps), then with includeDwf its DWF. children gets its references' nodes; parents the
		/// file's node followed by its parents' nodes.
		/// </summary>
		public static ArrayList GetDependentOperationNodes(FileVersion fileVersion, bool includeDwf, GetFileVersionDependentsHelper.FilterParentDelegate filter, out ArrayList children, out ArrayList parents)
		{
			GetFileVersionDependentsHelper helper = new GetFileVersionDependentsHelper(fileVersion);
			PluginOperationNode node = helper.BuildNode(fileVersion);
			ArrayList selected = new ArrayList();
			selected.Add(node);
			children = helper.GetImmediateChildren(selected, false, File.Attributes.None);
			ArrayList parentNodes = helper.GetFilteredImmediateParents(selected, filter, false, File.Attributes.None);
			parents = new ArrayList();
			parents.Add(node);
			parents.AddRange(parentNodes);
			ArrayList result = new ArrayList(parents);
			if (includeDwf)
			{
				FileVersion dwf = fileVersion.GetAssociatedDWFFileVersion();
				if (dwf != null)
					result.Add(helper.BuildNode(dwf));
			}
			return result;
		}
	}

	/// <summary>The plain file copy of a copy operation.</summary>
	public static class CopyExtHandler
	{
		/// <summary>
		/// Copies the node's local file to its new name (a node kept where it is, a referenced one,
		/// has nothing to copy); a status only when the copy fails.
		/// </summary>
		public static PluginStatus CopyFile(PluginOperationNode node)
		{
			try
			{
				if (string.Equals(Path.GetFullPath(node.LocalPath), Path.GetFullPath(node.FullyQualifiedNewFile), StringComparison.OrdinalIgnoreCase))
					return null;
				Directory.CreateDirectory(node.NewFilePath);
				System.IO.File.Copy(node.LocalPath, node.FullyQualifiedNewFile, true);
				System.IO.File.SetAttributes(node.FullyQualifiedNewFile, FileAttributes.Normal);
				return null;
			}
			catch (Exception ex)
			{
				return new PluginStatus(node.OriginalFileName, PluginStatus.PluginStatusCode.Error, ex.Message);
			}
		}
	}

	public static class CopyUtils
	{
		/// <summary>source with each oldValue replaced by newValue, ignoring case.</summary>
		public static string ReplaceString(string source, string oldValue, string newValue)
		{
			if (string.IsNullOrEmpty(source) || string.IsNullOrEmpty(oldValue))
				return source;
			System.Text.StringBuilder result = new System.Text.StringBuilder();
			int start = 0;
			int index;
			while ((index = source.IndexOf(oldValue, start, StringComparison.OrdinalIgnoreCase)) >= 0)
			{
				result.Append(source, start, index - start).Append(newValue);
				start = index + oldValue.Length;
			}
			return result.Append(source.Substring(start)).ToString();
		}

		/// <summary>The vault folder common to all nodes, under baseFolder when that is given and shared.</summary>
		public static string CalculateRootFolder(ArrayList nodes, string baseFolder)
		{
			string common = null;
			foreach (PluginOperationNode node in nodes)
			{
				if (node.VirtualPath == null)
					continue;
				string folder = node.VirtualPath;
				common = common == null ? folder : FolderUtils.FindCommonPath(common, folder);
			}
			if (common == null)
				return baseFolder;
			if (!string.IsNullOrEmpty(baseFolder) && common.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase))
				return baseFolder;
			return common;
		}

		/// <summary>Whether every child of node (all levels) has the operation op.</summary>
		public static bool IsAllChildrenSameState(PluginOperationNode node, PluginOperationNode.FileOperationType op)
		{
			return IsAllChildrenSameState(node, op, new Hashtable());
		}

		private static bool IsAllChildrenSameState(PluginOperationNode node, PluginOperationNode.FileOperationType op, Hashtable seen)
		{
			foreach (PluginVersionDependency dependency in node.ChildDependencies)
			{
				PluginOperationNode child = dependency.OperationNode;
				if (seen.ContainsKey(child))
					continue;
				seen[child] = true;
				if (child.OperationType != op || !IsAllChildrenSameState(child, op, seen))
					return false;
			}
			return true;
		}
	}

	/// <summary>How a file joins an operation (values of PluginOperationNode.IncludeInOperation).</summary>
	public class FileOperationAssistant
	{
		public static class FileOpInclusionType
		{
			public const byte INCLUDE = 0;
			public const byte EXCLUDE = 3;
			public const byte WARN = 4;
		}
	}

	/// <summary>Renames a vault folder.</summary>
	public static class SimpleRenameFolderCommand
	{
		public static bool DoRename(Folder folder, string newName, bool quiet)
		{
			try
			{
				folder.UpdateFolderName(newName);
				return true;
			}
			catch (Exception ex)
			{
				if (!quiet)
					Connectivity.Common.CommonMessageBox.Show(ex);
				return false;
			}
		}
	}

	public static class ViewUtils
	{
		/// <summary>The folder a file version is downloaded to for viewing: one per version under the temp folder.</summary>
		public static string GetViewerTempDir(FileVersion fileVersion)
		{
			return Path.Combine(Path.Combine(Path.GetTempPath(), "VaultViewer"), fileVersion.Id.ToString());
		}
	}

	/// <summary>The references of file versions as the server holds them, for printing.</summary>
	public static class FileVersionUtil
	{
		public delegate List<FileVersion.Dependency> FilterFilesHandler(List<FileVersion.Dependency> dependencies);
		public delegate Dictionary<FileVersion, List<FileVersion>> AddSpecialFilesHandler(List<FileVersion> files);

		/// <summary>
		/// Each file with the files it references (all levels with recurse), kept by filter; the
		/// special files addSpecial gives a file join its list.
		/// </summary>
		public static Dictionary<FileVersion, List<FileVersion>> GetReferencedFilesFromServer(List<FileVersion> files, bool recurse, AddSpecialFilesHandler addSpecial, FilterFilesHandler filter)
		{
			Dictionary<FileVersion, List<FileVersion>> result = new Dictionary<FileVersion, List<FileVersion>>();
			foreach (FileVersion file in files)
			{
				List<FileVersion.Dependency> dependencies = new List<FileVersion.Dependency>();
				foreach (FileVersion.Dependency dependency in file.GetChildDependencies(recurse, false, File.Attributes.None))
					dependencies.Add(dependency);
				if (filter != null)
					dependencies = filter(dependencies);
				List<FileVersion> references = new List<FileVersion>();
				foreach (FileVersion.Dependency dependency in dependencies)
				{
					if (!references.Contains(dependency.Child))
						references.Add(dependency.Child);
				}
				result[file] = references;
			}
			if (addSpecial != null)
			{
				Dictionary<FileVersion, List<FileVersion>> special = addSpecial(files);
				foreach (FileVersion file in special.Keys)
				{
					if (result.ContainsKey(file))
						result[file].AddRange(special[file]);
				}
			}
			return result;
		}

		/// <summary>The associated DWF of each file that has one; the files without one go to orphans.</summary>
		public static Dictionary<FileVersion, FileVersion> GetAssociatedDwfFiles(List<FileVersion> files, ref List<FileVersion> orphans)
		{
			Dictionary<FileVersion, FileVersion> result = new Dictionary<FileVersion, FileVersion>();
			foreach (FileVersion file in files)
			{
				FileVersion dwf = file.GetAssociatedDWFFileVersion();
				if (dwf != null)
					result[file] = dwf;
				else
					orphans.Add(file);
			}
			return result;
		}

		/// <summary>Drops the references a user attached by hand.</summary>
		public static List<FileVersion.Dependency> RemoveManualAddedFiles(List<FileVersion.Dependency> dependencies)
		{
			return dependencies.FindAll(delegate(FileVersion.Dependency dependency) { return !dependency.IsManulAdd; });
		}
	}
}
