using System;
using System.Collections;
using System.IO;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// File command: renames the selected file through its file type's rename handler
	/// ("document.rename"), which gathers the files that reference it, makes the renamed file
	/// beside the old one and repairs their references; the file is then checked in under its new
	/// name, and its parents with their repaired copies. Off where the file type has no rename handler.
	/// </summary>
	public class FileRenameCommand : FileHandlerCommand<IRenameExtensionHandler>
	{
		/// <summary>Asks for the new name (replaced by tests); null cancels.</summary>
		public static Func<string, string> ChooseName = name => FileOperation.Prompt("Rename " + name, name);

		public FileRenameCommand() : base("document.rename")
		{
		}

		protected override void Execute(ExplorerCommandContext context, FileVersion fileVersion, IRenameExtensionHandler handler)
		{
			Hashtable checkedOut = new Hashtable();
			try
			{
				ArrayList nodes = handler.GetDependents(fileVersion, false);
				FileOperation.Download(nodes);
				PluginOperationNode root = (PluginOperationNode)nodes[0];
				string restriction = handler.IsPrecheckRequired(fileVersion) ? handler.GetRenameFileRestriction(root.LocalPath) : null;
				if (!string.IsNullOrEmpty(restriction))
					throw new Exception(restriction);
				string newName = ChooseName(fileVersion.Name);
				if (string.IsNullOrEmpty(newName) || newName == fileVersion.Name)
					return;
				// Another file of the folder under that name (the file itself may change its name's case, as the server allows).
				if (!string.Equals(newName, fileVersion.Name, StringComparison.OrdinalIgnoreCase) && FileOperation.Holds(Folders.GetFolderByPath(root.VirtualPath), newName, "Rename"))
					return;
				// The file, and the files referencing it whose references the handler repairs.
				ArrayList changed = new ArrayList();
				changed.Add(root);
				foreach (PluginOperationNode parent in root.ParentDependencies)
				{
					if (parent.CheckoutAllowed && nodes.Contains(parent))
						changed.Add(parent);
				}
				FileOperation.CheckOut(changed, checkedOut);
				ArrayList results;
				handler.AcquireRename(fileVersion.File, newName, false, nodes);
				handler.DoRename(new FileOperation.Progress(), out results);
				FileOperation.Check(results);
				handler.PostProcess(new FileOperation.Progress(), out results);
				FileOperation.Check(results);
				string comment = "Renamed from " + fileVersion.Name;
				FileVersion renamed = FileOperation.CheckIn(root, (File)checkedOut[root], Path.Combine(Path.GetDirectoryName(root.LocalPath), newName), newName, null, null, comment);
				checkedOut.Remove(root);
				System.IO.File.Delete(root.LocalPath);
				foreach (PluginOperationNode parent in changed)
				{
					if (parent == root)
						continue;
					FileOperation.CheckIn(parent, (File)checkedOut[parent], parent.LocalPath, null, fileVersion.File, renamed, comment);
					checkedOut.Remove(parent);
				}
			}
			catch (Exception ex)
			{
				FileOperation.Undo(checkedOut, ex, "Rename");
			}
			FileGetDependencies.Publish(context, null);
		}
	}
}
