using System;
using System.Collections;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>The files a file command works on: the selected files' latest versions and their related files.</summary>
	public class FileGetDependencies : IGetDependencies
	{
		private readonly ArrayList m_fileVersions;

		public FileGetDependencies(ArrayList fileVersions)
		{
			m_fileVersions = fileVersions;
		}

		public ArrayList GetSelectionList()
		{
			return new ArrayList(m_fileVersions);
		}

		public ArrayList GetDependencyList(FileVersion.DependencyRelationEnum relations, bool getLatest, bool recurseChildren, bool recurseParents, File.Attributes fileAttribs)
		{
			ArrayList items = new ArrayList();
			foreach (FileVersion fileVersion in m_fileVersions)
			{
				foreach (EnhancedHierarchyItem item in EnhancedHierarchyItem.GetDependencyList(fileVersion, relations, getLatest, recurseChildren, recurseParents, fileAttribs))
				{
					EnhancedHierarchyItem match;
					if (EnhancedHierarchyItem.FindMatchingFileInList(items, item.VirtualPath, item.File, out match) < 0)
						items.Add(item);
				}
			}
			return items;
		}

		public int NumSelections
		{
			get { return m_fileVersions.Count; }
		}

		public string GetSelectionName(int index)
		{
			return ((FileVersion)m_fileVersions[index]).Name;
		}

		public bool AllSelectionsInList(ArrayList ehiList)
		{
			foreach (FileVersion fileVersion in m_fileVersions)
			{
				EnhancedHierarchyItem match;
				if (EnhancedHierarchyItem.FindMatchingFileInList(ehiList, fileVersion, out match) < 0)
					return false;
			}
			return true;
		}

		/// <summary>The latest versions of the selection's files, read again from the server.</summary>
		public static ArrayList SelectedFileVersions(ExplorerSelectionSet selection)
		{
			ArrayList versions = new ArrayList();
			if (selection == null)
				return versions;
			foreach (object obj in selection.Objects)
			{
				File file = obj as File;
				if (file == null)
					continue;
				File latest = Files.GetFileByMasterId(file.MasterId) ?? file;
				versions.Add(latest.FileVersion);
			}
			return versions;
		}

		/// <summary>Whether the selection holds a file that is (checkedOut) or isn't checked out.</summary>
		public static bool AnySelected(ExplorerSelectionSet selection, bool checkedOut)
		{
			foreach (object obj in selection.Objects)
			{
				File file = obj as File;
				if (file != null && file.CheckedOut == checkedOut)
					return true;
			}
			return false;
		}

		/// <summary>The folder of the navigation's selection, or null.</summary>
		public static Folder NavigationFolder(ExplorerCommandContext context)
		{
			return context.NavSelectionSet == null ? null : context.NavSelectionSet.GetSingleSelection() as Folder;
		}

		/// <summary>Shows the files a command changed (the main window reads them again).</summary>
		internal static void Publish(ExplorerCommandContext context, ArrayList updateItems)
		{
			if (updateItems != null)
			{
				foreach (UpdateItem item in updateItems)
				{
					if (item.Addition)
						context.ChangeList.OnAddition(item.Child, item.Parent);
					else
						context.ChangeList.OnUpdate(item.Child, true);
				}
			}
			ExplorerApp.Application.RefreshForm();
		}
	}

	/// <summary>The file type's handler for a command ("document.edit" ...), preferred first.</summary>
	public static class FileTypeHandlers
	{
		/// <summary>The first of the handlers for command and fileName that is a T, or null.</summary>
		public static T Get<T>(string command, string fileName) where T : class
		{
			ExtHandlerManager manager = ExplorerApp.Instance.ExtHandlerManager;
			if (manager == null)
				return null;
			foreach (object handler in manager.GetCommandHandler(command, fileName, string.Empty))
			{
				T found = handler as T;
				if (found != null)
					return found;
			}
			return null;
		}
	}

	/// <summary>Folder command: adds local files to the folder (the add dialog, or the plug-in's add through its hook).</summary>
	public class AddFilesCommand : ExplorerCommand
	{
		/// <summary>Asks for the local files to add (replaced by tests); the default is the open-file dialog, several at once.</summary>
		public static Func<string[]> ChooseFiles = delegate
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				dialog.Multiselect = true;
				dialog.Title = "Add Files";
				return dialog.ShowDialog() == DialogResult.OK ? dialog.FileNames : null;
			}
		};

		public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
		{
			commandState.Visible = true;
			commandState.Enabled = FileGetDependencies.NavigationFolder(context) != null;
		}

		public override void OnExecute(ExplorerCommandContext context)
		{
			Folder folder = FileGetDependencies.NavigationFolder(context);
			string[] files = folder == null ? null : ChooseFiles();
			if (files == null || files.Length == 0)
				return;
			ArrayList updateList;
			AddCommandHelper.DoAddFilesOperation(folder, files, false, out updateList);
			FileGetDependencies.Publish(context, updateList);
		}
	}

	/// <summary>File command: checks the selected files out to their working folders.</summary>
	public class FileCheckOutCommand : ExplorerCommand
	{
		public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
		{
			commandState.Visible = true;
			commandState.Enabled = FileGetDependencies.AnySelected(context.CurrentSelectionSet, false);
		}

		public override void OnExecute(ExplorerCommandContext context)
		{
			ArrayList versions = FileGetDependencies.SelectedFileVersions(context.CurrentSelectionSet);
			if (versions.Count == 0)
				return;
			CheckOutCommand.CheckOutDataModel model = new CheckOutCommand.CheckOutDataModel(new FileGetDependencies(versions), FileGetDependencies.NavigationFolder(context), false, true);
			CheckOutCommand.DoCheckOut(model);
			FileGetDependencies.Publish(context, null);
		}
	}

	/// <summary>File command: checks the selected files in (the check-in dialog, or the plug-in's through its hook).</summary>
	public class FileCheckInCommand : ExplorerCommand
	{
		public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
		{
			commandState.Visible = true;
			commandState.Enabled = FileGetDependencies.AnySelected(context.CurrentSelectionSet, true);
		}

		public override void OnExecute(ExplorerCommandContext context)
		{
			ArrayList versions = FileGetDependencies.SelectedFileVersions(context.CurrentSelectionSet);
			if (versions.Count == 0)
				return;
			ArrayList updateItems;
			CheckInCommand.DoCheckinOperation(new FileGetDependencies(versions), FileGetDependencies.NavigationFolder(context), false, out updateItems);
			FileGetDependencies.Publish(context, updateItems);
		}
	}
}
