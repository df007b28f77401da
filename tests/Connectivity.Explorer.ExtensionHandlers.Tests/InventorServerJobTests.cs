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
	private string Designs(string name)
	{
		ExplorerStart start = Handlers.Start();
		Assert.True(start.SignIn(m_vault.Server.Host, m_vault.Server.SystemDatabase + "v", "Administrator", ""));
		string local = Handlers.NewFolder();
		CurrentWorkingFolder.Instance.Root = local;
		string dir = Path.Combine(local, name);
		Folder folder = m_vault.NewFolder(name);
		Add(folder, "Designs.ipj", "<Project />", FileClassification.None);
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

	/// <summary>Gets each node's file to its local path (the project file's node names its folder; its file goes there).</summary>
	private static ArrayList Download(ArrayList nodes)
	{
		foreach (PluginOperationNode node in nodes)
		{
			if (node.LocalPath == null)
				node.LocalPath = VaultHierarchyItem.FormLocalPathFromVirtualPath(node.VirtualPath + "/" + node.FileVersion.Name);
			Directory.CreateDirectory(Path.GetDirectoryName(node.LocalPath));
			if (!File.Exists(node.LocalPath))
				node.FileVersion.DownloadFileVersion(Path.GetDirectoryName(node.LocalPath), null);
		}
		return nodes;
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
			ArrayList nodes = Download(handler.GetDependents(drawing, FileVersion.DependencyRelationEnum.Children, false));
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
		});
		Assert.Empty(messages);
	}
}
