using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// A file command that hands the one selected file to its file type's handler of the command's
	/// key: on where the file type has one.
	/// </summary>
	public abstract class FileHandlerCommand<T> : ExplorerCommand where T : class
	{
		private readonly string m_key;

		protected FileHandlerCommand(string key)
		{
			m_key = key;
		}

		protected virtual T Handler(FileVersion fileVersion)
		{
			return fileVersion == null ? null : FileTypeHandlers.Get<T>(m_key, fileVersion.Name);
		}

		public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
		{
			// The selected file as the view holds it: the server is asked when the command runs.
			ArrayList objects = context.CurrentSelectionSet == null ? new ArrayList() : context.CurrentSelectionSet.Objects;
			File file = objects.Count == 1 ? objects[0] as File : null;
			commandState.Visible = true;
			commandState.Enabled = file != null && Handler(file.FileVersion) != null;
		}

		public override void OnExecute(ExplorerCommandContext context)
		{
			FileVersion fileVersion = FileOperation.Selected(context);
			T handler = Handler(fileVersion);
			if (handler != null)
				Execute(context, fileVersion, handler);
		}

		protected abstract void Execute(ExplorerCommandContext context, FileVersion fileVersion, T handler);
	}

	/// <summary>
	/// What the file commands that hand a file to its type's handler share (Rename..., Move...,
	/// Replace..., Batch Plot..., Update Properties): the one selected file, the prompt for the one
	/// value a command asks, the local copies of the handler's nodes, and the check-outs and
	/// check-ins of the files the handler changed.
	/// </summary>
	internal static class FileOperation
	{
		internal class Progress : IProgressNotifier
		{
			public string LabelText { set { } }
			public int NumFiles { set { } }
			public void IncrementProgress() { }
			public bool DialogCancelled { get { return false; } }
		}

		/// <summary>The latest version of the one selected file, or null.</summary>
		internal static FileVersion Selected(ExplorerCommandContext context)
		{
			ArrayList versions = FileGetDependencies.SelectedFileVersions(context.CurrentSelectionSet);
			return versions.Count == 1 ? (FileVersion)versions[0] : null;
		}

		/// <summary>Asks for one value (title, the text to start from); null when cancelled.</summary>
		internal static string Prompt(string title, string value)
		{
			using (Form form = new Form())
			{
				TextBox box = new TextBox { Text = value, Dock = DockStyle.Top };
				Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
				form.Text = title;
				form.ClientSize = new System.Drawing.Size(320, 60);
				form.Controls.Add(box);
				form.Controls.Add(ok);
				form.AcceptButton = ok;
				return form.ShowDialog() == DialogResult.OK ? box.Text : null;
			}
		}

		/// <summary>The local path of a vault file: its folder's working folder and its name.</summary>
		internal static string LocalPath(Folder folder, string name)
		{
			return VaultHierarchyItem.FormLocalPathFromVirtualPath(folder.FullName.TrimEnd('/') + "/" + name);
		}

		/// <summary>
		/// Whether the folder holds a file named name already, which is then shown under title: such a
		/// name is refused before the handler runs, which would write over that file's working copy.
		/// </summary>
		internal static bool Holds(Folder folder, string name, string title)
		{
			foreach (File file in folder.GetFiles(File.Attributes.Hidden))
			{
				if (string.Equals(file.Name, name, StringComparison.OrdinalIgnoreCase))
				{
					CommonMessageBox.Show(folder.FullName + " holds " + file.Name + " already.", title);
					return true;
				}
			}
			return false;
		}

		/// <summary>Gets each node's file to its local path, where it is missing (a project file's node names its folder only).</summary>
		internal static void Download(ArrayList nodes)
		{
			foreach (PluginOperationNode node in nodes)
			{
				if (node.LocalPath == null)
					node.LocalPath = VaultHierarchyItem.FormLocalPathFromVirtualPath(node.VirtualPath + "/" + node.FileVersion.Name);
				Download(node.FileVersion, node.LocalPath);
			}
		}

		/// <summary>Gets the version's file to localPath where it is missing.</summary>
		internal static void Download(FileVersion fileVersion, string localPath)
		{
			Directory.CreateDirectory(Path.GetDirectoryName(localPath));
			if (!System.IO.File.Exists(localPath))
				fileVersion.DownloadFileVersion(Path.GetDirectoryName(localPath), fileVersion.Name, VaultUtils.CommandMultiSiteSyncProvider);
		}

		/// <summary>
		/// Checks the nodes' files out to their local paths (their latest versions come down); the
		/// server refuses a file checked out already. checkedOut gets each node with its file.
		/// </summary>
		internal static void CheckOut(ArrayList nodes, Hashtable checkedOut)
		{
			foreach (PluginOperationNode node in nodes)
			{
				File file = Files.GetFileByMasterId(node.FileVersion.File.MasterId);
				file.CheckoutLatestFileVersion(Folders.GetFolderByPath(node.VirtualPath), Environment.MachineName, node.LocalPath, string.Empty,
					Path.GetDirectoryName(node.LocalPath), VaultUtils.CommandMultiSiteSyncProvider);
				checkedOut[node] = file;
			}
		}

		/// <summary>Shows why the command stopped and undoes the check-outs still open (their local copies replaced by the server's).</summary>
		internal static void Undo(Hashtable checkedOut, Exception ex, string title)
		{
			foreach (DictionaryEntry entry in checkedOut)
				((File)entry.Value).UndoCheckout(Path.GetDirectoryName(((PluginOperationNode)entry.Key).LocalPath));
			CommonMessageBox.Show(ExplorerApp.ExceptionParser.GetMessage(ex), title);
		}

		/// <summary>Throws the first failed result (a PluginStatus or RenameResult) of a handler's step.</summary>
		internal static void Check(ArrayList results)
		{
			foreach (object result in results ?? new ArrayList())
			{
				PluginStatus status = result as PluginStatus;
				RenameResult rename = result as RenameResult;
				if (status != null && !status.Success)
					throw new Exception(status.ToString());
				if (rename != null && !rename.Success)
					throw new Exception(rename.Message);
			}
		}

		/// <summary>
		/// Checks file in from path (under newName, when given) with the references of the node's
		/// version; a reference to replaced's file now names replacement. Returns the new version.
		/// </summary>
		internal static FileVersion CheckIn(PluginOperationNode node, File file, string path, string newName, File replaced, FileVersion replacement, string comment)
		{
			ArrayList dependencies = new ArrayList();
			foreach (FileVersion.Dependency dependency in node.FileVersion.GetChildDependencies(false, false, File.Attributes.Hidden))
			{
				bool swap = replaced != null && dependency.Child.File.MasterId == replaced.MasterId;
				dependencies.Add(swap ? new FileVersion.Dependency(node.FileVersion, replacement, dependency.IsManulAdd, dependency.LinkType) : dependency);
			}
			return DocumentServices.Service.FileServices.CheckinFileWithDependencies(file, comment, false, path,
				(FileVersion.Dependency[])dependencies.ToArray(typeof(FileVersion.Dependency)), newName, null, true);
		}
	}
}
