using System;
using System.Collections;
using System.IO;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// File command: moves the selected file to another vault folder through its file type's move
	/// handler ("document.move"): the handler's restrictions and the files it adds (a project
	/// file), then the server's move, the local copy moved to the folder's working folder and the
	/// references of the files that use it repaired by the handler; those are checked in. Off
	/// where the file type has no move handler.
	/// </summary>
	public class FileMoveCommand : FileHandlerCommand<IMoveExtensionHandler>
	{
		/// <summary>Asks for the vault folder to move to (replaced by tests); null cancels.</summary>
		public static Func<string, string> ChooseFolder = folder => FileOperation.Prompt("Move to vault folder", folder);

		public FileMoveCommand() : base("document.move")
		{
		}

		protected override void Execute(ExplorerCommandContext context, FileVersion fileVersion, IMoveExtensionHandler handler)
		{
			Hashtable checkedOut = new Hashtable();
			try
			{
				// The file and the files that reference it.
				ArrayList children, parents;
				ArrayList nodes = RenameExtHandler.GetDependentOperationNodes(fileVersion, false, null, out children, out parents);
				new GetFileVersionDependentsHelper().GetVirtualPaths(nodes);
				PluginOperationNode root = (PluginOperationNode)nodes[0];
				string path = ChooseFolder(root.VirtualPath);
				if (string.IsNullOrEmpty(path) || path.TrimEnd('/') == root.VirtualPath)
					return;
				Folder source = Folders.GetFolderByPath(root.VirtualPath);
				Folder target = Folders.GetFolderByPath(path.TrimEnd('/'));
				string restriction = handler.GetMoveRestrictions(fileVersion, root.LocalPath);
				if (string.IsNullOrEmpty(restriction))
					restriction = handler.IsTargetLocationValid(target);
				if (string.IsNullOrEmpty(restriction))
					nodes.AddRange(handler.GatherAdditionalDependencies(nodes, target.FullName, out restriction));
				ArrayList issues = new ArrayList();
				handler.CheckMoveValidity(nodes, issues);
				if (string.IsNullOrEmpty(restriction) && issues.Count > 0)
					restriction = (string)issues[0];
				if (!string.IsNullOrEmpty(restriction))
					throw new Exception(restriction);
				FileOperation.Download(nodes);
				root.OperationType = PluginOperationNode.FileOperationType.Move;
				root.NewFilePath = CurrentWorkingFolder.Instance.Retrieve(target.FullName);
				root.NewVirtualPath = target.FullName + "/" + fileVersion.Name;
				// The parents the handler repairs are checked out; the others keep their references.
				ArrayList changed = new ArrayList();
				foreach (PluginOperationNode parent in root.ParentDependencies)
				{
					if (!handler.CanUpdateReferences(parent))
						continue;
					parent.OperationType = PluginOperationNode.FileOperationType.AddNew;
					changed.Add(parent);
				}
				FileOperation.CheckOut(changed, checkedOut);
				DocumentServices.Service.FileServices.MoveFile(fileVersion.File, source, target);
				handler.PostVaultMove(fileVersion, source, target);
				ArrayList results;
				handler.GatherReferences(nodes, new FileOperation.Progress(), out results);
				FileOperation.Check(results);
				Directory.CreateDirectory(root.NewFilePath);
				System.IO.File.Delete(root.FullyQualifiedNewFile);
				System.IO.File.Move(root.LocalPath, root.FullyQualifiedNewFile);
				handler.UpdateReferences(nodes, new FileOperation.Progress(), out results);
				FileOperation.Check(results);
				foreach (PluginOperationNode parent in changed)
				{
					FileOperation.CheckIn(parent, (File)checkedOut[parent], parent.LocalPath, null, null, null, fileVersion.Name + " moved to " + target.FullName);
					checkedOut.Remove(parent);
				}
			}
			catch (Exception ex)
			{
				FileOperation.Undo(checkedOut, ex, "Move");
			}
			FileGetDependencies.Publish(context, null);
		}
	}
}
