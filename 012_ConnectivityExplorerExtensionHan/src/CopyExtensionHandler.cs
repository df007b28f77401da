/*
 * Supplies AutoCAD-specific behaviour for the explorer's copy command. It builds the dependency
 * tree of the selected file, decides which copy operations each node may take, and picks defaults
 * and a common root folder. It then copies the files and updates their references. State is shared
 * across calls, so GetDependents (which records the cone node and project mode) must run before
 * DoCopy, and DoCopy (which stores the reference map, node list and progress notifier) must run
 * before PostCopy. Selecting an ACE project file switches to a project mode where every node
 * defaults to a fixed copy into a new folder.
 */
using System;
using System.IO;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.Collections;

using Autodesk.AutoCAD.DatabaseServices;

using Connectivity.Common;
using Connectivity.Common.BatchPlot;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.ExtensionHandlerAutocad;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	public class CopyExtensionHandler : ICopyExtensionHandler
	{
		#region Private Member Variables

		/// <summary>
		/// Root folder reported to the host; it starts as the base folder "$" and is replaced by
		/// GetDependents.
		/// </summary>
		private string                       m_rootFolder		= "$";
		private string                       m_copyToFolder		= String.Empty;
		/// <summary>
		/// Set by GetDependents when the selected file is an ACE project file; no shown code sets
		/// it back to false.
		/// </summary>
		private bool                         m_bProjectCopy		= false;
		/// <summary>
		/// Node of the file the user selected, taken from the first dependent in GetDependents or
		/// passed to RecalculateAvailableOperations.
		/// </summary>
		private PluginOperationNode          m_coneNode			= null;
		private ArrayList					 m_opNodes			= null;  // list of PluginOperationNode
		/// <summary>
		/// Filled by SetupReferenceReplacements in DoCopy and read again in PostCopy to rewrite
		/// references.
		/// </summary>
		private Hashtable					 m_oldRefMap		= null;
		private IProgressNotifier			 m_progressNotifier = null;
		/// <summary>
		/// Recomputed on every CalculateAvailableOperations pass.
		/// </summary>
		private	bool						 m_hasCloakedFiles	= false;

		#endregion

		#region Construction

		public CopyExtensionHandler()
		{
		}

		#endregion

		#region ICopyExtensionHandler Members

		/// <summary>
		/// The command is enabled exactly when a file version is selected.
		/// </summary>
		public ExplorerExtensionHandlerResult OnUpdate( Connectivity.Services.Document.FileVersion fv, ref ExplorerCommand.CommandState commandState )
		{
			if ( fv != null )
				commandState.Enabled = true;
			else
				commandState.Enabled = false;

			return ExplorerExtensionHandlerResult.OnUpdateSupplied;
		}

		public ExplorerExtensionHandlerResult OnExecute()
		{
			return ExplorerExtensionHandlerResult.OnExecutedSupplied;
		}

		/// <summary>
		/// Returns true when the user cancelled. Reference replacements are prepared before any
		/// file is copied, and copying is skipped if that preparation was cancelled.
		/// </summary>
		public bool DoCopy( ArrayList opNodes, IProgressNotifier progressNotifier, out ArrayList copyResults )
		{
			bool bCancelled = false;

			copyResults = new ArrayList();

			m_oldRefMap = new Hashtable();
			m_opNodes = opNodes;
			m_progressNotifier = progressNotifier;

			bCancelled = FixReferenceUtils.SetupReferenceReplacements(m_oldRefMap, m_opNodes, copyResults, m_progressNotifier);

			if (!bCancelled)
				bCancelled = CopyFiles(m_opNodes, copyResults);

			return bCancelled;
		}

		/// <summary>
		/// Project references are updated first, for project copies only. General references follow
		/// unless that step was cancelled. Both steps use the state saved by DoCopy.
		/// </summary>
		public bool PostCopy( out ArrayList copyResults )
		{
			copyResults = new ArrayList();
			bool bCancelled = false;

			if (m_bProjectCopy)
				bCancelled = FixReferenceUtils.UpdateAllProjectReferences(m_oldRefMap, m_opNodes, copyResults, m_progressNotifier);
			if (!bCancelled)
				bCancelled = FixReferenceUtils.UpdateAllReferences(m_oldRefMap, m_opNodes, copyResults, m_progressNotifier);

			return bCancelled;
		}

		/// <summary>
		/// Lists the operations a node could switch to: those of the four candidates it supports,
		/// minus its current one. For example, a node set to OutOfScopeCopy that supports FixedCopy
		/// and OutOfScopeCopy yields only FixedCopy.
		/// </summary>
		public PluginOperationNode.FileOperationType[] GetAvailableOperations(PluginOperationNode opNode)
		{
			PluginOperationNode.FileOperationType[] opTypes = null;

			ArrayList opList = new ArrayList();

			PluginOperationNode.FileOperationType[] allOpTypes =
					{PluginOperationNode.FileOperationType.FixedCopy,
					PluginOperationNode.FileOperationType.OutOfScopeCopy,
					PluginOperationNode.FileOperationType.RelativeCopy,
					PluginOperationNode.FileOperationType.Stub};
			
			foreach (PluginOperationNode.FileOperationType opType in allOpTypes)
			{
				if (opNode.IsOperationSupported(opType, true, this) && opNode.OperationType != opType)
					opList.Add(opType);
			}

			// Copies the ArrayList into a typed array, keeping the order of allOpTypes.
			int i = 0;
			opTypes = new PluginOperationNode.FileOperationType[opList.Count];
			foreach (PluginOperationNode.FileOperationType opType in opList)
			{
				opTypes[i] = opType;
				i++;
			}
			
			return opTypes;
		}

		public string GetOperationStateRestriction(PluginOperationNode.FileOperationType newOpType,
			PluginOperationNode opNode)
		{
			return null;
		}

		public bool IsDocumentationAvailable()
		{
			return false;
		}

		public ArrayList RemoveDocumentation(ArrayList copyList)
		{
			return copyList;
		}

		public ArrayList IncludeDocumentation(ArrayList copyList)
		{
			return copyList;
		}

		/// <summary>
		/// Also records the cone node and project mode, computes the available and default
		/// operations, and sets the root folder. The order matters, because SetDefaultOpTypes reads
		/// the supported operations of the cone node.
		/// </summary>
		public ArrayList GetDependents(FileVersion fileVersion,
									   FileVersion.DependencyRelationEnum relation,
									   bool getLatest)
		{
			GetFileVersionDependentsHelper helper;
			helper = new GetFileVersionDependentsHelper(fileVersion);

			ArrayList dependents = helper.GetChildDependents(true, getLatest, Connectivity.Services.Document.File.Attributes.Commented);
			helper.GetVirtualPaths(dependents);
			m_coneNode = dependents[0] as PluginOperationNode;

			if (FixReferenceUtils.IsAceProjectFile(fileVersion.Name))
				m_bProjectCopy = true;

			CalculateAvailableOperations(dependents);

			SetDefaultOpTypes(dependents);

			// A project copy roots at the project file's own virtual path; otherwise the root is
			// derived from the nodes whose references travel with the copy.
			if (m_bProjectCopy)
				m_rootFolder = m_coneNode.VirtualPath;
			else
				m_rootFolder = CalculateRootFolder(dependents);

			return dependents;
		}

		/// <summary>
		/// Used when the host changes the copy list; the cone node may differ from the one found by
		/// GetDependents.
		/// </summary>
		public void RecalculateAvailableOperations(
			ArrayList copyFilesList, PluginOperationNode coneNode)
		{
			m_coneNode = coneNode;
			CalculateAvailableOperations(copyFilesList);
		}

		/// <summary>
		/// Returns null when the file can be copied, otherwise a message: the exception text if the
		/// drawing cannot be opened, or an old-version notice. Project copies and non-DWG files are
		/// not checked.
		/// </summary>
		public string GetCopyRestrictions(string fullFileName,
			PluginOperationNode rootOpNode)
		{
			string errorMsg = null;

			if (m_bProjectCopy == true)
				return errorMsg;

			if (FixReferenceUtils.IsDwgFile(fullFileName))
			{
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

				// The database is closed on both paths before returning.
				bool supportedFileVersion = dwgDatabase.IsSupportedFileVersion();

				if (!supportedFileVersion)
				{
					dwgDatabase.Close();
					return Utilities.ResourceUtil.GetString("copyDesignACADOldVersion");
				}

				dwgDatabase.Close();
			}

			return errorMsg;
		}

		public void MatchName(PluginOperationNode opNode)
		{

		}

		public bool IsFileAffectedByChildDeps(string fileName)
		{
			//Assumption: this function will only be called externally
			//with a fileName of a parent or the dependent file being connified.
			//Thus always return true.
			return true;
		}

		public PluginStateChangeAction GetStateChangeAction(PluginOperationNode.FileOperationType newOp,
																PluginOperationNode opNode)
		{
			//we allow downward state change,
			//it will simply result in the new operation type being selected.
			return PluginStateChangeAction.Warn;
		}

		public bool IsSupportingDocumentation(FileVersion fv)
		{
			return false;
		}

		public bool IsProjectFile(string fileName)
		{
			return false;
		}

		public string GetBaseFolderName()
		{
			return "$";
		}

		public string GetRootFolderName()
		{
			return m_rootFolder;
		}

		public bool CopyToNewFolder()
		{
			if (m_bProjectCopy == true)
				return true;
			else
				return false;
		}

		public string GetDataLossWarnings(ArrayList parentsList,
			out ArrayList warningsList)
		{
			warningsList = null;
			return null;
		}

		public bool UpdatePartNumber
		{
			get { return false;}
			set {}
		}

		public bool SupportsPartNumber()
		{
			return false;
		}
		
		public bool HasCloakedFiles
		{
			get { return m_hasCloakedFiles; }
		}

		public bool ConifyChildren
		{
			get
			{
				if (m_bProjectCopy == true)
					return true;
				else
					return false;
			}
		}

		public string ValidateReplaceFile(Connectivity.Services.Document.File originalFile,
			Connectivity.Services.Document.File newFile)
		{
			return string.Empty;
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Gives each not-yet-processed descendant OutOfScopeCopy as its only supported and
		/// selected operation, recursing depth first. OperationProcessed keeps a node from being
		/// handled twice here, and it tells CalculateAvailableOperations to keep the node as set.
		/// </summary>
		void ResetChildrenOnSharedParent(PluginOperationNode opNode)
		{
			PluginOperationNode childNode;
			foreach(PluginVersionDependency vDep in opNode.ChildDependencies)
			{
				childNode = vDep.OperationNode;

				if (childNode.OperationProcessed)
					continue;

				childNode.AvailableOperations = 0;
				childNode.SetOperationSupported(PluginOperationNode.FileOperationType.OutOfScopeCopy, true);
				childNode.OperationType = PluginOperationNode.FileOperationType.OutOfScopeCopy;
				childNode.OperationProcessed = true;
				if (childNode.ChildDependencies.Count > 0)
					ResetChildrenOnSharedParent(childNode);
			}
		}

		/// <summary>
		/// Rebuilds each node's AvailableOperations from zero. Nodes already forced by
		/// ResetChildrenOnSharedParent are skipped instead, and their flag is cleared so the next
		/// pass treats them normally.
		/// </summary>
		public void CalculateAvailableOperations(ArrayList dependents)
		{
			string rootFolderName = GetBaseFolderName();
			m_hasCloakedFiles = false;
			
			foreach (PluginOperationNode opNode in dependents)
			{
				if (opNode.OperationProcessed)
				{
					opNode.OperationProcessed = false;
					continue;
				}

				else
					opNode.AvailableOperations = 0;

				// Cloaked files cannot be checked out and are reported through HasCloakedFiles.
				if (opNode.FileVersion.File.Cloaked == true)
				{
					opNode.CheckoutAllowed = false;
					m_hasCloakedFiles = true;
				}

				// A file reached by more than one virtual path, or a cloaked file, gets FixedCopy
				// and Stub in project mode and only OutOfScopeCopy otherwise. In both cases its
				// descendants are forced to out-of-scope copies.
				if (opNode.VirtualPaths.Count > 1 || opNode.FileVersion.File.Cloaked == true)
				{
					if (m_bProjectCopy)
					{
						opNode.SetOperationSupported(
							PluginOperationNode.FileOperationType.FixedCopy, true);
						opNode.SetOperationSupported(
							PluginOperationNode.FileOperationType.Stub, true);
					}
					else
					{
						opNode.SetOperationSupported(
							PluginOperationNode.FileOperationType.OutOfScopeCopy, true);
					}
					ResetChildrenOnSharedParent(opNode);
				}
				else if (opNode == m_coneNode)
				{
					if (m_bProjectCopy)
					{
						opNode.SetOperationSupported(
							PluginOperationNode.FileOperationType.FixedCopy, true);
						
						opNode.CopyNameType = PluginOperationNode.GenCopyFileName.Synced;
					}
					else
					{
						// A selected file with no dependents can only be fixed-copied; otherwise
						// OutOfScopeCopy is offered as well.
						if (dependents.Count == 1)
						{
							opNode.SetOperationSupported(PluginOperationNode.FileOperationType.FixedCopy, true);
						}
						else
						{
							opNode.SetOperationSupported(PluginOperationNode.FileOperationType.FixedCopy, true);
							opNode.SetOperationSupported(PluginOperationNode.FileOperationType.OutOfScopeCopy, true);
						}
					}
				}
				else
				{
					if (m_bProjectCopy)
					{
						opNode.SetOperationSupported(
							PluginOperationNode.FileOperationType.FixedCopy, true);
						opNode.SetOperationSupported(
							PluginOperationNode.FileOperationType.Stub, true);
					}
					else
					{
					    string virtualPath = opNode.VirtualPath;
						if (virtualPath != null)
						{
							// Case-insensitive prefix test against the base folder "$". For
							// instance "$/Designs/part.dwg" passes, and it is offered FixedCopy
							// unless its reference from a DWG parent cannot be fixed.
							if (virtualPath.ToLower().StartsWith(rootFolderName.ToLower()))
							{
								if (IsNonFixableDwgDependent(opNode))
								{
									opNode.SetOperationSupported(
										PluginOperationNode.FileOperationType.OutOfScopeCopy, true);
								}
								else
								{
									opNode.SetOperationSupported(
									PluginOperationNode.FileOperationType.FixedCopy, true);
									opNode.SetOperationSupported(
										PluginOperationNode.FileOperationType.OutOfScopeCopy, true);
								}
							}
							else
							{
								opNode.SetOperationSupported(
									PluginOperationNode.FileOperationType.OutOfScopeCopy, true);
							}
						}
					}

					// Auto-published documentation, and ACE config files in project mode, get
					// stamped copy names.
					if (opNode.IsAutoPublishingDocumentation())
					{
						opNode.CopyNameType = PluginOperationNode.GenCopyFileName.Stamped;
					}
					
					if (m_bProjectCopy && FixReferenceUtils.IsAceConfigFile(opNode.FileVersion.Name))
					{
						opNode.CopyNameType = PluginOperationNode.GenCopyFileName.Stamped;
					}
				}
			}
		}

		// NOTE: For autocad, dwg files will be new dependents of a parent
		// only when they are manually attached.  When new xref, new xoverlay,
		// new image attachment,...get added, operation node parent will be the
		// dwg file. So we can check the last parent node in new dependents
		// helper will contain only the one tree coming from the current
		// root parent selected file.
		private bool IsNonFixableDwgDependent(PluginOperationNode opNode)
		{
			bool isNonFix = false;

			// True only for a node that is neither a DWG nor documentation and that some DWG
			// parent references through an automatic dependency which FixReferenceUtils cannot
			// fix.
			if (!FixReferenceUtils.IsDwgFile(opNode.FileVersion.Name) && !opNode.IsAutoPublishingDocumentation())
			{	
				foreach (PluginOperationNode parentNode in opNode.ParentDependencies)
				{
					if (FixReferenceUtils.IsDwgFile(parentNode.FileVersion.Name))
					{
						foreach(PluginVersionDependency vDep in parentNode.ChildDependencies)
						{
							if (vDep.OperationNode == opNode && !vDep.ManualAdd && 
								!FixReferenceUtils.IsFixableDependent(parentNode.FileVersion.Name,
                                opNode.FileVersion.Name))
							{
								isNonFix = true;
								break;
							}
						}
					}
				}
			}

			return isNonFix;
		}
		
		/// <summary>
		/// True if any parent lists the node as manually added; for each parent, only the first
		/// dependency pointing at the node is examined.
		/// </summary>
		private bool IsManuallyAttachedDependent(PluginOperationNode opNode)
		{
			bool isManuallyAttached = false;
			foreach (PluginOperationNode parentNode in opNode.ParentDependencies)
			{
				foreach(PluginVersionDependency vDep in parentNode.ChildDependencies)
				{
					if (vDep.OperationNode == opNode)
					{
						if (vDep.ManualAdd == false)						
							break;
						
						isManuallyAttached = true;
						break;
					}
				}
			}

			return isManuallyAttached;
		}

		/// <summary>
		/// True when any folder containing the file is a library folder.
		/// </summary>
		private bool IsLibraryFolderDependent(PluginOperationNode opNode)
		{
			bool isParentLibrary = false;
			Folder[] parentFolders = opNode.FileVersion.File.ParentFolders;
			foreach(Folder parent in parentFolders)
			{
				if (parent.IsLibrary)
				{
					isParentLibrary = true;
					break;
				}
			}

			return isParentLibrary;
		}

		//NOTE: for project copy, there is only one project file/ac config file,
		//and it is selected as top node, so no need to calculate a root folder.
		private string CalculateRootFolder(ArrayList dependents)
		{
			// Collects the selected node plus each dependent that is not documentation, a manual
			// attachment, an unfixable DWG reference or a library file. CopyUtils then derives the
			// common root from this set.
			ArrayList rootNodes = new ArrayList();
			foreach (PluginOperationNode current in dependents)
			{
			    if (current == m_coneNode)
				{
					rootNodes.Add(current);
					continue;
				}

				if (current.IsAutoPublishingDocumentation())
					continue;

				if (IsManuallyAttachedDependent(current))
					continue;

				if (IsNonFixableDwgDependent(current))
					continue;

				if (IsLibraryFolderDependent(current))
					continue;

				rootNodes.Add(current);
			}
			
			string rootFolder = CopyUtils.CalculateRootFolder(rootNodes, this.GetBaseFolderName());

			return rootFolder;
		}

		private void SetDefaultOpTypes(ArrayList dependents)
		{
			foreach(PluginOperationNode node in dependents)
			{
				// In project mode every node defaults to FixedCopy; otherwise only the selected
				// node does, and the others start as OutOfScopeCopy.
				if (m_bProjectCopy || node == m_coneNode)
				{
					node.OperationType = PluginOperationNode.FileOperationType.FixedCopy;
				}
				else
				{
					node.OperationType = PluginOperationNode.FileOperationType.OutOfScopeCopy;

					// Documentation published from the selected node follows it as a fixed copy
					// when that node supports FixedCopy.
					if (node.IsAutoPublishingDocumentation() && 
						m_coneNode.IsOperationSupported(PluginOperationNode.FileOperationType.FixedCopy,
						false, this))
					{
						// auto publishing documentation parent is the node being copied
						// if fixed.  otherwise, set node op to out of scope copy.
						// NOTE: for auto publishing files, ChildDependencies is 0.
						foreach(PluginOperationNode parentNode in node.ParentDependencies)
						{
							if (parentNode == m_coneNode)
							{
								node.OperationType = PluginOperationNode.FileOperationType.FixedCopy;
								break;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Checks for cancellation before each node, so a cancel leaves the remaining nodes
		/// uncopied, and returns true if that happened.
		/// </summary>
		private bool CopyFiles(ArrayList opNodes, ArrayList copyResults)
		{
			bool cancelled = false;
			PluginStatus status;

			foreach (PluginOperationNode node in opNodes)
			{
				if (m_progressNotifier.DialogCancelled)
				{
					cancelled = true;
					break;
				}

				m_progressNotifier.IncrementProgress();

				// The label changes only for fixed copies, but every node advances the progress
				// bar.
				if (node.OperationType == PluginOperationNode.FileOperationType.FixedCopy)
					m_progressNotifier.LabelText = string.Format(
								Utilities.ResourceUtil.GetString("copyFileLabel"),
								node.OriginalFileName, node.NewFileName);
		
				status = CopyExtHandler.CopyFile(node);
				// Nodes whose copy returns no status are not reported.
				if (status != null)
					copyResults.Add(status);
			}

			return cancelled;
		}		
		
		#endregion

	}
}
