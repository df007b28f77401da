using System;
using System.Collections;
using System.IO;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// File command: replaces the selected file with another vault file in the files that
	/// reference it, through its file type's replace handler ("document.replace"): the handler
	/// validates the replacement, then repoints the parents' references; the parents are checked
	/// in referencing the replacement. Off where the file type has no replace handler.
	/// </summary>
	public class FileReplaceCommand : FileHandlerCommand<IReplaceExtensionHandler>
	{
		/// <summary>Asks for the vault path of the replacing file (replaced by tests); null cancels.</summary>
		public static Func<string, string> ChooseFile = path => FileOperation.Prompt("Replace " + path + " with", path);

		public FileReplaceCommand() : base("document.replace")
		{
		}

		protected override void Execute(ExplorerCommandContext context, FileVersion fileVersion, IReplaceExtensionHandler handler)
		{
			Hashtable checkedOut = new Hashtable();
			try
			{
				// The file first, then the files referencing it and theirs, and the project files they are read with.
				ArrayList nodes = handler.GetDependents(fileVersion);
				PluginOperationNode root = (PluginOperationNode)nodes[0];
				nodes.AddRange(handler.GetAdditionalDependents(root));
				string path = ChooseFile(root.VirtualPath + "/" + fileVersion.Name);
				if (string.IsNullOrEmpty(path) || path == root.VirtualPath + "/" + fileVersion.Name)
					return;
				File replacement = DocumentServices.Service.FileServices.FindFilebyPath(path);
				if (replacement == null)
					throw new Exception(path + " is not in the vault.");
				Folder folder = Folders.GetFolderByPath(path.Substring(0, path.LastIndexOf('/')));
				string restriction = handler.ValidateReplaceFile(fileVersion.File, nodes, replacement, folder);
				if (!string.IsNullOrEmpty(restriction))
					throw new Exception(restriction);
				FileOperation.Download(nodes);
				string local = FileOperation.LocalPath(folder, replacement.Name);
				FileOperation.Download(replacement.FileVersion, local);
				restriction = handler.GetReplaceFileRestriction(local);
				if (!string.IsNullOrEmpty(restriction))
					throw new Exception(restriction);
				root.OperationType = PluginOperationNode.FileOperationType.UnchangedButReplacedDependent;
				root.NewFileName = replacement.Name;
				root.NewFilePath = Path.GetDirectoryName(local);
				ArrayList parents = new ArrayList(root.ParentDependencies);
				foreach (PluginOperationNode parent in parents)
					parent.OperationType = PluginOperationNode.FileOperationType.AddNew;
				FileOperation.CheckOut(parents, checkedOut);
				FileOperation.Check(handler.UpdateReferences(nodes, new FileOperation.Progress()));
				foreach (PluginOperationNode parent in parents)
				{
					FileOperation.CheckIn(parent, (File)checkedOut[parent], parent.LocalPath, null, fileVersion.File, replacement.FileVersion, fileVersion.Name + " replaced with " + path);
					checkedOut.Remove(parent);
				}
			}
			catch (Exception ex)
			{
				FileOperation.Undo(checkedOut, ex, "Replace");
			}
			FileGetDependencies.Publish(context, null);
		}
	}
}
