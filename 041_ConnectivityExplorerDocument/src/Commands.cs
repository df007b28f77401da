using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>Checks in files: the selection and its related files, through the check-in dialog.</summary>
	public class CheckInCommand
	{
		/// <summary>
		/// The check-in of a plug-in that extends it (011's DWF and BOM check-in): given the
		/// model, it returns what changed (UpdateItems), or null when cancelled.
		/// </summary>
		public static Func<CheckInDataModel, ArrayList> CheckInExtension;

		/// <summary>What to check in and how.</summary>
		public class CheckInDataModel
		{
			protected IGetDependencies m_iGetDependencies;
			protected ArrayList m_updateList;
			private ArrayList m_checkInList;

			public CheckInDataModel(IGetDependencies dependencies, Folder target, bool checkInEntireFolder)
			{
				m_iGetDependencies = dependencies;
				TargetFolder = target;
				CheckInEntireFolder = checkInEntireFolder;
				Relations = FileVersion.DependencyRelationEnum.None;
				RecurseChildren = true;
				Comment = string.Empty;
			}

			public CheckInDataModel(CheckInDataModel other)
			{
				m_iGetDependencies = other.m_iGetDependencies;
				m_updateList = other.m_updateList;
				TargetFolder = other.TargetFolder;
				CheckInEntireFolder = other.CheckInEntireFolder;
				Relations = other.Relations;
				RecurseChildren = other.RecurseChildren;
				RecurseParents = other.RecurseParents;
				Comment = other.Comment;
				KeepCheckedOutState = other.KeepCheckedOutState;
				DeleteLocalCopyState = other.DeleteLocalCopyState;
				SelectedFiles = other.SelectedFiles;
			}

			public Folder TargetFolder { get; private set; }
			public FileVersion.DependencyRelationEnum Relations { get; set; }
			public bool RecurseParents { get; set; }
			public bool RecurseChildren { get; set; }
			public bool CheckInEntireFolder { get; set; }
			public string Comment { get; set; }
			public bool KeepCheckedOutState { get; set; }
			public bool DeleteLocalCopyState { get; set; }
			public ArrayList SelectedFiles { get; set; }

			/// <summary>The files that may be checked in: the selection and its related files, those checked out.</summary>
			public ArrayList CheckInList
			{
				get
				{
					if (m_checkInList == null)
						Refresh();
					return m_checkInList;
				}
			}

			/// <summary>Reads the list again (after the relations changed).</summary>
			public void Refresh()
			{
				m_checkInList = new ArrayList();
				foreach (EnhancedHierarchyItem item in m_iGetDependencies.GetDependencyList(Relations, true, RecurseChildren, RecurseParents, HiddenFilesVisibility.Setting))
				{
					if (item.File != null && item.File.CheckedOut)
						m_checkInList.Add(item);
				}
				if (SelectedFiles == null)
					SelectedFiles = new ArrayList(m_checkInList);
			}

			/// <summary>False (with a message) when a selected file is no longer in the list.</summary>
			public bool CheckForLostItems()
			{
				if (m_iGetDependencies.AllSelectionsInList(CheckInList))
					return true;
				CommonMessageBox.Show(Utilities.ResourceUtil.GetString("itemsLostFromSelectionSet"), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				return false;
			}

			/// <summary>Drops (and lists) selected files whose local copy is missing; false when none is left.</summary>
			public bool CheckForRestrictions()
			{
				ArrayList groups = new ArrayList();
				ArrayList keep = new ArrayList();
				foreach (EnhancedHierarchyItem item in SelectedFiles)
				{
					// A missing local copy, else the refusal of the file type's validator.
					string longMsg = "noLocalCopy", shortMsg;
					ICommandValidatorExtensionHandler validator = FileTypeHandlers.Get<ICommandValidatorExtensionHandler>("document.commandvalidator", item.Name);
					if (item.LocalPath != null && System.IO.File.Exists(item.LocalPath)
						&& (validator == null || validator.ValidateCheckinFile(item.LocalPath, item.VirtualPath.Substring(0, item.VirtualPath.LastIndexOf('/')), out longMsg, out shortMsg)))
						keep.Add(item);
					else
					{
						FileRestriction group = new FileRestriction(item.VirtualPath);
						group.AddRestriction(longMsg, item.LocalPath);
						groups.Add(group);
					}
				}
				if (groups.Count > 0)
				{
					using (RestrictionsDialog dialog = new RestrictionsDialog(groups))
					{
						dialog.SetMessagesExplicit("Check In", "These files can't be checked in:", null, null);
						dialog.ShowDialog();
					}
				}
				SelectedFiles = keep;
				return keep.Count > 0;
			}

			public bool PreChecksPassed()
			{
				return SelectedFiles != null && SelectedFiles.Count > 0;
			}

			/// <summary>Checks in the selected files; returns what changed (UpdateItems).</summary>
			public virtual ArrayList DoCheckin()
			{
				CheckInUtil util = new CheckInUtil();
				ArrayList checkedIn = util.ExecuteCheckinUsingEnhancedHierarchyItems(SelectedFiles, Comment, KeepCheckedOutState, DeleteLocalCopyState, true);
				if (m_updateList == null)
					m_updateList = new ArrayList();
				foreach (FileVersion version in checkedIn)
					m_updateList.Add(new UpdateItem(version.File as IExplorerObject, null, false, false, true));
				return m_updateList;
			}
		}

		private class FileRestriction : RestrictionGroup
		{
			public FileRestriction(string entity) : base(entity, ListDisplayTypes.FullPath)
			{
			}

			protected override string GetRestrictionMessage(object code)
			{
				return "noLocalCopy".Equals(code) ? "The local copy is missing." : Convert.ToString(code);
			}
		}

		/// <summary>Checks in the selection's files into target; updateItems lists what changed.</summary>
		public static void DoCheckinOperation(IGetDependencies dependencies, Folder target, bool checkInEntireFolder, out ArrayList updateItems)
		{
			CheckInDataModel model = new CheckInDataModel(dependencies, target, checkInEntireFolder);
			if (CheckInExtension != null)
			{
				updateItems = CheckInExtension(model);
				return;
			}
			updateItems = null;
			if (!ExplorerCheckInDialogOptions.Suppressed)
			{
				using (CheckInForm form = new CheckInForm(model))
				{
					if (form.ShowDialog() != DialogResult.OK)
						return;
				}
			}
			if (!model.CheckForRestrictions() || !model.PreChecksPassed())
				return;
			updateItems = model.DoCheckin();
		}

		/// <summary>True (after telling the user) when the selection's files can't be read.</summary>
		public static bool ErrorPrompt(ExplorerSelectionSet selection, ArrayList fileVersions)
		{
			if (fileVersions == null || fileVersions.Count == 0 || (selection != null && fileVersions.Count < selection.Objects.Count))
			{
				CommonMessageBox.Show(Utilities.ResourceUtil.GetString("itemsLostFromSelectionSet"), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				return true;
			}
			return false;
		}
	}

	/// <summary>Checks in file versions from their local copies.</summary>
	public class CheckInUtil
	{
		public CheckInUtil()
		{
		}

		/// <summary>A new dependency by file id (a FileVersion.Dependency); added with the check-in.</summary>
		public Hashtable NewRelationsTable { get; set; }

		/// <summary>A dependency to drop by file id (a FileVersion.Dependency).</summary>
		public Hashtable RelationsToBreakTable { get; set; }

		/// <summary>Checks in each item's local copy; returns the new versions.</summary>
		public ArrayList ExecuteCheckinUsingEnhancedHierarchyItems(ArrayList items, string comment, bool keepCheckedOut, bool deleteLocal, bool showErrors)
		{
			ArrayList result = new ArrayList();
			foreach (EnhancedHierarchyItem item in items)
			{
				File file = item.File;
				if (file == null || !file.CheckedOut)
					continue;
				try
				{
					// The new version keeps the file's dependencies, less the one to break, with the new one.
					ArrayList dependencies = new ArrayList();
					FileVersion.Dependency broken = RelationsToBreakTable == null ? null : RelationsToBreakTable[file.Id] as FileVersion.Dependency;
					FileVersion.Dependency added = NewRelationsTable == null ? null : NewRelationsTable[file.Id] as FileVersion.Dependency;
					foreach (FileVersion.Dependency dependency in item.FileVersion.GetChildDependencies(false, false, File.Attributes.Hidden))
					{
						if (broken == null || dependency.Child.Id != broken.Child.Id)
							dependencies.Add(dependency);
					}
					if (added != null)
						dependencies.Add(added);
					file.CheckinFileVersionWithDependencies(comment ?? string.Empty, keepCheckedOut, item.LocalPath, (FileVersion.Dependency[])dependencies.ToArray(typeof(FileVersion.Dependency)), item.FileVersion.BOMData, false);
					item.FileVersion = file.FileVersion;
					result.Add(file.FileVersion);
					if (deleteLocal && !keepCheckedOut && System.IO.File.Exists(item.LocalPath))
						System.IO.File.Delete(item.LocalPath);
				}
				catch (Exception ex)
				{
					if (showErrors)
						CommonMessageBox.Show(item.Name + ": " + ExplorerApp.ExceptionParser.GetMessage(ex), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				}
			}
			return result;
		}
	}

	/// <summary>Checks out files (the selection and, optionally, its related files) to their working folders.</summary>
	public class CheckOutCommand
	{
		public class CheckOutDataModel
		{
			private readonly IGetDependencies m_dependencies;

			public CheckOutDataModel(IGetDependencies dependencies, Folder folder, bool includeRelated, bool getLatest)
			{
				m_dependencies = dependencies;
				Folder = folder;
				IncludeRelated = includeRelated;
				GetLatest = getLatest;
				FilesRemovedDueToRestricions = new ArrayList();
			}

			public Folder Folder { get; private set; }
			public bool IncludeRelated { get; private set; }
			public bool GetLatest { get; private set; }
			public ArrayList SelectedFiles { get; set; }
			public ArrayList FilesRemovedDueToRestricions { get; private set; }

			internal IGetDependencies Dependencies
			{
				get { return m_dependencies; }
			}
		}

		/// <summary>Checks out the model's files; files checked out by someone else are left and listed.</summary>
		public static void DoCheckOut(CheckOutDataModel model)
		{
			FileVersion.DependencyRelationEnum relations = model.IncludeRelated ? FileVersion.DependencyRelationEnum.Children : FileVersion.DependencyRelationEnum.None;
			ArrayList items = model.Dependencies.GetDependencyList(relations, true, model.IncludeRelated, false, HiddenFilesVisibility.Setting);
			model.SelectedFiles = new ArrayList();
			foreach (EnhancedHierarchyItem item in items)
			{
				File file = item.File;
				if (file == null)
					continue;
				if (file.CheckedOut || file.Locked)
				{
					model.FilesRemovedDueToRestricions.Add(item);
					continue;
				}
				try
				{
					string folder = Path.GetDirectoryName(item.LocalPath);
					Directory.CreateDirectory(folder);
					Folder parent = file.ParentFolders != null && file.ParentFolders.Length > 0 ? file.ParentFolders[0] : model.Folder;
					file.CheckoutLatestFileVersion(parent, Environment.MachineName, item.LocalPath, string.Empty, model.GetLatest ? folder : null, VaultUtils.CommandMultiSiteSyncProvider);
					model.SelectedFiles.Add(item);
				}
				catch (Exception ex)
				{
					CommonMessageBox.Show(item.Name + ": " + ExplorerApp.ExceptionParser.GetMessage(ex), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				}
			}
			if (model.FilesRemovedDueToRestricions.Count > 0)
			{
				ArrayList names = new ArrayList();
				foreach (EnhancedHierarchyItem item in model.FilesRemovedDueToRestricions)
					names.Add(item.Name);
				CommonMessageBox.Show("These files are checked out already or locked and were left as they are:\n" + string.Join("\n", (string[])names.ToArray(typeof(string))), "Check Out");
			}
		}

		/// <summary>Tells the user of an error the command can't go on with (text by key).</summary>
		public static void CriticalError(string key)
		{
			CommonMessageBox.Show(Utilities.ResourceUtil.GetString(key), Utilities.ResourceUtil.GetString("errorDlgTitle"), ButtonType.OK, MessageBoxIcon.Error);
		}
	}

	/// <summary>Undoes check-outs: the server's last version becomes current again.</summary>
	public class UndoCheckOutCommand
	{
		public class UndoCheckOutDataModel
		{
			public UndoCheckOutDataModel(IGetDependencies dependencies, Folder folder, bool replaceLocal)
			{
				Dependencies = dependencies;
				Folder = folder;
				ReplaceLocal = replaceLocal;
			}

			public IGetDependencies Dependencies { get; private set; }
			public Folder Folder { get; private set; }
			public bool ReplaceLocal { get; private set; }
		}

		public static void DoUndoCheckOut(UndoCheckOutDataModel model, out ArrayList affected)
		{
			affected = new ArrayList();
			foreach (EnhancedHierarchyItem item in model.Dependencies.GetDependencyList(FileVersion.DependencyRelationEnum.None, true, false, false, HiddenFilesVisibility.Setting))
			{
				File file = item.File;
				if (file == null || !file.CheckedOut)
					continue;
				try
				{
					file.UndoCheckout(model.ReplaceLocal ? Path.GetDirectoryName(item.LocalPath) : null);
					affected.Add(item);
				}
				catch (Exception ex)
				{
					CommonMessageBox.Show(item.Name + ": " + ExplorerApp.ExceptionParser.GetMessage(ex), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				}
			}
		}

		public static void CriticalError(string key)
		{
			CheckOutCommand.CriticalError(key);
		}
	}

	/// <summary>What an edit works on: a file version in a folder, its local copy and its related files.</summary>
	public class EditCommandHelper
	{
		private readonly FileVersion m_fileVersion;
		private readonly Folder m_folder;
		private readonly ArrayList m_dependents = new ArrayList();
		private readonly ArrayList m_refreshList = new ArrayList();

		public EditCommandHelper(FileVersion fileVersion, Folder folder)
		{
			m_fileVersion = fileVersion;
			m_folder = folder;
		}

		public FileVersion FileVersion
		{
			get { return m_fileVersion; }
		}

		public string EditFileVirtualFolderPath
		{
			get { return m_folder.FullName; }
		}

		public string EditFileLocalPath
		{
			get { return Path.Combine(CurrentWorkingFolder.Instance.Retrieve(m_folder.FullName), m_fileVersion.Name); }
		}

		/// <summary>Reads the file's child files (to download with it).</summary>
		public bool GetDependents()
		{
			m_dependents.Clear();
			ArrayList[] children = FileVersions.GetDependencyAssociations(new FileVersion[] { m_fileVersion }, FileVersion.DependencyRelationEnum.Children, true, true, HiddenFilesVisibility.Setting);
			if (children != null && children.Length > 0 && children[0] != null)
				m_dependents.AddRange(children[0]);
			return true;
		}

		/// <summary>Adds a file to download with the edit file; path is its vault path.</summary>
		public EnhancedHierarchyItem AddAdditionalDependent(FileVersion version, string path)
		{
			m_dependents.Add(version);
			return new EnhancedHierarchyItem(path, version);
		}

		public bool DownloadDependents()
		{
			foreach (object dependent in m_dependents)
			{
				FileVersion version = dependent is FileVersion.Dependency ? ((FileVersion.Dependency)dependent).Child : dependent as FileVersion;
				if (version == null)
					continue;
				Folder[] parents = version.File.ParentFolders;
				string folder = parents != null && parents.Length > 0 ? CurrentWorkingFolder.Instance.Retrieve(parents[0].FullName) : Path.GetDirectoryName(EditFileLocalPath);
				Directory.CreateDirectory(folder);
				version.DownloadFileVersion(folder, VaultUtils.CommandMultiSiteSyncProvider);
			}
			return true;
		}

		/// <summary>Checks the file out to its working folder (downloading the latest version).</summary>
		public void CheckoutEditFile()
		{
			string folder = Path.GetDirectoryName(EditFileLocalPath);
			Directory.CreateDirectory(folder);
			File file = m_fileVersion.File;
			if (!file.CheckedOut)
				file.CheckoutLatestFileVersion(m_folder, Environment.MachineName, EditFileLocalPath, string.Empty, folder, VaultUtils.CommandMultiSiteSyncProvider);
			m_refreshList.Add(file);
		}

		public void UndoCheckoutEditFile()
		{
			File file = m_fileVersion.File;
			if (file.CheckedOut)
				file.UndoCheckout(null);
			m_refreshList.Add(file);
		}

		public ArrayList GetRefreshList()
		{
			return m_refreshList;
		}
	}

	/// <summary>Edits a file: checks it out and opens its local copy with the desktop's program for its type.</summary>
	public class EditCommand
	{
		/// <summary>Runs the program for a file (replaced by tests); the default asks the desktop.</summary>
		public static Action<string> OpenLocalFile = delegate(string path) { Process.Start(path); };

		/// <summary>False (after telling the user) when the file can't be edited: checked out by someone else, or locked.</summary>
		public static bool CheckForRestrictions(FileVersion fileVersion)
		{
			File file = fileVersion.File;
			if (file.Locked || (file.CheckedOut && !string.Equals(file.CheckedOutMachine, Environment.MachineName, StringComparison.OrdinalIgnoreCase)))
			{
				CommonMessageBox.Show(Utilities.ResourceUtil.GetString("editError"), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				return false;
			}
			return true;
		}

		/// <summary>The file type's edit handler (its CAD host's) edits the file; without one it is checked out and opened with the desktop's program.</summary>
		public static void EditFileVersion(EditCommandHelper helper)
		{
			IEditExtensionHandler handler = FileTypeHandlers.Get<IEditExtensionHandler>("document.edit", helper.FileVersion.Name);
			if (handler != null)
			{
				handler.OnExecute(helper);
				return;
			}
			helper.CheckoutEditFile();
			try
			{
				OpenLocalFile(helper.EditFileLocalPath);
			}
			catch (System.ComponentModel.Win32Exception)
			{
			}
		}

		public static void UpdateCommandState(FileVersion fileVersion, ref ExplorerCommand.CommandState state)
		{
			state.Visible = true;
			state.Enabled = fileVersion != null && !fileVersion.File.Locked && !fileVersion.File.Cloaked;
		}
	}

	/// <summary>Views a file: downloads its version to a temporary folder and opens it there.</summary>
	public class ViewCommand
	{
		public static bool CheckForRestrictions(FileVersion fileVersion)
		{
			if (fileVersion.File.Cloaked)
			{
				CommonMessageBox.Show(Utilities.ResourceUtil.GetString("fileIsInaccessible"), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				return false;
			}
			return true;
		}

		public static void ViewFileVersion(FileVersion fileVersion)
		{
			ViewInWindowCommand.ViewFileVersion(fileVersion, false, false);
		}

		public static void UpdateCommandState(FileVersion fileVersion, ref ExplorerCommand.CommandState state)
		{
			state.Visible = true;
			state.Enabled = fileVersion != null && !fileVersion.File.Cloaked;
		}
	}

	public class ViewInWindowCommand
	{
		/// <summary>The file last downloaded for viewing.</summary>
		public static string LastViewedFile { get; private set; }

		public static string GetTempViewerDirectory()
		{
			string dir = Path.Combine(Path.GetTempPath(), "VaultViewer");
			Directory.CreateDirectory(dir);
			return dir;
		}

		/// <summary>
		/// Shows the version: in a window of its own (inWindow) through the DWF viewer when the
		/// version has a DWF; else the file type's view handler hands it to its viewer launcher;
		/// without those it is downloaded to the viewer folder and opened there.
		/// </summary>
		public static void ViewFileVersion(FileVersion fileVersion, bool inWindow, bool readOnly)
		{
			FileVersion viewable;
			if (inWindow && DWFControl.IsFileVersionViewable(fileVersion, out viewable) && !new DWFControl().IsDWFViewerInstalled)
			{
				CommonMessageBox.Show(Utilities.ResourceUtil.GetString("DWFViewerNotInstalled"), Utilities.ResourceUtil.GetString("errorDlgTitle"));
				return;
			}
			IViewExtensionHandler view = FileTypeHandlers.Get<IViewExtensionHandler>("document.view", fileVersion.Name);
			IViewLauncherExtensionHandler launcher = FileTypeHandlers.Get<IViewLauncherExtensionHandler>("document.viewlauncher", fileVersion.Name);
			if (view != null && launcher != null)
			{
				view.View(fileVersion, launcher);
				return;
			}
			string dir = Path.Combine(GetTempViewerDirectory(), fileVersion.Id.ToString());
			Directory.CreateDirectory(dir);
			fileVersion.DownloadFileVersion(dir, VaultUtils.CommandMultiSiteSyncProvider);
			LastViewedFile = Path.Combine(dir, fileVersion.Name);
			if (launcher != null)
			{
				launcher.LaunchViewer(LastViewedFile, null);
				return;
			}
			try
			{
				EditCommand.OpenLocalFile(LastViewedFile);
			}
			catch (System.ComponentModel.Win32Exception)
			{
			}
		}
	}
}
