using System;
using System.Collections;
using System.IO;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// File command: copies the selected file under a new name in its folder through its file
	/// type's copy handler ("document.copy"), which sets the command's state, gathers the files it
	/// references (they stay referenced), copies and repairs; the copy is then added to the folder
	/// with the references of the file copied.
	/// </summary>
	public class FileCopyCommand : ExplorerCommand
	{
		/// <summary>Asks for the copy's name (replaced by tests); null cancels.</summary>
		public static Func<string, string> ChooseName = name => FileOperation.Prompt("Copy " + name, "Copy of " + name);

		private static FileVersion Selected(ExplorerCommandContext context, out ICopyExtensionHandler handler)
		{
			FileVersion fileVersion = FileOperation.Selected(context);
			handler = fileVersion == null ? null : FileTypeHandlers.Get<ICopyExtensionHandler>("document.copy", fileVersion.Name);
			return fileVersion;
		}

		public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
		{
			ICopyExtensionHandler handler;
			FileVersion fileVersion = Selected(context, out handler);
			commandState.Visible = true;
			commandState.Enabled = handler != null;
			if (handler != null)
				handler.OnUpdate(fileVersion, ref commandState);
		}

		public override void OnExecute(ExplorerCommandContext context)
		{
			ICopyExtensionHandler handler;
			FileVersion fileVersion = Selected(context, out handler);
			if (handler == null)
				return;
			handler.OnExecute();
			ArrayList nodes = handler.GetDependents(fileVersion, FileVersion.DependencyRelationEnum.Children, false);
			FileOperation.Download(nodes);
			PluginOperationNode root = (PluginOperationNode)nodes[0];
			string restriction = handler.GetCopyRestrictions(root.LocalPath, root);
			if (!string.IsNullOrEmpty(restriction))
			{
				CommonMessageBox.Show(restriction, "Copy");
				return;
			}
			string newName = ChooseName(fileVersion.Name);
			if (string.IsNullOrEmpty(newName))
				return;
			Folder folder = Folders.GetFolderByPath(root.VirtualPath);
			if (FileOperation.Holds(folder, newName, "Copy"))
				return;
			root.NewFileName = newName;
			ArrayList results;
			ArrayList failures = new ArrayList();
			handler.DoCopy(nodes, new FileOperation.Progress(), out results);
			failures.AddRange(results);
			handler.PostCopy(out results);
			failures.AddRange(results);
			foreach (object result in failures)
			{
				PluginStatus status = result as PluginStatus;
				if (status != null && !status.Success)
				{
					CommonMessageBox.Show(status.ToString(), "Copy");
					return;
				}
			}
			ArrayList references = new ArrayList();
			foreach (PluginVersionDependency dependency in root.ChildDependencies)
				references.Add(dependency.OperationNode.FileVersion.Id);
			long[] dependFileIds = references.Count == 0 ? null : (long[])references.ToArray(typeof(long));
			Folders.AddFile(folder, root.FullyQualifiedNewFile, "Copy of " + fileVersion.Name, dependFileIds,
				dependFileIds == null ? null : new string[dependFileIds.Length], null, null, null, fileVersion.FileClass, false);
			FileGetDependencies.Publish(context, null);
		}
	}
}
