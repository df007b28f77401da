using System;
using System.Collections;
using System.IO;
using System.Linq;
using Connectivity.Explorer;
using Connectivity.Explorer.Document;
using Connectivity.Services.Document;
using Xunit;
using File = System.IO.File;
using Folders = Connectivity.Explorer.Document.Folders;
using Vault = Connectivity.Tests.Vault;

// Handler jobs on drawings the server holds: a server of its own with a folder where Parent.dwg
// references Child.dwg, the client signed in to it, the files downloaded to the working folder.
[Collection("Vault")]
public class ServerJobTests
{
	private readonly Vault m_vault;

	private class Progress : IProgressNotifier
	{
		public string Label;
		public int Files, Steps;
		public string LabelText { set { Label = value; } }
		public int NumFiles { set { Files = value; } }
		public void IncrementProgress() { Steps++; }
		public bool DialogCancelled { get { return false; } }
	}

	public ServerJobTests(Vault vault)
	{
		m_vault = vault;
		if (!vault.Service.FolderServices.FolderPathExists("$/Drawings"))
		{
			Connectivity.Services.Document.Folder folder = vault.NewFolder("Drawings");
			Connectivity.Services.Document.File child = vault.AddFile(folder, "Child.dwg", DrawingText());
			vault.AddFile(folder, "Parent.dwg", DrawingText("XREF\tChild\tChild.dwg"), new long[] { child.FileVersion.Id });
			// A text file that also references the drawing: its reference can't be repaired.
			Connectivity.Services.Document.File other = vault.AddFile(folder, "Other.dwg", DrawingText("HEADERVAR\tTITLE\tOther"));
			vault.AddFile(folder, "Notes.txt", "see Other.dwg", new long[] { other.FileVersion.Id });
			vault.AddFile(folder, "Broken.dwg", "not a drawing");
		}
	}

	private static string DrawingText(params string[] records)
	{
		string path = Path.Combine(Handlers.NewFolder(), "d.dwg");
		Handlers.Drawing(path, records);
		return File.ReadAllText(path);
	}

	/// <summary>Signs the client in and points its working folder at a new local folder.</summary>
	private string SignIn()
	{
		ExplorerStart start = Handlers.Start();
		Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
		string local = Handlers.NewFolder();
		CurrentWorkingFolder.Instance.Root = local;
		return local;
	}

	private static FileVersion Latest(string path)
	{
		Connectivity.Services.Document.Folder folder = Folders.GetFolderByPath(path.Substring(0, path.LastIndexOf('/')));
		foreach (FileVersion version in Folders.GetLatestFileVersions(new[] { folder }, Connectivity.Services.Document.File.Attributes.None)[0])
		{
			if (version.Name == path.Substring(path.LastIndexOf('/') + 1))
				return version;
		}
		return null;
	}

	[Fact]
	public void Rename_a_drawing_and_repair_the_reference_of_its_parent()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = SignIn();
			FileVersion child = Latest("$/Drawings/Child.dwg");
			IRenameExtensionHandler handler = (IRenameExtensionHandler)Handlers.For("document.rename", child.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerAutocad.RenameExtensionHandler>(handler);

			// The file and the parent that references it, at their working-folder paths.
			ArrayList nodes = handler.GetDependents(child, false);
			Assert.Equal(new[] { "Child.dwg", "Parent.dwg" }, nodes.Cast<PluginOperationNode>().Select(n => n.FileVersion.Name).OrderBy(n => n).ToArray());
			foreach (PluginOperationNode node in nodes)
			{
				Assert.Equal(Path.Combine(local, "Drawings", node.FileVersion.Name), node.LocalPath);
				Directory.CreateDirectory(Path.GetDirectoryName(node.LocalPath));
				node.FileVersion.DownloadFileVersion(Path.GetDirectoryName(node.LocalPath), null);
			}

			handler.AcquireRename(child.File, "Beam.dwg", false, nodes);
			ArrayList results;
			Progress progress = new Progress();
			handler.DoRename(progress, out results);
			Assert.All(results.Cast<RenameResult>(), r => Assert.True(r.Success, r.Message));
			Assert.True(File.Exists(Path.Combine(local, "Drawings", "Beam.dwg")));
			// The renamed copy is made beside the old file, which the rename command then replaces in the vault.
			Assert.True(File.Exists(Path.Combine(local, "Drawings", "Child.dwg")));
			Assert.Contains("XREF\tChild\tBeam.dwg", File.ReadAllLines(Path.Combine(local, "Drawings", "Parent.dwg")));

			// A drawing referenced by a file that is no drawing: the handler refuses the rename.
			FileVersion other = Latest("$/Drawings/Other.dwg");
			Exception ex = Assert.ThrowsAny<Exception>(() => handler.GetDependents(other, false));
			Assert.Contains("Notes.txt", ex.Message);
		});
		Assert.Empty(messages);
	}

	private static ArrayList Download(ArrayList nodes)
	{
		foreach (PluginOperationNode node in nodes)
		{
			Directory.CreateDirectory(Path.GetDirectoryName(node.LocalPath));
			if (!File.Exists(node.LocalPath))
				node.FileVersion.DownloadFileVersion(Path.GetDirectoryName(node.LocalPath), null);
		}
		return nodes;
	}

	[Fact]
	public void Copy_a_drawing_with_its_reference_and_point_the_copy_at_the_copied_child()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = SignIn();
			FileVersion parent = Latest("$/Drawings/Parent.dwg");
			ICopyExtensionHandler handler = (ICopyExtensionHandler)Handlers.For("document.copy", parent.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerAutocad.CopyExtensionHandler>(handler);

			ArrayList nodes = Download(handler.GetDependents(parent, FileVersion.DependencyRelationEnum.Children, false));
			Assert.Equal(new[] { "Parent.dwg", "Child.dwg" }, nodes.Cast<PluginOperationNode>().Select(n => n.FileVersion.Name).ToArray());
			// The dialog's defaults: the selected drawing copied, its reference left where it is.
			Assert.Equal(PluginOperationNode.FileOperationType.FixedCopy, ((PluginOperationNode)nodes[0]).OperationType);
			Assert.Equal(PluginOperationNode.FileOperationType.OutOfScopeCopy, ((PluginOperationNode)nodes[1]).OperationType);
			string target = Path.Combine(local, "Copy");
			foreach (PluginOperationNode node in nodes)
			{
				// The user copies the reference too; the command hands both on as copies.
				node.OperationType = PluginOperationNode.FileOperationType.Copy;
				node.NewFilePath = target;
				node.NewFileName = "New" + node.OriginalFileName;
			}

			ArrayList results;
			Progress progress = new Progress();
			Assert.False(handler.DoCopy(nodes, progress, out results));
			Assert.Empty(results.Cast<object>().OfType<PluginStatus>().Where(r => !r.Success));
			Assert.False(handler.PostCopy(out results));
			Assert.True(File.Exists(Path.Combine(target, "NewChild.dwg")));
			Assert.Contains("XREF\tChild\tNewChild.dwg", File.ReadAllLines(Path.Combine(target, "NewParent.dwg")));
			// The source drawing keeps its reference.
			Assert.Contains("XREF\tChild\tChild.dwg", File.ReadAllLines(Path.Combine(local, "Drawings", "Parent.dwg")));
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void Replace_a_drawings_reference_with_another_drawing()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = SignIn();
			FileVersion child = Latest("$/Drawings/Child.dwg");
			IReplaceExtensionHandler handler = (IReplaceExtensionHandler)Handlers.For("document.replace", child.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerAutocad.ReplaceExtensionHandler>(handler);

			// The replaced file first, then the parents whose references change.
			ArrayList nodes = Download(handler.GetDependents(child));
			Assert.Equal(new[] { "Child.dwg", "Parent.dwg" }, nodes.Cast<PluginOperationNode>().Select(n => n.FileVersion.Name).ToArray());
			string other = Path.Combine(local, "Drawings", "Other.dwg");
			Latest("$/Drawings/Other.dwg").DownloadFileVersion(Path.GetDirectoryName(other), null);
			Assert.Null(handler.GetReplaceFileRestriction(other));

			PluginOperationNode replaced = (PluginOperationNode)nodes[0];
			replaced.OperationType = PluginOperationNode.FileOperationType.UnchangedButReplacedDependent;
			replaced.NewFileName = "Other.dwg";
			ArrayList errors = handler.UpdateReferences(nodes, new Progress());
			Assert.Empty(errors.Cast<PluginStatus>().Where(e => !e.Success));
			Assert.Contains("XREF\tChild\tOther.dwg", File.ReadAllLines(Path.Combine(local, "Drawings", "Parent.dwg")));

			// A drawing of the electrical variant can't be the replacement.
			string electrical = Handlers.Drawing(Path.Combine(local, "Electrical.dwg"), "HEADERVAR\tFILETYPE\t2");
			Assert.Equal("Electrical.dwg was made by another application of the CAD family and can't replace a plain drawing.", handler.GetReplaceFileRestriction(electrical));
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void Move_a_drawing_and_repair_the_reference_of_the_parent_left_behind()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = SignIn();
			FileVersion child = Latest("$/Drawings/Child.dwg");
			IMoveExtensionHandler handler = (IMoveExtensionHandler)Handlers.For("document.move", child.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerAutocad.MoveExtensionHandler>(handler);

			// The moved drawing and its parent, as the move command gathers them.
			ArrayList children, parents;
			ArrayList nodes = RenameExtHandler.GetDependentOperationNodes(child, false, null, out children, out parents);
			new GetFileVersionDependentsHelper().GetVirtualPaths(nodes);
			Download(nodes);
			PluginOperationNode moved = (PluginOperationNode)nodes[0];
			PluginOperationNode parent = (PluginOperationNode)nodes[1];
			Assert.Equal("Parent.dwg", parent.FileVersion.Name);
			string target = Path.Combine(local, "Drawings", "Sub");
			moved.OperationType = PluginOperationNode.FileOperationType.Move;
			moved.NewFilePath = target;
			parent.OperationType = PluginOperationNode.FileOperationType.Nothing;
			Assert.True(handler.CanUpdateReferences(parent));
			Assert.Equal(string.Empty, handler.IsTargetLocationValid(null));

			ArrayList results;
			Progress progress = new Progress();
			Assert.False(handler.GatherReferences(nodes, progress, out results));
			Directory.CreateDirectory(target);
			File.Move(moved.LocalPath, moved.FullyQualifiedNewFile);
			Assert.False(handler.UpdateReferences(nodes, progress, out results));
			Assert.Contains("XREF\tChild\tSub/Child.dwg", File.ReadAllLines(parent.LocalPath));
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void View_downloads_a_drawing_with_its_references_and_hands_it_to_the_viewer_launcher()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			SignIn();
			FileVersion parent = Latest("$/Drawings/Parent.dwg");
			IViewExtensionHandler handler = (IViewExtensionHandler)Handlers.For("document.view", parent.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerAutocad.ViewExtensionHandler>(handler);
			// No viewer is installed here: the launcher of 013 takes its not-installed path.
			IViewLauncherExtensionHandler launcher = (IViewLauncherExtensionHandler)Handlers.For("document.viewlauncher", "a.txt")[0];
			string dir = ViewUtils.GetViewerTempDir(parent);
			if (Directory.Exists(dir))
				Directory.Delete(dir, true);
			handler.View(parent, launcher);

			string[] files = Directory.GetFiles(dir, "*.dwg", SearchOption.AllDirectories).Select(Path.GetFileName).OrderBy(n => n).ToArray();
			Assert.Equal(new[] { "Child.dwg", "Parent.dwg" }, files);
			Assert.True(File.Exists(Directory.GetFiles(dir, "avwin.ini", SearchOption.AllDirectories).Single()));
		});
		Assert.Equal(new[] { "The viewer is not installed on this computer." }, messages);
	}

	[Fact]
	public void Edit_checks_a_drawing_out_with_its_references_and_opens_it_with_the_desktops_program()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = SignIn();
			FileVersion parent = Latest("$/Drawings/Parent.dwg");
			IEditExtensionHandler handler = (IEditExtensionHandler)Handlers.For("document.edit", parent.Name)[0];
			Assert.Equal("CAD application", handler.GetEditorName());
			EditCommandHelper helper = new EditCommandHelper(parent, Folders.GetFolderByPath("$/Drawings"));
			try
			{
				// No CAD host is registered here and the desktop has no program for drawings:
				// the shell's refusal reaches the caller once the file is checked out.
				Exception ex = Record.Exception(() => handler.OnExecute(helper));
				Assert.True(ex == null || ex is System.ComponentModel.Win32Exception, ex == null ? "" : ex.ToString());
				Assert.True(File.Exists(Path.Combine(local, "Drawings", "Parent.dwg")));
				Assert.True(File.Exists(Path.Combine(local, "Drawings", "Child.dwg")));
				Assert.True(Latest("$/Drawings/Parent.dwg").File.CheckedOut);
			}
			finally
			{
				helper.UndoCheckoutEditFile();
			}
			Assert.False(Latest("$/Drawings/Parent.dwg").File.CheckedOut);

			// A drawing the host can't read: its open error is shown and the check-out undone.
			FileVersion broken = Latest("$/Drawings/Broken.dwg");
			handler.OnExecute(new EditCommandHelper(broken, Folders.GetFolderByPath("$/Drawings")));
			Assert.False(Latest("$/Drawings/Broken.dwg").File.CheckedOut);
		});
		Assert.Equal(new[] { "The drawing could not be opened." }, messages);
	}
}
