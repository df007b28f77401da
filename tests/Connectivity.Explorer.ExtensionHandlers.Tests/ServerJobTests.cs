/*
 * Runs the CAD extension handlers against drawings held on the test server. The constructor seeds
 * a shared $/Drawings folder once. Each test then signs the client in and either asks Handlers.For
 * for the handler by command and file name, or clicks menu commands through Handlers.InMainWindow.
 * It then checks the resulting files in the working folder or on the server. Each test body runs
 * inside Handlers.RunAnsweringMessages, which hands back the messages raised during the run, so
 * each test can assert exactly which ones appeared. Drawings are written as tab-separated text
 * records such as XREF and HEADERVAR, so the checks compare whole lines.
 */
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
	/// <summary>
	/// The server fixture shared by the "Vault" collection; every folder and file the tests add is
	/// created through it.
	/// </summary>
	private readonly Vault m_vault;

	/// <summary>
	/// Records what a handler reports: the last label, the file count and the number of increments.
	/// It never reports a cancel, so every job runs to its end.
	/// </summary>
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
		// xUnit builds a new instance for each test, so the existence check keeps $/Drawings from
		// being created twice on the shared server. Tests that change files on the server seed
		// folders of their own instead.
		m_vault = vault;
		if (!vault.Service.FolderServices.FolderPathExists("$/Drawings"))
			Drawings("Drawings");
	}

	/// <summary>
	/// A folder of its own where Parent.dwg references Child.dwg, a text file references
	/// Other.dwg (its reference can't be repaired), and Broken.dwg is no drawing.
	/// </summary>
	private void Drawings(string name)
	{
		// Child.dwg is added first because Parent.dwg's dependency needs its version id.
		Connectivity.Services.Document.Folder folder = m_vault.NewFolder(name);
		Connectivity.Services.Document.File child = m_vault.AddFile(folder, "Child.dwg", DrawingText());
		// The id list gives the server a dependency matching the XREF record written in the
		// drawing text, so both sides agree before any job runs.
		m_vault.AddFile(folder, "Parent.dwg", DrawingText("XREF\tChild\tChild.dwg"), new long[] { child.FileVersion.Id });
		Connectivity.Services.Document.File other = m_vault.AddFile(folder, "Other.dwg", DrawingText("HEADERVAR\tTITLE\tOther"));
		m_vault.AddFile(folder, "Notes.txt", "see Other.dwg", new long[] { other.FileVersion.Id });
		// Plain text under a .dwg name; the tests expect the handlers' "not a valid drawing" or
		// "could not be opened" messages for it.
		m_vault.AddFile(folder, "Broken.dwg", "not a drawing");
	}

	private Connectivity.Services.Document.File Find(string path)
	{
		// Queries the server directly, so it returns null once a file has been renamed away.
		return m_vault.Service.FileServices.FindFilebyPath(path);
	}

	/// <summary>The lines of the server's copy of a file, and the names of the files it references there.</summary>
	private static string[] ServerLines(Connectivity.Services.Document.File file, out string[] references)
	{
		// Names are sorted so the tests can compare them with a fixed array.
		references = file.FileVersion.GetChildDependencies(false, false, Connectivity.Services.Document.File.Attributes.None)
			.Cast<FileVersion.Dependency>().Select(d => d.Child.Name).OrderBy(n => n).ToArray();
		// Downloading into a new folder on each call keeps the server's copy apart from the
		// working folder, so a check sees what was checked in rather than local edits.
		string dir = Handlers.NewFolder();
		file.FileVersion.DownloadFileVersion(dir, null);
		return File.ReadAllLines(Path.Combine(dir, file.Name));
	}

	private static string DrawingText(params string[] records)
	{
		// Handlers.Drawing writes the records into a throwaway file, and the text read back is
		// what AddFile takes as content. With no records the result is a drawing with no
		// references, as used for Child.dwg.
		string path = Path.Combine(Handlers.NewFolder(), "d.dwg");
		Handlers.Drawing(path, records);
		return File.ReadAllText(path);
	}

	/// <summary>Signs the client in and points its working folder at a new local folder.</summary>
	private string SignIn()
	{
		ExplorerStart start = Handlers.Start();
		// The assertion stops the test at once if sign-in fails, before anything else touches the
		// server.
		Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
		string local = Handlers.NewFolder();
		// The working folder root is shared state, so each sign-in gets a fresh local folder and
		// files downloaded by earlier tests can't affect later ones.
		CurrentWorkingFolder.Instance.Root = local;
		return local;
	}

	private static FileVersion Latest(string path)
	{
		// Splits the path at the last '/': "$/Drawings/Parent.dwg" gives folder "$/Drawings" and
		// name "Parent.dwg". Index [0] is the only folder passed, and null is returned when no
		// latest version has that name.
		Connectivity.Services.Document.Folder folder = Folders.GetFolderByPath(path.Substring(0, path.LastIndexOf('/')));
		foreach (FileVersion version in Folders.GetLatestFileVersions(new[] { folder }, Connectivity.Services.Document.File.Attributes.None)[0])
		{
			if (version.Name == path.Substring(path.LastIndexOf('/') + 1))
				return version;
		}
		return null;
	}

	/// <summary>
	/// Runs twice, with NewFilePath ending without and with a "/"; both must put the copies into
	/// local/Copy.
	/// </summary>
	[Theory]
	[InlineData("")]
	// The target folder as a folder path may be given, ending in a separator.
	[InlineData("/")]
	public void Copy_a_drawing_with_its_reference_and_point_the_copy_at_the_copied_child(string separator)
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = SignIn();
			FileVersion parent = Latest("$/Drawings/Parent.dwg");
			// The first handler returned for a .dwg must be the CAD copy handler; later entries
			// are ignored.
			ICopyExtensionHandler handler = (ICopyExtensionHandler)Handlers.For("document.copy", parent.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerAutocad.CopyExtensionHandler>(handler);

			// GetDependents gives the parent followed by its child; Download fetches both so the
			// handler works on local files.
			ArrayList nodes = Handlers.Download(handler.GetDependents(parent, FileVersion.DependencyRelationEnum.Children, false));
			Assert.Equal(new[] { "Parent.dwg", "Child.dwg" }, nodes.Cast<PluginOperationNode>().Select(n => n.FileVersion.Name).ToArray());
			// The dialog's defaults: the selected drawing copied, its reference left where it is.
			Assert.Equal(PluginOperationNode.FileOperationType.FixedCopy, ((PluginOperationNode)nodes[0]).OperationType);
			Assert.Equal(PluginOperationNode.FileOperationType.OutOfScopeCopy, ((PluginOperationNode)nodes[1]).OperationType);
			string target = Path.Combine(local, "Copy");
			foreach (PluginOperationNode node in nodes)
			{
				// The user copies the reference too; the command hands both on as copies.
				node.OperationType = PluginOperationNode.FileOperationType.Copy;
				node.NewFilePath = target + separator;
				// "New" + "Child.dwg" gives "NewChild.dwg", the name the parent's copied XREF must
				// point at.
				node.NewFileName = "New" + node.OriginalFileName;
			}

			ArrayList results;
			Progress progress = new Progress();
			// The test expects false from DoCopy and from PostCopy, with no failed PluginStatus in
			// the results.
			Assert.False(handler.DoCopy(nodes, progress, out results));
			Assert.Empty(results.Cast<object>().OfType<PluginStatus>().Where(r => !r.Success));
			Assert.False(handler.PostCopy(out results));
			Assert.True(File.Exists(Path.Combine(target, "NewChild.dwg")));
			// The XREF keeps its block name "Child" and only its path changes, from Child.dwg to
			// NewChild.dwg.
			Assert.Contains("XREF\tChild\tNewChild.dwg", File.ReadAllLines(Path.Combine(target, "NewParent.dwg")));
			// The source drawing keeps its reference.
			Assert.Contains("XREF\tChild\tChild.dwg", File.ReadAllLines(Path.Combine(local, "Drawings", "Parent.dwg")));
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void Copy_drawings_where_one_cannot_be_opened_and_point_the_others_at_the_copies()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			// Both runs copy into the same target, so the second run writes over the first run's
			// copies of the same names.
			string target = Path.Combine(SignIn(), "Copy");
			// Top.dwg references A.dwg and B.dwg, each referencing Leaf.dwg; in each folder one of
			// A and B is password-protected. The copies have the same names either way, so the
			// handler meets them in the same order, and one of the two runs meets the locked one
			// before the other.
			foreach (string locked in new[] { "A", "B" })
			{
				Connectivity.Services.Document.Folder folder = m_vault.NewFolder("Locked" + locked);
				Connectivity.Services.Document.File leaf = m_vault.AddFile(folder, "Leaf.dwg", DrawingText());
				// When locked is "A", A.dwg gets content marked ENCRYPTED that the handler can't
				// open, and B.dwg gets a normal drawing. Both depend on Leaf.dwg.
				long[] children = new[] { "A", "B" }.Select(name => m_vault.AddFile(folder, name + ".dwg", name == locked
					? "CAD-STANDIN-DRAWING 1 ENCRYPTED\nXREF\tLeaf\tLeaf.dwg" : DrawingText("XREF\tLeaf\tLeaf.dwg"), new[] { leaf.FileVersion.Id }).FileVersion.Id).ToArray();
				m_vault.AddFile(folder, "Top.dwg", DrawingText("XREF\tA\tA.dwg", "XREF\tB\tB.dwg"), children);

				FileVersion top = Latest("$/Locked" + locked + "/Top.dwg");
				ICopyExtensionHandler handler = (ICopyExtensionHandler)Handlers.For("document.copy", top.Name)[0];
				ArrayList nodes = Handlers.Download(handler.GetDependents(top, FileVersion.DependencyRelationEnum.Children, false));
				foreach (PluginOperationNode node in nodes)
				{
					node.OperationType = PluginOperationNode.FileOperationType.Copy;
					node.NewFilePath = target;
					node.NewFileName = "New" + node.OriginalFileName;
				}
				ArrayList results;
				Assert.False(handler.DoCopy(nodes, new Progress(), out results));
				Assert.False(handler.PostCopy(out results));
				// Only the locked drawing's copy is reported as failed; for locked "B" the list is
				// just "NewB.dwg".
				Assert.Equal(new[] { "New" + locked + ".dwg" }, results.Cast<PluginStatus>().Where(r => !r.Success).Select(r => r.Name).ToArray());
				string[] lines = File.ReadAllLines(Path.Combine(target, "NewTop.dwg"));
				Assert.Contains("XREF\tA\tNewA.dwg", lines);
				// Top's copy is repointed at both copies, including the one the handler couldn't
				// open.
				Assert.Contains("XREF\tB\tNewB.dwg", lines);
				// Only the sibling that could be opened is checked for a repointed Leaf reference.
				Assert.Contains("XREF\tLeaf\tNewLeaf.dwg", File.ReadAllLines(Path.Combine(target, "New" + (locked == "A" ? "B" : "A") + ".dwg")));
			}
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
			// The moved drawing comes first and its parent second. GetVirtualPaths fills in their
			// paths before Download fetches them.
			ArrayList nodes = RenameExtHandler.GetDependentOperationNodes(child, false, null, out children, out parents);
			new GetFileVersionDependentsHelper().GetVirtualPaths(nodes);
			Handlers.Download(nodes);
			PluginOperationNode moved = (PluginOperationNode)nodes[0];
			PluginOperationNode parent = (PluginOperationNode)nodes[1];
			Assert.Equal("Parent.dwg", parent.FileVersion.Name);
			string target = Path.Combine(local, "Drawings", "Sub");
			moved.OperationType = PluginOperationNode.FileOperationType.Move;
			moved.NewFilePath = target;
			// Nothing means the parent stays where it is, but its reference still has to follow
			// the moved child.
			parent.OperationType = PluginOperationNode.FileOperationType.Nothing;
			Assert.True(handler.CanUpdateReferences(parent));
			// A null target counts as valid and yields an empty string.
			Assert.Equal(string.Empty, handler.IsTargetLocationValid(null));

			ArrayList results;
			Progress progress = new Progress();
			// Order matters: references are gathered while Child.dwg is still at its old place,
			// the test moves the local file itself, and only then does UpdateReferences rewrite
			// the parent.
			Assert.False(handler.GatherReferences(nodes, progress, out results));
			Directory.CreateDirectory(target);
			File.Move(moved.LocalPath, moved.FullyQualifiedNewFile);
			Assert.False(handler.UpdateReferences(nodes, progress, out results));
			// The path is relative to the parent's folder: Drawings to Drawings/Sub gives
			// "Sub/Child.dwg".
			Assert.Contains("XREF\tChild\tSub/Child.dwg", File.ReadAllLines(parent.LocalPath));
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void The_files_Rename_command_renames_a_drawing_and_checks_its_parent_in_repaired()
	{
		// The name hook is static and seen by other tests, so the original is kept and put back
		// after the run.
		Func<string, string> choose = FileRenameCommand.ChooseName;
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			SignIn();
			Drawings("RenameMenu");
			// The parent's second version (renamed Main.dwg, a title added) still references the drawing.
			Connectivity.Services.Document.File parentFile = Find("$/RenameMenu/Parent.dwg");
			FileVersion.Dependency[] dependencies = parentFile.FileVersion.GetChildDependencies(false, false, Connectivity.Services.Document.File.Attributes.None).Cast<FileVersion.Dependency>().ToArray();
			// Checking out and in as another machine makes the server's latest parent a second
			// version named Main.dwg. The rename must then update that version without losing its
			// title.
			parentFile.CheckoutLatestFileVersion(parentFile.ParentFolders[0], "ANOTHER-PC", "/elsewhere/Parent.dwg", "", null, null);
			m_vault.Service.FileServices.CheckinFileWithDependencies(parentFile, "titled", false,
				m_vault.Write("Main.dwg", DrawingText("XREF\tChild\tChild.dwg", "HEADERVAR\tTITLE\tSecond")), dependencies, "Main.dwg", null, true);
			Handlers.InMainWindow("RenameMenu", (files, command) =>
			{
				// No handler renames a text file.
				Assert.True(files.SelectFile("Notes.txt"));
				Assert.False(command("Rename...").Enabled);
				Assert.True(files.SelectFile("Child.dwg"));
				// A name the folder holds: refused before the handler writes a copy under it.
				FileRenameCommand.ChooseName = name => "Broken.dwg";
				command("Rename...").PerformClick();
				Assert.False(File.Exists(Path.Combine(CurrentWorkingFolder.Instance.Retrieve("$/RenameMenu"), "Broken.dwg")));
				FileRenameCommand.ChooseName = name => "Beam.dwg";
				command("Rename...").PerformClick();
				// A drawing a text file references: the handler refuses it.
				Assert.True(files.SelectFile("Other.dwg"));
				command("Rename...").PerformClick();
			});
			// After the run Child.dwg is gone and Beam.dwg plus its parent are checked in. The
			// parent's XREF is repointed, its title is kept and its server dependency follows.
			Assert.Null(Find("$/RenameMenu/Child.dwg"));
			Assert.False(Find("$/RenameMenu/Beam.dwg").CheckedOut);
			Connectivity.Services.Document.File parent = Find("$/RenameMenu/Main.dwg");
			Assert.False(parent.CheckedOut);
			string[] references;
			string[] lines = ServerLines(parent, out references);
			Assert.Contains("XREF\tChild\tBeam.dwg", lines);
			Assert.Contains("HEADERVAR\tTITLE\tSecond", lines);
			Assert.Equal(new[] { "Beam.dwg" }, references);
			Assert.False(Find("$/RenameMenu/Other.dwg").CheckedOut);
		});
		FileRenameCommand.ChooseName = choose;
		// Only two messages are expected, for the duplicate name and for the refusal naming
		// Notes.txt; the successful rename raises none.
		Assert.Equal(2, messages.Count);
		Assert.Equal("$/RenameMenu holds Broken.dwg already.", messages[0]);
		Assert.Contains("Notes.txt", messages[1]);
	}

	[Fact]
	public void The_files_Replace_command_points_a_drawings_parent_at_another_drawing()
	{
		// The static choose hook is saved here and restored after the run.
		Func<string, string> choose = FileReplaceCommand.ChooseFile;
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			SignIn();
			Drawings("ReplaceMenu");
			// Electrical.dwg differs from the other drawings only by its FILETYPE header record.
			m_vault.AddFile(m_vault.Service.FolderServices.GetFolderByPath("$/ReplaceMenu"), "Electrical.dwg", DrawingText("HEADERVAR\tFILETYPE\t2"));
			Handlers.InMainWindow("ReplaceMenu", (files, command) =>
			{
				// A drawing of the electrical variant can't be the replacement.
				Assert.True(files.SelectFile("Child.dwg"));
				FileReplaceCommand.ChooseFile = path => "$/ReplaceMenu/Electrical.dwg";
				command("Replace...").PerformClick();
				FileReplaceCommand.ChooseFile = path => "$/ReplaceMenu/Other.dwg";
				Assert.True(files.SelectFile("Child.dwg"));
				command("Replace...").PerformClick();
			});
			Connectivity.Services.Document.File parent = Find("$/ReplaceMenu/Parent.dwg");
			Assert.False(parent.CheckedOut);
			string[] references;
			// The parent keeps the block name "Child" while both its XREF path and its server
			// dependency move to Other.dwg.
			Assert.Contains("XREF\tChild\tOther.dwg", ServerLines(parent, out references));
			Assert.Equal(new[] { "Other.dwg" }, references);
		});
		FileReplaceCommand.ChooseFile = choose;
		Assert.Equal(new[] { "Electrical.dwg was made by another application of the CAD family and can't replace a plain drawing." }, messages);
	}

	[Fact]
	public void The_files_Batch_Plot_command_plots_each_layout_of_a_drawing()
	{
		string plots = Handlers.NewFolder();
		// Plot output goes to a fresh folder named through this environment variable, which is set
		// for the whole process.
		Environment.SetEnvironmentVariable("ACAD_PLOT_DIR", plots);
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			SignIn();
			Drawings("PlotMenu");
			Handlers.InMainWindow("PlotMenu", (files, command) =>
			{
				Assert.True(files.SelectFile("Notes.txt"));
				Assert.False(command("Batch Plot...").Enabled);
				Assert.True(files.SelectFile("Parent.dwg"));
				command("Batch Plot...").PerformClick();
				// A file that is no drawing: the handler's message.
				Assert.True(files.SelectFile("Broken.dwg"));
				command("Batch Plot...").PerformClick();
			});
		});
		// One .plt per layout is written, named drawing-layout: Parent.dwg's Model and Layout1.
		Assert.Equal(new[] { "Parent-Layout1.plt", "Parent-Model.plt" }, Directory.GetFiles(plots).Select(Path.GetFileName).OrderBy(n => n).ToArray());
		// The plot file names the local working copy of the drawing.
		Assert.Contains("drawing=" + Path.Combine(CurrentWorkingFolder.Instance.Retrieve("$/PlotMenu"), "Parent.dwg"), File.ReadAllLines(Path.Combine(plots, "Parent-Layout1.plt")));
		// Only Broken.dwg raises a message; for Notes.txt the command was never enabled.
		Assert.Equal(new[] { "The file is not a valid drawing." }, messages);
	}

	[Fact]
	public void The_files_Update_Properties_command_writes_a_property_groups_value_into_a_checked_out_drawing()
	{
		// The server's Create User Name maps to the drawings' summary Author.
		ArrayList definitions = m_vault.Service.FileServices.GetAllPropertyDefinitions();
		Connectivity.Services.Document.File.Property.Group group = new Connectivity.Services.Document.File.Property.Group("Drawn By", "DrawnBy", "nvarchar");
		group.State = Connectivity.Services.Document.File.Property.Definition.StateEnum.InUse;
		foreach (Connectivity.Services.Document.File.Property.Definition definition in definitions)
		{
			if (definition.DisplayName == "Create User Name" || definition.DisplayName == "Author")
				group.AddChild(definition);
		}
		// The group is added to the server before the client signs in; its display name prefixes
		// each message asserted at the end.
		m_vault.Service.FileServices.AddPropertyGroups(new ArrayList { group });
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			SignIn();
			Drawings("PropertiesMenu");
			Handlers.InMainWindow("PropertiesMenu", (files, command) =>
			{
				// Off for a file not checked out, and for one no handler writes into.
				Assert.True(files.SelectFile("Parent.dwg"));
				Assert.False(command("Update Properties").Enabled);
				// All three files are checked out so that the command's enabled state depends only
				// on whether a handler writes into the file.
				foreach (string name in new[] { "Notes.txt", "Parent.dwg", "Broken.dwg" })
				{
					Assert.True(files.SelectFile(name));
					command("Check Out").PerformClick();
				}
				Assert.True(files.SelectFile("Notes.txt"));
				Assert.False(command("Update Properties").Enabled);
				Assert.True(files.SelectFile("Parent.dwg"));
				command("Update Properties").PerformClick();
				// A file that is no drawing: the handler's reason.
				Assert.True(files.SelectFile("Broken.dwg"));
				command("Update Properties").PerformClick();
			});
			// The drawing's checked-in copy holds the value.
			Connectivity.Services.Document.File parent = Find("$/PropertiesMenu/Parent.dwg");
			// Checks in the local copy, keeping the same dependencies, so ServerLines reads what
			// the command wrote.
			parent.CheckinFileVersionWithDependencies("", false, Path.Combine(CurrentWorkingFolder.Instance.Retrieve("$/PropertiesMenu"), "Parent.dwg"),
				parent.FileVersion.GetChildDependencies(false, false, Connectivity.Services.Document.File.Attributes.None).Cast<FileVersion.Dependency>().ToArray(), null, true);
			string[] references;
			// The value lands as a SUMMARY record, and the check-in keeps the dependency on
			// Child.dwg.
			Assert.Contains("SUMMARY\t4\tAdministrator", ServerLines(Find("$/PropertiesMenu/Parent.dwg"), out references));
			Assert.Equal(new[] { "Child.dwg" }, references);
		});
		Assert.Equal(new[] { "Drawn By: written", "Drawn By: The drawing could not be opened." }, messages);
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
			// The viewer's temp folder is cleared first, so the files found afterwards come from
			// this View call alone.
			string dir = ViewUtils.GetViewerTempDir(parent);
			if (Directory.Exists(dir))
				Directory.Delete(dir, true);
			handler.View(parent, launcher);

			// View downloads the drawing together with its XREF child, and writes a single
			// avwin.ini beside them.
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
			// The helper holds the file version and its folder; the check-out happens inside
			// OnExecute.
			EditCommandHelper helper = new EditCommandHelper(parent, Folders.GetFolderByPath("$/Drawings"));
			try
			{
				// No CAD host is registered here and the desktop has no program for drawings:
				// the shell's refusal reaches the caller once the file is checked out.
				Exception ex = Record.Exception(() => handler.OnExecute(helper));
				// Either outcome is accepted: no exception, or the Win32Exception raised when the
				// shell can't launch a program.
				Assert.True(ex == null || ex is System.ComponentModel.Win32Exception, ex == null ? "" : ex.ToString());
				Assert.True(File.Exists(Path.Combine(local, "Drawings", "Parent.dwg")));
				Assert.True(File.Exists(Path.Combine(local, "Drawings", "Child.dwg")));
				Assert.True(Latest("$/Drawings/Parent.dwg").File.CheckedOut);
			}
			finally
			{
				// Undone in finally so the shared $/Drawings stays checked in for other tests even
				// when an assertion fails.
				helper.UndoCheckoutEditFile();
			}
			Assert.False(Latest("$/Drawings/Parent.dwg").File.CheckedOut);

			// A drawing the host can't read: its open error is shown and the check-out undone.
			FileVersion broken = Latest("$/Drawings/Broken.dwg");
			// No exception is expected here; the result shows only as the message and the undone
			// check-out.
			handler.OnExecute(new EditCommandHelper(broken, Folders.GetFolderByPath("$/Drawings")));
			Assert.False(Latest("$/Drawings/Broken.dwg").File.CheckedOut);
		});
		Assert.Equal(new[] { "The drawing could not be opened." }, messages);
	}
}
