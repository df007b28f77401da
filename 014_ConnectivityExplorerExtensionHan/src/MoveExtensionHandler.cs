using System;
using System.Collections;

using Connectivity.Explorer.Document;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	/// Moves host files: the parents of a moved file get their references re-pointed through the
	/// Apprentice server, with the project file of the moved files (none: nothing to repair).
	/// </summary>
	public class MoveExtensionHandler : IMoveExtensionHandler
	{
		private Hashtable m_oldRefMap;
		private PluginOperationNode m_projectNode;

		public bool FileNeedsUpdateReferences(FileVersion.Path vp)
		{
			return false;
		}

		public bool ParentNeedsUpdateReferences(FileVersion.Path parentVp, string selectFolder)
		{
			return true;
		}

		/// <summary>
		/// The project file each moved file is read with (found from its folder up, as copy and
		/// rename find it) joins the move, never checked out; with none the move is refused.
		/// </summary>
		public ArrayList GatherAdditionalDependencies(ArrayList moveDependencies, string targetFolder, out string restriction)
		{
			restriction = String.Empty;
			Hashtable projects = new Hashtable();
			foreach (PluginOperationNode opNode in moveDependencies)
			{
				FileVersion projectFileVersion;
				Folder projectFolder;
				ProjectFileTools.FindProjectFileVersion(opNode.FileVersion, Connectivity.Explorer.Document.Folders.GetFolderByPath(opNode.VirtualPath), out projectFileVersion, out projectFolder);
				if (projectFileVersion == null)
				{
					restriction = Utilities.ResourceUtil.GetString("noProjectFile");
					return new ArrayList();
				}
				if (projects[projectFileVersion.MasterId] == null)
					projects[projectFileVersion.MasterId] = new PluginOperationNode(projectFileVersion, projectFolder.FullName) { CheckoutAllowed = false };
				opNode.ProjectFile = (PluginOperationNode)projects[projectFileVersion.MasterId];
			}
			return new ArrayList(projects.Values);
		}

		public bool GatherReferences(ArrayList filesList, IProgressNotifier progressNotifier, out ArrayList results)
		{
			results = new ArrayList();
			m_oldRefMap = new Hashtable();
			m_projectNode = null;
			foreach (PluginOperationNode opNode in filesList)
			{
				if (opNode.ProjectFile != null)
				{
					m_projectNode = opNode.ProjectFile;
					break;
				}
			}
			if (m_projectNode == null)
				return false;
			progressNotifier.NumFiles = filesList.Count * 2;
			return FixReferenceUtils.SetupReferenceReplacements(m_oldRefMap, filesList, results, progressNotifier, m_projectNode);
		}

		/// <summary>Runs after GatherReferences on the same handler (it reuses the map that call filled in).</summary>
		public bool UpdateReferences(ArrayList filesList, IProgressNotifier progressNotifier, out ArrayList results)
		{
			results = new ArrayList();
			if (m_projectNode == null)
				return false;
			progressNotifier.NumFiles = filesList.Count;
			return FixReferenceUtils.UpdateAllReferences(m_oldRefMap, filesList, false, results, progressNotifier, m_projectNode);
		}

		public void GetVaultMoveRestrictions(ArrayList filesList, Folder targetFolder, bool shareFile, ArrayList restrictions)
		{
		}

		public bool PostVaultMove(FileVersion fv, Folder sourceFolder, Folder destFolder)
		{
			return false;
		}

		public bool IsPrecheckRequired(string fileName)
		{
			return false;
		}

		public string GetMoveRestrictions(FileVersion fv, string fullFileName)
		{
			return string.Empty;
		}

		public string IsTargetLocationValid(Folder targetFolder)
		{
			return string.Empty;
		}

		public void CheckMoveValidity(ArrayList opNodes, ArrayList issues)
		{
		}

		public bool CanUpdateReferences()
		{
			return true;
		}

		/// <summary>A node's references can be repaired when the moved files have a project file.</summary>
		public bool CanUpdateReferences(PluginOperationNode opNode)
		{
			return opNode.ProjectFile != null;
		}
	}
}
