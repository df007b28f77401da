/*
 * Declares the contracts that document plug-ins implement for the explorer's file commands: edit,
 * view and view launching, BOM naming, property write-back, copy, rename, replace and move. It
 * also declares the flags a handler returns and the progress interface that long operations report
 * through. Operations pass untyped ArrayLists and usually report success as a bool, with their
 * results in out lists. PropertyUpdateExtensionHandlerRecord carries one server value to write,
 * the file property definitions it maps to, and a record of which of those writes were made.
 */
using System;
using System.Collections;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>What a handler's OnUpdate/OnExecute did with the command.</summary>
	[Flags]
	public enum ExplorerExtensionHandlerResult
	{
		/// <summary>
		/// Values combine as bits; for example OnUpdateSupplied | Visible is 0x5.
		/// </summary>
		None = 0,
		OnUpdateSupplied = 0x1,
		OnExecutedSupplied = 0x2,
		/// <summary>
		/// Visible and VisibleEnabled are separate bits, so a result can carry either, both or
		/// neither.
		/// </summary>
		Visible = 0x4,
		VisibleEnabled = 0x8
	}

	/// <summary>The progress dialog a long file operation reports to.</summary>
	public interface IProgressNotifier
	{
		/// <summary>
		/// LabelText and NumFiles are write-only: an operation pushes text and the file total, and
		/// reads back only the cancel flag.
		/// </summary>
		string LabelText { set; }
		int NumFiles { set; }
		/// <summary>
		/// Called once per file processed, advancing the count set through NumFiles.
		/// </summary>
		void IncrementProgress();
		/// <summary>
		/// A long operation reads this between files to learn whether the user stopped it.
		/// </summary>
		bool DialogCancelled { get; }
	}

	/// <summary>"document.edit": opens a file for editing in its host.</summary>
	public interface IEditExtensionHandler
	{
		string GetEditorName();
		void OnExecute(EditCommandHelper helper);
	}

	/// <summary>"document.view": shows a file version through a launcher.</summary>
	public interface IViewExtensionHandler
	{
		void View(FileVersion fileVersion, IViewLauncherExtensionHandler launcher);
	}

	/// <summary>"document.viewlauncher": starts a viewer on a local file.</summary>
	public interface IViewLauncherExtensionHandler
	{
		string GetViewFileRestriction(string fileName);
		void LaunchViewer(string fileToView, Hashtable args);
	}

	/// <summary>"document.bombuilder": the component name of a file.</summary>
	public interface IBomBuilderExtensionHandler
	{
		string GetComponentName(string fileName, bool internalPart);
	}

	/// <summary>"document.propertyupdate": writes server properties into a file.</summary>
	public interface IPropertyUpdateExtensionHandler
	{
		bool SupportsPropertyCreation(string extension);
		void UpdateProperties(string fullPath, PropertyUpdateExtensionHandlerRecord[] records, bool designDoc);
		bool CanEditProperties(string fileName);
		bool IsEquivelanceProperty(File.Property.Definition propDef);
	}

	/// <summary>"document.copy": copy design.</summary>
	public interface ICopyExtensionHandler
	{
		/// <summary>
		/// The command state is passed by ref, so the handler can change it in place as well as
		/// report through the returned flags.
		/// </summary>
		ExplorerExtensionHandlerResult OnUpdate(FileVersion fileVersion, ref ExplorerCommand.CommandState state);
		ExplorerExtensionHandlerResult OnExecute();
		/// <summary>
		/// Returns whether the copy succeeded; the per-file results come back through the out list,
		/// and progress goes to the notifier.
		/// </summary>
		bool DoCopy(ArrayList opNodes, IProgressNotifier progressNotifier, out ArrayList results);
		bool PostCopy(out ArrayList results);
		PluginOperationNode.FileOperationType[] GetAvailableOperations(PluginOperationNode opNode);
		string GetOperationStateRestriction(PluginOperationNode.FileOperationType operation, PluginOperationNode opNode);
		bool IsDocumentationAvailable();
		ArrayList RemoveDocumentation(ArrayList opNodes);
		ArrayList IncludeDocumentation(ArrayList opNodes);
		ArrayList GetDependents(FileVersion fileVersion, FileVersion.DependencyRelationEnum relations, bool getLatest);
		void RecalculateAvailableOperations(ArrayList opNodes, PluginOperationNode opNode);
		string GetCopyRestrictions(string fileName, PluginOperationNode opNode);
		void MatchName(PluginOperationNode opNode);
		bool IsFileAffectedByChildDeps(string fileName);
		PluginStateChangeAction GetStateChangeAction(PluginOperationNode.FileOperationType operation, PluginOperationNode opNode);
		bool IsSupportingDocumentation(FileVersion fileVersion);
		bool IsProjectFile(string fileName);
		string GetBaseFolderName();
		string GetRootFolderName();
		bool CopyToNewFolder();
		string GetDataLossWarnings(ArrayList opNodes, out ArrayList files);
		bool UpdatePartNumber { get; set; }
		bool SupportsPartNumber();
		bool HasCloakedFiles { get; }
		bool ConifyChildren { get; }
		void CalculateAvailableOperations(ArrayList opNodes);
		string ValidateReplaceFile(File originalFile, File newFile);
	}

	/// <summary>"document.rename": renames files and repairs their parents' references.</summary>
	public interface IRenameExtensionHandler
	{
		void AcquireRename(File childFile, string newName, bool updatePartNumber, ArrayList opNodes);
		/// <summary>
		/// DoRename and PostProcess each report success as a bool and return their results in the
		/// out list.
		/// </summary>
		bool DoRename(IProgressNotifier progressNotifier, out ArrayList renameResults);
		bool PostProcess(IProgressNotifier progressNotifier, out ArrayList renameResults);
		ArrayList GetDependents(FileVersion fileVersion, bool includeDwf);
		ArrayList GetAdditionalDependents(PluginOperationNode parentOpNode);
		void OnRenameSucceeded(ref ArrayList renameResults);
		bool IsFixableDependent(PluginOperationNode parent, PluginOperationNode child);
		string GetRenameFileRestriction(string fileName);
		bool IsPrecheckRequired(FileVersion fileVersion);
		bool SupportsPartNumber();
		bool IsProjectFile(string fileName);
	}

	/// <summary>"document.replace": points a file's parents at another file.</summary>
	public interface IReplaceExtensionHandler
	{
		ArrayList GetDependents(FileVersion fileVersion);
		ArrayList GetAdditionalDependents(PluginOperationNode parentOpNode);
		bool IsFixableDependent(PluginOperationNode parent, PluginOperationNode child);
		/// <summary>
		/// Returns the update results as a list instead of through an out parameter.
		/// </summary>
		ArrayList UpdateReferences(ArrayList opNodes, IProgressNotifier progressNotifier);
		string ValidateReplaceFile(File originalFile, ArrayList dependents, File newFile, Folder newFolder);
		string GetReplaceFileRestriction(string fileName);
		bool IsPrecheckRequired(string fileName);
		string GetDataLossWarnings(string fileName, out ArrayList files);
		bool IsReplaceWithGrandParentAllowed();
	}

	/// <summary>"document.move": moves files and repairs their references.</summary>
	public interface IMoveExtensionHandler
	{
		bool FileNeedsUpdateReferences(FileVersion.Path vp);
		bool ParentNeedsUpdateReferences(FileVersion.Path parentVp, string selectFolder);
		ArrayList GatherAdditionalDependencies(ArrayList moveDependencies, string targetFolder, out string restriction);
		/// <summary>
		/// Both calls report to the notifier and return success, with their results in the out
		/// list.
		/// </summary>
		bool GatherReferences(ArrayList filesList, IProgressNotifier progressNotifier, out ArrayList results);
		bool UpdateReferences(ArrayList filesList, IProgressNotifier progressNotifier, out ArrayList results);
		/// <summary>
		/// Adds to the restrictions list the caller passes in, rather than returning a new one.
		/// </summary>
		void GetVaultMoveRestrictions(ArrayList filesList, Folder targetFolder, bool shareFile, ArrayList restrictions);
		bool PostVaultMove(FileVersion fv, Folder sourceFolder, Folder destFolder);
		bool IsPrecheckRequired(string fileName);
		string GetMoveRestrictions(FileVersion fv, string fullFileName);
		string IsTargetLocationValid(Folder targetFolder);
		void CheckMoveValidity(ArrayList opNodes, ArrayList issues);
		bool CanUpdateReferences();
		bool CanUpdateReferences(PluginOperationNode opNode);
	}

	/// <summary>One server property to write into a file, and how the write went.</summary>
	public class PropertyUpdateExtensionHandlerRecord
	{
		/// <summary>
		/// Keys are property definitions and values are boxed bools; a definition that was never
		/// set reads as not written.
		/// </summary>
		private Hashtable m_propValueSet = new Hashtable();

		/// <summary>
		/// Success and Reason are left unset here, for the handler to fill in after
		/// UpdateProperties.
		/// </summary>
		public PropertyUpdateExtensionHandlerRecord(File.Property.Definition[] propDefs, object newValue)
		{
			PropDefs = propDefs;
			NewValue = newValue;
		}

		/// <summary>The file properties the server property maps to.</summary>
		public File.Property.Definition[] PropDefs { get; set; }
		public object NewValue { get; set; }
		public bool Success { get; set; }
		public string Reason { get; set; }

		/// <summary>Whether the value was written to the file property def.</summary>
		public bool GetPropValueSet(File.Property.Definition propDef)
		{
			// The Hashtable indexer returns null for a missing key, so an unset definition gives
			// false instead of throwing.
			object set = m_propValueSet[propDef];
			return set != null && (bool)set;
		}

		public void SetPropValueSet(File.Property.Definition propDef, bool set)
		{
			// Overwrites any earlier flag for the same definition; keys match through the
			// definition's own Equals and GetHashCode.
			m_propValueSet[propDef] = set;
		}
	}
}
