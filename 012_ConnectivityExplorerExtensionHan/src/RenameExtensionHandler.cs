/*
 * Supplies AutoCAD-specific behaviour for the explorer's rename command. GetDependents builds and
 * classifies the nodes affected by a rename, AcquireRename queues reference replacements or plain
 * renames in an AutocadRenameCache, and DoRename executes the queue. The cache is created lazily
 * by either of the first two and may collect several renames. It is discarded after DoRename, so a
 * later rename starts empty. Renaming an ACE project file also renames its ACE config files.
 */
using System;
using System.IO;
using System.Text;
using System.Data;
using System.Collections;

using Connectivity.Common;
using Connectivity.Common.Utils;
using Connectivity.Proxies;
using Connectivity.Proxies.Document;
using DocumentServiceProxy = Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	public class RenameExtensionHandler : IRenameExtensionHandler
	{
		#region Private Members
		
		/// <summary>
		/// Error number from opening a DwgDatabase that GetRenameFileRestriction reports as a
		/// password-protected drawing.
		/// </summary>
		private const int ErrorNumPasswordProtected = 1203;

		/// <summary>
		/// Pending work: null until something is queued, and set back to null by DoRename.
		/// </summary>
		AutocadRenameCache m_renameCache = null;
		
		#endregion

		public RenameExtensionHandler()
		{
		}

		#region Methods

		/// <summary>
		/// True when the parent's dependency on the child is marked as manually added.
		/// </summary>
		private bool IsManualAttachment(PluginOperationNode parent, PluginOperationNode child)
		{
			foreach(PluginVersionDependency vDep in parent.ChildDependencies)
			{
				if (vDep.OperationNode == child && vDep.ManualAdd == true)
					return true;
			}

			return false;
		}

		#endregion

		#region IRenameExtensionHandler Members

		public void AcquireRename(Connectivity.Services.Document.File childFile, string newName, 
			bool updatePartNumber, ArrayList opNodes)
		{
			if (m_renameCache == null)
			{
				m_renameCache = new AutocadRenameCache();
			}

			PluginOperationNode renameFileNode = null;

			// first find the opnode for renaming
			foreach(PluginOperationNode opNode in opNodes)
			{
				// Only the first unprocessed node with this file id receives the new name.
				if (!opNode.Processed && opNode.FileVersion.File.Id == childFile.Id)
				{
					opNode.NewFileName = newName;
					renameFileNode = opNode;
					break;
				}
			}

			FileInfo fi = new FileInfo(renameFileNode.LocalPath);
			// The new name stays in the file's current local directory, so only the name changes.
			string newfullName = System.IO.Path.Combine(fi.DirectoryName, newName);

			bool useForAdd = false;
			
			foreach (PluginOperationNode opNode in opNodes)
			{
				// Every node, including the renamed file itself, is registered as shared before
				// any node is skipped.
				m_renameCache.AddSharedFiles(opNode);
			
				// skip adding of the file being originally renamed
				if (opNode.LocalPath.ToLower() == renameFileNode.LocalPath.ToLower())
					continue;

				//Here, we don't want to consider any documentation publishing,
				//as the publishing mechanism will take it into account.
				//In addition, manual attachment parents will also be noted in
				//publishing task.
				if (opNode.IsAutoPublishingDocumentation() || 
					IsManualAttachment(opNode, renameFileNode))
					continue;
				
				// useForAdd records that at least one reference replacement was queued; only when
				// none was does the plain AddRename below run.
				m_renameCache.AddReferenceReplace(renameFileNode.LocalPath, newfullName,
					opNode.LocalPath);
				useForAdd = true;
			}

			//When no reference replace happens, then we need to rename using AcApp Dll.
			//Cache it in RenameCache.
			if (useForAdd == false)
				m_renameCache.AddRename(renameFileNode.LocalPath, newfullName);

			// Rename any related ac config files also
			if (FixReferenceUtils.IsAceProjectFile(renameFileNode.FileVersion.Name))
			{
				// Each ACE config child of the project file gets its reference rewritten. Its new
				// name comes from passing the project's old and new base names to
				// CopyUtils.ReplaceString.
				foreach(PluginVersionDependency vDep in renameFileNode.ChildDependencies)
				{
					if (FixReferenceUtils.IsAceConfigFile(vDep.OperationNode.FileVersion.Name))
					{
						m_renameCache.AddReferenceReplace(renameFileNode.LocalPath, newfullName,
							vDep.OperationNode.LocalPath);
						
						string acErGuid = System.IO.Path.GetFileNameWithoutExtension(renameFileNode.FileVersion.Name);
						string acErNewGuid = System.IO.Path.GetFileNameWithoutExtension(newfullName);

						vDep.OperationNode.NewFileName = 
							CopyUtils.ReplaceString(vDep.OperationNode.FileVersion.Name, acErGuid, acErNewGuid);
					}
				}
			}
		}

		/// <summary>
		/// Returns false with null results when nothing was acquired. Otherwise the cache reports
		/// any cancellation and is dropped after PerformRename returns.
		/// </summary>
		public bool DoRename(IProgressNotifier progressNotifier, out ArrayList renameResults)
		{
			if (m_renameCache == null)
			{
				renameResults = null;
				return false;
			}

			bool cancelled = 
				m_renameCache.PerformRename(progressNotifier, out renameResults);
			
			m_renameCache = null;
			
			return cancelled;
		}

		public bool PostProcess(IProgressNotifier progressNotifier,
			out ArrayList renameResults)
		{
			renameResults = new ArrayList();
			return false;
		}

		/// <summary>
		/// SetDefaultOpTypes treats the first node in this list as the file being renamed.
		/// </summary>
		public ArrayList GetDependents(FileVersion fileVersion, bool includeDwf)
		{
			ArrayList originalDependents = null;
			ArrayList parents = null;
			ArrayList dependents = Connectivity.Explorer.Document.RenameExtHandler.GetDependentOperationNodes(fileVersion, includeDwf, null, out originalDependents, out parents);

			if (FixReferenceUtils.IsAceProjectFile(fileVersion.Name))
			{
				PluginOperationNode parentNode = parents[0] as PluginOperationNode;
				
				// For a project file, original dependents that are neither DWG nor WDP are added,
				// cached as config files and given stamped copy names.
				foreach (PluginOperationNode depNode in originalDependents)
				{
					// descenders like ace config will be added directly for copy
					if (Connectivity.Common.Utils.Path.HasExtension(depNode.FileVersion.Name, ".dwg") == false &&
						Connectivity.Common.Utils.Path.HasExtension(depNode.FileVersion.Name, ".wdp") == false)
					{
						dependents.Add(depNode);

						if (m_renameCache == null)
						{
							m_renameCache = new AutocadRenameCache();
						}

						// cache related ace configs for later rename
						m_renameCache.AddConfigFiles(depNode);

						depNode.CopyNameType = PluginOperationNode.GenCopyFileName.Stamped;						
					}
				}
			}
			else
			{
				// For other files, the rename is refused by throwing when a dependent with another
				// master id is not a DWG, DGN, WDP or package file; the message names that file.
				foreach (PluginOperationNode node in dependents)
				{
					string nodeFileExtension = System.IO.Path.GetExtension(node.FileVersion.Name).ToLower();
					if(node.FileVersion.File.MasterId != fileVersion.File.MasterId &&
						nodeFileExtension != ".dwg" &&
						nodeFileExtension != ".dgn" &&
						nodeFileExtension != ".wdp" &&
						node.FileVersion.FileClass != DocumentServiceProxy.FileClassification.PackageFile)
					{
						string errorMsg = string.Format(Utilities.ResourceUtil.GetString("renameFileParentRestriction"), node.FileVersion.Name);
						throw new Exception(errorMsg);
					}
				}
			}
			
			// Virtual paths are resolved before the default operations are assigned.
			GetFileVersionDependentsHelper helper =
				new GetFileVersionDependentsHelper();
			helper.GetVirtualPaths(dependents);

			SetDefaultOpTypes(dependents);

			return dependents;
		}

		public ArrayList GetAdditionalDependents(PluginOperationNode parentOpNode)
		{
			ArrayList retList = new ArrayList();
			return retList;
		}

		public void OnRenameSucceeded(ref ArrayList renameResults)
		{
		}

		public bool IsFixableDependent(PluginOperationNode parent,
			PluginOperationNode child)
		{
			return FixReferenceUtils.IsFixableDependent(parent.FileVersion.Name,
				child.FileVersion.Name);
		}

		/// <summary>
		/// Returns null when the file may be renamed, otherwise a message. Project files pass
		/// without opening a drawing, and a lone ACE config file is refused. Any other file is
		/// opened as a drawing to test for password protection and version.
		/// </summary>
		public string GetRenameFileRestriction(string fullFileName)
		{
			string restrictionMsg = null;

			// ace project file is valid rename file
			if (FixReferenceUtils.IsAceProjectFile(fullFileName))
				return restrictionMsg;
			
			// Only one ac config file alone is not valid rename file
			else if (FixReferenceUtils.IsAceConfigFile(fullFileName))
				return Utilities.ResourceUtil.Format("renameFileIsAcadEConfig", System.IO.Path.GetFileName(fullFileName));

			DwgDatabase dwgDatabase = null;

			int errorNum;
			try
			{
				dwgDatabase = new DwgDatabase(fullFileName, FileShare.ReadWrite, out errorNum);
			}
			catch(Exception e)
			{
				return e.Message;
			}

			if (errorNum == ErrorNumPasswordProtected)
				return Utilities.ResourceUtil.GetString("renameFileIsProtectedByPassword");

			bool supportedFileVersion = dwgDatabase.IsSupportedFileVersion();

			if (!supportedFileVersion)
			{
				dwgDatabase.Close();
				return Utilities.ResourceUtil.GetString("renameACADOldVersion");
			}

			dwgDatabase.Close();
			
			return restrictionMsg;
		}

		public bool IsPrecheckRequired(FileVersion fileVersion)
		{
			// dwg and ace config files need a precheck
			if (Connectivity.Common.Utils.Path.HasExtension(fileVersion.Name, ".dwg") || FixReferenceUtils.IsAceConfigFile(fileVersion.Name))
				return true;
			else
				return false;
		}

		public bool SupportsPartNumber()
		{
			return false;
		}
		
		public bool IsProjectFile(string fileName)
		{
			return false;
		}
		#endregion
		
		#region Private Methods
		
		/// <summary>
		/// The renamed file, its project's ACE config files and its associated DWF get
		/// AffectedRename | FixedRename, and every other node gets OutOfScopeRename. Nodes already
		/// carrying that combined value are left as they are.
		/// </summary>
		private void SetDefaultOpTypes(ArrayList dependents)
		{
			// Always make the rename node fixed rename,
			PluginOperationNode renameNode = dependents[0] as PluginOperationNode;
			renameNode.OperationType =
				PluginOperationNode.FileOperationType.AffectedRename |
				PluginOperationNode.FileOperationType.FixedRename;

			bool isProject = FixReferenceUtils.IsAceProjectFile(renameNode.FileVersion.Name);

			// Null when there is no associated DWF; a match is made by MasterId, not by version.
			FileVersion assocDwfFileVersion =
				renameNode.FileVersion.GetAssociatedDWFFileVersion();
	
			// ace config files of a project and the associated dwf are renamed too,
			// all other files are out of scope
			for (int i=1; i < dependents.Count; i++)
			{
				PluginOperationNode node =
					dependents[i] as PluginOperationNode;

				if (node.OperationType == 
					(PluginOperationNode.FileOperationType.AffectedRename |
					PluginOperationNode.FileOperationType.FixedRename))
					continue;

				if (isProject && FixReferenceUtils.IsAceConfigFile(node.FileVersion.Name))
				{
					node.OperationType =
						PluginOperationNode.FileOperationType.AffectedRename |
						PluginOperationNode.FileOperationType.FixedRename;
				}
				else if ((assocDwfFileVersion != null) &&
					(assocDwfFileVersion.MasterId == node.FileVersion.MasterId))
				{
					node.OperationType =
						PluginOperationNode.FileOperationType.AffectedRename |
						PluginOperationNode.FileOperationType.FixedRename;
				}
				else
				{
					node.OperationType =
						PluginOperationNode.FileOperationType.OutOfScopeRename;
				}
			}
		}
		
		#endregion
	}
}
