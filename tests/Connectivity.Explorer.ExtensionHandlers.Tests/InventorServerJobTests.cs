using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Connectivity.Explorer;
using Connectivity.Explorer.Document;
using Connectivity.Services.Document;
using Xunit;
using File = System.IO.File;
using Folder = Connectivity.Services.Document.Folder;
using FileClassification = Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification;
using Folders = Connectivity.Explorer.Document.Folders;
using Vault = Connectivity.Tests.Vault;

// Jobs of the 3D CAD host's handler on models the server holds: each test has a vault folder of
// its own holding a project file, an assembly Frame.iam of two parts and a drawing Frame.idw of the
// assembly, checked in from the working folder the client then signs in with (the models name
// their references by their working-folder paths, as the host saves them).
[Collection("Vault")]
public class InventorServerJobTests
{
	private readonly Vault m_vault;

	private class Progress : IProgressNotifier
	{
		public string Label;
		public string LabelText { set { Label = value; } }
		public int NumFiles { set { } }
		public void IncrementProgress() { }
		public bool DialogCancelled { get { return false; } }
	}

	public InventorServerJobTests(Vault vault)
	{
		m_vault = vault;
	}

	/// <summary>Signs in, points the working folder at a new local folder and puts the designs in $/name.</summary>
	private string Designs(string name, bool project = true)
	{
		ExplorerStart start = Handlers.Start();
		Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
		string local = Handlers.NewFolder();
		CurrentWorkingFolder.Instance.Root = local;
		string dir = Path.Combine(local, name);
		Folder folder = m_vault.NewFolder(name);
		if (project)
			Add(folder, "Designs.ipj", "<Project />", FileClassification.None);
		Add(folder, "Bolt.ipt", "<Model />", FileClassification.None);
		var pin = Add(folder, "Pin.ipt", "<Model />", FileClassification.None);
		var plate = Add(folder, "Plate.ipt", "<Model />", FileClassification.None);
		var frame = Add(folder, "Frame.iam", Model(Path.Combine(dir, "Pin.ipt"), Path.Combine(dir, "Plate.ipt")), FileClassification.None, pin, plate);
		Add(folder, "Frame.idw", Model(Path.Combine(dir, "Frame.iam")), FileClassification.None, frame);
		return local;
	}

	private static string Model(params string[] references)
	{
		return "<Model>" + string.Concat(references.Select(r => "<Reference Path=\"" + r + "\" />")) + "</Model>";
	}

	private Connectivity.Services.Document.File Add(Folder folder, string name, string text, FileClassification fileClass, params Connectivity.Services.Document.File[] dependsOn)
	{
		long[] ids = dependsOn.Length == 0 ? null : dependsOn.Select(f => f.FileVersion.Id).ToArray();
		return m_vault.Service.FolderServices.AddFile(folder, m_vault.Write(name, text), "added", ids, ids == null ? null : new string[ids.Length],
			null, null, null, fileClass, false);
	}

	private static FileVersion Latest(string path)
	{
		Folder folder = Folders.GetFolderByPath(path.Substring(0, path.LastIndexOf('/')));
		foreach (FileVersion version in Folders.GetLatestFileVersions(new[] { folder }, Connectivity.Services.Document.File.Attributes.None)[0])
		{
			if (version.Name == path.Substring(path.LastIndexOf('/') + 1))
				return version;
		}
		return null;
	}

	private static PluginOperationNode Node(ArrayList nodes, string name)
	{
		return nodes.Cast<PluginOperationNode>().Single(n => n.FileVersion.Name == name);
	}

	/// <summary>The references of a model as the host's Apprentice server reads them.</summary>
	private static string[] References(string model)
	{
		Inventor.ApprenticeServerComponentClass server = new Inventor.ApprenticeServerComponentClass();
		try
		{
			Inventor.ApprenticeServerDocument doc = server.Open(model);
			List<string> paths = new List<string>();
			foreach (Inventor.FileDescriptor d in doc.File.ReferencedFileDescriptors)
				paths.Add(d.FullFileName);
			return paths.ToArray();
		}
		finally
		{
			server.Close();
		}
	}

	[Fact]
	public void Copy_a_drawing_with_its_assembly_and_one_part_and_point_the_copies_at_each_other()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = Designs("Copy");
			string dir = Path.Combine(local, "Copy");
			FileVersion drawing = Latest("$/Copy/Frame.idw");
			ICopyExtensionHandler handler = (ICopyExtensionHandler)Handlers.For("document.copy", drawing.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.CopyExtensionHandler>(handler);

			// The drawing, the assembly, its parts and the project file that governs the folder.
			ArrayList nodes = Handlers.Download(handler.GetDependents(drawing, FileVersion.DependencyRelationEnum.Children, false));
			Assert.Equal(new[] { "Designs.ipj", "Frame.iam", "Frame.idw", "Pin.ipt", "Plate.ipt" }, nodes.Cast<PluginOperationNode>().Select(n => n.FileVersion.Name).OrderBy(n => n).ToArray());
			Assert.Equal("Frame.idw", ((PluginOperationNode)nodes[0]).FileVersion.Name);
			Assert.Null(handler.GetCopyRestrictions(null, (PluginOperationNode)nodes[0]));
			// The dialog's defaults: the drawing copied, the models it shows referenced.
			Assert.Equal(new[] { "COPY", "REFERENCE", "REFERENCE", "REFERENCE", "REFERENCE" }, nodes.Cast<PluginOperationNode>().Select(n => n.OperationType.ToString()).ToArray());

			// The user copies the assembly and Pin.ipt too; the command hands the copies on as new files in Copied.
			string target = Path.Combine(dir, "Copied");
			Node(nodes, "Frame.iam").OperationType = PluginOperationNode.FileOperationType.COPY;
			Node(nodes, "Pin.ipt").OperationType = PluginOperationNode.FileOperationType.COPY;
			foreach (PluginOperationNode node in nodes)
			{
				if (node.OperationType != PluginOperationNode.FileOperationType.COPY)
					continue;
				node.OperationType = PluginOperationNode.FileOperationType.CopyNew;
				node.NewFilePath = target;
				node.NewFileName = "New" + node.OriginalFileName;
			}

			ArrayList results;
			Assert.False(handler.DoCopy(nodes, new Progress(), out results));
			Assert.Empty(results.Cast<PluginStatus>().Where(r => !r.Success));
			Assert.False(handler.PostCopy(out results));
			Assert.Empty(results.Cast<PluginStatus>().Where(r => !r.Success));
			Assert.Equal(new[] { Path.Combine(target, "NewFrame.iam") }, References(Path.Combine(target, "NewFrame.idw")));
			Assert.Equal(new[] { Path.Combine(target, "NewPin.ipt"), Path.Combine(dir, "Plate.ipt") }, References(Path.Combine(target, "NewFrame.iam")));
			Assert.False(File.Exists(Path.Combine(target, "NewPlate.ipt")));
			// The models copied from keep their references.
			Assert.Equal(new[] { Path.Combine(dir, "Pin.ipt"), Path.Combine(dir, "Plate.ipt") }, References(Path.Combine(dir, "Frame.iam")));

			// The project file itself selected: the command is off and the copy refused.
			FileVersion ipj = Latest("$/Copy/Designs.ipj");
			ICopyExtensionHandler other = (ICopyExtensionHandler)Handlers.For("document.copy", ipj.Name)[0];
			var state = new Connectivity.Explorer.Framework.ExplorerCommand.CommandState { Enabled = true };
			other.OnUpdate(ipj, ref state);
			Assert.False(state.Enabled);
			Assert.Equal("A project file can't be copied.", other.GetCopyRestrictions(null, new PluginOperationNode(ipj, "$/Copy")));
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void Rename_a_part_and_repair_the_assembly_that_uses_it()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = Designs("Rename");
			string dir = Path.Combine(local, "Rename");
			FileVersion pin = Latest("$/Rename/Pin.ipt");
			IRenameExtensionHandler handler = (IRenameExtensionHandler)Handlers.For("document.rename", pin.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.RenameExtensionHandler>(handler);

			// The part, the assembly that uses it and the project file the assembly is read with.
			ArrayList nodes = Handlers.Download(handler.GetDependents(pin, false));
			Assert.Equal(new[] { "Pin.ipt", "Frame.iam", "Designs.ipj" }, nodes.Cast<PluginOperationNode>().Select(n => n.FileVersion.Name).ToArray());
			handler.AcquireRename(pin.File, "Bolt2.ipt", false, nodes);
			ArrayList results;
			Assert.False(handler.DoRename(new Progress(), out results));
			Assert.All(results.Cast<RenameResult>(), r => Assert.True(r.Success, r.Message));
			Assert.True(File.Exists(Path.Combine(dir, "Bolt2.ipt")));
			Assert.Equal(new[] { Path.Combine(dir, "Bolt2.ipt"), Path.Combine(dir, "Plate.ipt") }, References(Path.Combine(dir, "Frame.iam")));
			Assert.False(handler.PostProcess(new Progress(), out results));

			// A part whose assembly no project file governs: the rename is refused.
			Designs("Loose", false);
			FileVersion loose = Latest("$/Loose/Pin.ipt");
			IRenameExtensionHandler again = (IRenameExtensionHandler)Handlers.For("document.rename", loose.Name)[0];
			Assert.Equal("No project file was found for the file.", Assert.ThrowsAny<Exception>(() => again.GetDependents(loose, false)).Message);
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void Replace_a_part_of_an_assembly_with_another_part()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = Designs("Replace");
			string dir = Path.Combine(local, "Replace");
			FileVersion pin = Latest("$/Replace/Pin.ipt");
			IReplaceExtensionHandler handler = (IReplaceExtensionHandler)Handlers.For("document.replace", pin.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.ReplaceExtensionHandler>(handler);

			// The replaced part, the assembly using it, the assembly's other part and the project file.
			ArrayList nodes = handler.GetDependents(pin);
			PluginOperationNode replaced = (PluginOperationNode)nodes[0];
			nodes.AddRange(handler.GetAdditionalDependents(replaced));
			Handlers.Download(nodes);
			Assert.Equal(new[] { "Designs.ipj", "Frame.iam", "Pin.ipt", "Plate.ipt" }, nodes.Cast<PluginOperationNode>().Select(n => n.FileVersion.Name).Distinct().OrderBy(n => n).ToArray());
			FileVersion bolt = Latest("$/Replace/Bolt.ipt");
			Folder folder = Folders.GetFolderByPath("$/Replace");
			Assert.Equal("", handler.ValidateReplaceFile(pin.File, nodes, bolt.File, folder));
			bolt.DownloadFileVersion(dir, null);

			// The command re-adds the assembly pointing at the replacement.
			replaced.OperationType = PluginOperationNode.FileOperationType.UnchangedButReplacedDependent;
			replaced.NewFileName = "Bolt.ipt";
			Node(nodes, "Frame.iam").OperationType = PluginOperationNode.FileOperationType.AddNew;
			ArrayList results = handler.UpdateReferences(nodes, new Progress());
			Assert.Empty(results.Cast<PluginStatus>().Where(r => !r.Success));
			Assert.Equal(new[] { Path.Combine(dir, "Bolt.ipt"), Path.Combine(dir, "Plate.ipt") }, References(Path.Combine(dir, "Frame.iam")));

			// A replacement from a folder outside the assembly's project is refused.
			Assert.Equal("Frame.iam has no project folder in common with the other files.",
				handler.ValidateReplaceFile(pin.File, new ArrayList { Node(nodes, "Frame.iam") }, bolt.File, Folders.GetRootFolder()));
		});
		Assert.Empty(messages);
	}

	[Fact]
	public void The_files_Copy_command_copies_an_assembly_through_its_handler_and_adds_the_copy_to_the_folder()
	{
		Func<string, string> choose = FileCopyCommand.ChooseName;
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = Designs("CopyMenu");
			Handlers.InMainWindow("CopyMenu", (files, command) =>
			{
				// The project file: its handler turns the command off.
				Assert.True(files.SelectFile("Designs.ipj"));
				Assert.False(command("Copy...").Enabled);
				Assert.True(files.SelectFile("Frame.iam"));
				Assert.True(command("Copy...").Enabled);
				FileCopyCommand.ChooseName = name => "Frame2.iam";
				command("Copy...").PerformClick();

				// The copy beside the assembly, referencing its parts, is in the folder with those references.
				string dir = Path.Combine(local, "CopyMenu");
				Assert.Equal(new[] { Path.Combine(dir, "Pin.ipt"), Path.Combine(dir, "Plate.ipt") }, References(Path.Combine(dir, "Frame2.iam")));
				FileVersion added = Latest("$/CopyMenu/Frame2.iam");
				Assert.Equal(new[] { "Pin.ipt", "Plate.ipt" }, added.GetChildDependencies(false, false, Connectivity.Services.Document.File.Attributes.None).Cast<FileVersion.Dependency>().Select(d => d.Child.Name).OrderBy(n => n).ToArray());
				Assert.True(files.SelectFile("Frame2.iam"));

				// A name the folder holds: refused, and that file's working copy is left as it is.
				File.SetAttributes(Path.Combine(dir, "Frame2.iam"), FileAttributes.Normal);
				File.WriteAllText(Path.Combine(dir, "Frame2.iam"), "Frame2's own working copy");
				Assert.True(files.SelectFile("Frame.iam"));
				command("Copy...").PerformClick();
				Assert.Equal("Frame2's own working copy", File.ReadAllText(Path.Combine(dir, "Frame2.iam")));
				Assert.Equal(1, Latest("$/CopyMenu/Frame2.iam").VersionNumber);
			});
		});
		FileCopyCommand.ChooseName = choose;
		Assert.Equal(new[] { "$/CopyMenu holds Frame2.iam already." }, messages);
	}

	[Fact]
	public void The_files_Move_command_moves_an_assembly_and_checks_in_its_drawing_repaired()
	{
		Func<string, string> choose = FileMoveCommand.ChooseFolder;
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			string local = Designs("MoveMenu");
			m_vault.Service.FolderServices.AddFolder(m_vault.Service.FolderServices.GetFolderByPath("$/MoveMenu"), "Sub", false);
			// The assembly's second version: its drawing references the first.
			Connectivity.Services.Document.File frame = m_vault.Service.FileServices.FindFilebyPath("$/MoveMenu/Frame.iam");
			FileVersion.Dependency[] parts = frame.FileVersion.GetChildDependencies(false, false, Connectivity.Services.Document.File.Attributes.None).Cast<FileVersion.Dependency>().ToArray();
			frame.CheckoutLatestFileVersion(frame.ParentFolders[0], "ANOTHER-PC", "/elsewhere/Frame.iam", "", null, null);
			frame.CheckinFileVersionWithDependencies("second", false, m_vault.Write("Frame.iam", Model(Path.Combine(local, "MoveMenu", "Pin.ipt"), Path.Combine(local, "MoveMenu", "Plate.ipt")) + "\n"), parts, null, true);
			Assert.Equal(2, m_vault.Service.FileServices.FindFilebyPath("$/MoveMenu/Frame.iam").FileVersion.VersionNumber);
			FileMoveCommand.ChooseFolder = folder => folder + "/Sub";
			Handlers.InMainWindow("MoveMenu", (files, command) =>
			{
				Assert.True(files.SelectFile("Frame.iam"));
				command("Move...").PerformClick();
			});
			// The assembly is in Sub; its drawing's new version references it there.
			Assert.NotNull(m_vault.Service.FileServices.FindFilebyPath("$/MoveMenu/Sub/Frame.iam"));
			Assert.Null(m_vault.Service.FileServices.FindFilebyPath("$/MoveMenu/Frame.iam"));
			Connectivity.Services.Document.File drawing = m_vault.Service.FileServices.FindFilebyPath("$/MoveMenu/Frame.idw");
			Assert.False(drawing.CheckedOut);
			Assert.Equal(2, drawing.FileVersion.VersionNumber);
			Assert.Equal(new[] { "Frame.iam" }, ChildNames(drawing.FileVersion));
			Assert.Equal(new[] { Path.Combine(local, "MoveMenu", "Sub", "Frame.iam") }, References(ServerCopy(drawing.FileVersion)));

			// Models no project file governs: the move is refused and nothing moves.
			Designs("LooseMoveMenu", false);
			m_vault.Service.FolderServices.AddFolder(m_vault.Service.FolderServices.GetFolderByPath("$/LooseMoveMenu"), "Sub", false);
			Handlers.InMainWindow("LooseMoveMenu", (files, command) =>
			{
				Assert.True(files.SelectFile("Frame.iam"));
				command("Move...").PerformClick();
			});
			Assert.NotNull(m_vault.Service.FileServices.FindFilebyPath("$/LooseMoveMenu/Frame.iam"));
			Assert.False(m_vault.Service.FileServices.FindFilebyPath("$/LooseMoveMenu/Frame.idw").CheckedOut);
		});
		FileMoveCommand.ChooseFolder = choose;
		Assert.Equal(new[] { "No project file was found for the file." }, messages);
	}

	/// <summary>The names of the files a version references, as the server holds them.</summary>
	private static string[] ChildNames(FileVersion version)
	{
		return version.GetChildDependencies(false, false, Connectivity.Services.Document.File.Attributes.None).Cast<FileVersion.Dependency>().Select(d => d.Child.Name).OrderBy(n => n).ToArray();
	}

	/// <summary>The server's copy of a version, downloaded to a new folder.</summary>
	private static string ServerCopy(FileVersion version)
	{
		string dir = Handlers.NewFolder();
		version.DownloadFileVersion(dir, null);
		return Path.Combine(dir, version.Name);
	}

	[Fact]
	public void View_downloads_an_assembly_with_its_parts_and_hands_it_to_the_viewer_launcher()
	{
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			Designs("View");
			FileVersion frame = Latest("$/View/Frame.iam");
			IViewExtensionHandler handler = (IViewExtensionHandler)Handlers.For("document.view", frame.Name)[0];
			Assert.IsType<Connectivity.Explorer.ExtensionHandlerInventor.ViewExtensionHandler>(handler);
			IViewLauncherExtensionHandler launcher = (IViewLauncherExtensionHandler)Handlers.For("document.viewlauncher", "a.txt")[0];
			string dir = ViewUtils.GetViewerTempDir(frame);
			if (Directory.Exists(dir))
				Directory.Delete(dir, true);
			handler.View(frame, launcher);
			string[] files = Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Select(Path.GetFileName).ToArray();
			Assert.Equal(new[] { "Frame.iam", "Pin.ipt", "Plate.ipt" }, files.Where(n => n.EndsWith(".iam") || n.EndsWith(".ipt")).OrderBy(n => n).ToArray());
			// The launcher was handed the project file with the assembly: its settings for the viewer.
			Assert.Contains("Designs.ipj.ini", files);
		});
		// No viewer is installed here: the launcher of 013 takes its not-installed path.
		Assert.Equal(new[] { "The viewer is not installed on this computer." }, messages);
	}

	[Fact]
	public void View_an_assembly_whose_project_has_a_content_library_with_no_local_folder()
	{
		Inventor.FileLocations locations = new Inventor.ApprenticeServerComponentClass().FileLocations;
		var messages = Handlers.RunAnsweringMessages(() =>
		{
			Designs("ViewContent");
			// The project's content library, in a vault folder never downloaded.
			locations._SetLibraryVault("Content Center Files", "$/ViewContent/Content");
			FileVersion frame = Latest("$/ViewContent/Frame.iam");
			IViewExtensionHandler handler = (IViewExtensionHandler)Handlers.For("document.view", frame.Name)[0];
			try
			{
				handler.View(frame, (IViewLauncherExtensionHandler)Handlers.For("document.viewlauncher", "a.txt")[0]);
			}
			finally
			{
				locations._SetLibraryVault("Content Center Files", "");
			}
			// The project file was rewritten and handed to the launcher with the assembly.
			Assert.Single(Directory.GetFiles(ViewUtils.GetViewerTempDir(frame), "Designs.ipj.ini", SearchOption.AllDirectories));
		});
		Assert.Equal(new[] { "The viewer is not installed on this computer." }, messages);
	}
}
