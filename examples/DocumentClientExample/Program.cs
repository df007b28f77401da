/*
 * Works through the document client against one vault: sign-in, folders, files, check-out and
 * check-in, associations and BOM, properties, labels, vault options, naming schemes, purge and
 * ACLs, then deletion and sign-out. Objects returned by one section feed the next: the folders
 * from AddFolder, the part's version id for the assembly's dependency and BOM, and its master id
 * for purge. The sections must therefore run in order. New names carry an HHmmss stamp so that
 * they differ from earlier runs. Write and FrameBom prepare the local files and the BOM data.
 */
using System;
using System.Collections;
using System.IO;
using System.Web.Services.Protocols;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;
using Folder = Connectivity.Services.Document.Folder;
using Label = Connectivity.Services.Document.Label;

// The document client (020) against the running server (scripts/server.sh) and a vault on it:
//   mono DocumentClientExample.exe [host:port] [vault] [user] [password]
class Program
{
	static int Main(string[] args)
	{
		string host = args.Length > 0 ? args[0] : "127.0.0.1:8280";
		string vault = args.Length > 1 ? args[1] : "Vault";
		string user = args.Length > 2 ? args[2] : "Administrator";
		string password = args.Length > 3 ? args[3] : "";

		// Unlike the content example, this sign-in names the vault, so every service below works
		// inside it.
		SecurityContext context = SecurityServiceMethods.SignIn(host, user, password, vault);
		Console.WriteLine("Signed in to " + vault + " as user " + context.UserID);
		// Every section goes through this one object's service groups, all sharing the sign-in
		// context.
		Service<Purge.Restriction> service = new Service<Purge.Restriction>(context);
		Folders folders = service.FolderServices;
		string stamp = DateTime.Now.ToString("HHmmss");

		// Folders: root, add, rename, by path, children, move, delete.
		Folder root = folders.GetRootFolder();
		Console.WriteLine("Root: " + root.FullName);
		Folder work = folders.AddFolder(root, "Work" + stamp, false);
		Folder archive = folders.AddFolder(root, "Archive" + stamp, false);
		Folder old = folders.AddFolder(work, "Old", false);
		// The renamed folder is taken from the return value, so later calls see its new FullName.
		work = folders.UpdateFolderName(work, "Projects" + stamp);
		Console.WriteLine("Renamed: " + work.FullName + ", found by path: " + folders.GetFolderByPath(work.FullName).Id);
		// Old ends up under Archive, so deleting Archive at the end removes it too.
		folders.MoveFolder(old, archive);
		foreach (Folder each in folders.GetFolders(root, true))
			Console.WriteLine("  folder " + each.FullName);

		// Files: add (a part, and an assembly that depends on it, with its BOM).
		string local = Path.Combine(Path.GetTempPath(), "DocumentClientExample" + stamp);
		// Local files go into a temporary folder stamped like the vault names, so runs do not
		// overwrite each other.
		Directory.CreateDirectory(local);
		string partPath = Write(local, "Bracket.ipt", "bracket, first version");
		string assemblyPath = Write(local, "Frame.iam", "frame assembly");
		File part = folders.AddFile(work, partPath, "first", null, null, null, null, null, FileClassification.None, false);
		BOMData bom = FrameBom(part.FileVersion.Id);
		// The dependency arrays run in parallel: one version id, the part's, with one null string
		// beside it. The same id is the BOM's external reference.
		File assembly = folders.AddFile(work, assemblyPath, "assembly", new long[] { part.FileVersion.Id }, new string[1], null, null, bom, FileClassification.None, false);
		Console.WriteLine("Added " + part.Name + " (" + part.Id + ") and " + assembly.Name + " (" + assembly.Id + ")");

		// Check out, check in, undo, versions, download.
		part.CheckoutLatestFileVersion(work, Environment.MachineName, partPath, "edit", local, null);
		Console.WriteLine("Checked out: " + part.CheckedOut);
		System.IO.File.WriteAllText(partPath, "bracket, second version");
		// Only this check-in adds a version; the second check-out is undone below and adds none.
		part.CheckinFileVersionWithDependencies("second", false, partPath, null, null, false);
		part.CheckoutLatestFileVersion(work, Environment.MachineName, partPath, "look", local, null);
		part.UndoCheckout(local);
		Console.WriteLine("Versions of " + part.Name + ": " + part.GetVersions().Count + ", checked out: " + part.CheckedOut);
		string downloads = Path.Combine(local, "downloads");
		// The download goes into a subfolder and is read back under the part's own name.
		part.FileVersion.DownloadFileVersion(downloads, null);
		Console.WriteLine("Downloaded: " + System.IO.File.ReadAllText(Path.Combine(downloads, part.Name)));

		// Associations, BOM, properties.
		foreach (FileVersion.Dependency each in assembly.FileVersion.GetChildDependencies(File.Attributes.None))
			Console.WriteLine("  " + each.Parent.Name + " uses " + each.Child.Name);
		BOMData stored = service.FileVersionServices.GetBOMDataById(assembly.FileVersion.Id);
		Console.WriteLine("BOM components: " + stored.GetBom().CompArray.Length + ", root " + stored.GetComponentName(stored.GetRootComponentIndex()));
		// A SOAP fault while reading properties is printed and the run goes on.
		try
		{
			ArrayList definitions = service.FileServices.GetAllPropertyDefinitions();
			Console.WriteLine("Property definitions: " + definitions.Count);
			// The definition ids are collected in list order and passed with the part's version id
			// to fetch its values.
			long[] definitionIds = new long[definitions.Count];
			for (int i = 0; i < definitions.Count; i++)
				definitionIds[i] = ((File.Property.Definition)definitions[i]).Id;
			foreach (File.Property.Item each in service.FileServices.GetProperties(new long[] { part.FileVersion.Id }, definitionIds))
				Console.WriteLine("  property " + each.PropertyDefinitionId + " = " + each.Value);
		}
		catch (SoapException e)
		{
			Console.WriteLine("Properties: the server answered " + e.Message);
		}

		// Labels.
		Label label = service.LabelServices.AddLabel(work, "Release" + stamp, "example");
		// The label is made on the work folder and deleted right after its file count and the
		// label total are printed.
		Console.WriteLine("Label " + label.Name + ": " + label.GetFiles().Count + " files, " + service.LabelServices.GetAllLabels().Count + " labels");
		service.LabelServices.DeleteLabel(label.Id);

		// Vault options.
		KnowledgeVaults options = service.KnowledgeVaultServices;
		bool unique = options.GetUniqueFileNameRequired();
		// The option is flipped to show that it changes, then set back to the value read first.
		options.SetUniqueFileNameRequired(!unique);
		Console.WriteLine("Unique file names: " + unique + " -> " + options.GetUniqueFileNameRequired());
		options.SetUniqueFileNameRequired(unique);
		Console.WriteLine("Enforce working folder: " + options.GetEnforceWorkingFolder() + ", track file status: " + options.GetTrackFileStatus());

		// Naming schemes.
		FileNamingScheme scheme = new FileNamingScheme();
		scheme.Name = "Drawings" + stamp;
		scheme.Description = "example";
		scheme.Prefix = "DWG-";
		scheme.Suffix = "";
		scheme.StartNumber = 100;
		scheme.FieldLength = 5;
		scheme = service.FileServices.AddFileNamingScheme(scheme);
		// Two names are reserved and then rolled back, before the scheme itself is deleted.
		ArrayList names = service.FileServices.ReserveFileNamingDescriptions(scheme.Id, 2);
		Console.WriteLine("Reserved: " + names[0] + ", " + names[1]);
		service.FileServices.RollbackFileNamingDescriptions(names);
		service.FileServices.DeleteFileNamingScheme(scheme.Id);

		// Purge: a third version of the part, then keep the latest; version 1 stays, the assembly uses it
		// (versions younger than a second are kept).
		part.CheckoutLatestFileVersion(work, Environment.MachineName, partPath, "third", local, null);
		System.IO.File.WriteAllText(partPath, "bracket, third version");
		part.CheckinFileVersionWithDependencies("third", false, partPath, null, null, false);
		System.Threading.Thread.Sleep(1000);
		// The restrictions are listed with the same arguments the purge uses, so the printout
		// shows what should hold back a version.
		foreach (Purge.Restriction each in service.PurgeServices.GetFilePurgeRestrictionsByMasterIds(new long[] { part.MasterId }, 1, 0, null))
			Console.WriteLine("Purge restriction on version " + each.FileVersionNumber + ": code " + each.Code);
		foreach (Purge.Status each in service.PurgeServices.PurgeFilesByMasterIds(new long[] { part.MasterId }, 1, 0, "purge"))
			Console.WriteLine("Purged version of " + each.File.Name + ": " + each.SuccessfullyPurged);
		Console.WriteLine("Versions left: " + part.GetVersions().Count);

		// ACLs need the ObjectBasedSecurity facility, which is off without a key.
		try
		{
			service.AclServices.GetAllAccessPermissionsAndGroups();
			Console.WriteLine("Access permissions read");
		}
		catch (SoapException e)
		{
			// The error code is pulled out of the SOAP fault rather than printing its whole
			// message.
			Console.WriteLine("ACLs refused: " + SoapExceptionParser.GetErrorCode(e));
		}

		// Delete.
		folders.DeleteFolderUnconditional(archive);
		folders.DeleteFileUnconditional(work, assembly);
		Console.WriteLine("Left in " + work.FullName + ": " + folders.GetFiles(work, File.Attributes.None).Count + " file(s)");
		// The ticket is given back at the end.
		SecurityServiceMethods.SignOut(context);
		return 0;
	}

	/// <summary>
	/// Overwrites any existing file and returns the full path, which AddFile and the check-ins
	/// take.
	/// </summary>
	static string Write(string dir, string name, string text)
	{
		string path = Path.Combine(dir, name);
		System.IO.File.WriteAllText(path, text);
		return path;
	}

	// The frame's BOM: the frame with two brackets (the part file, an external reference).
	static BOMData FrameBom(long partId)
	{
		// Component ids 1 and 2 are the keys that AddInstance, AddComponentAttribute and
		// AddStructuredScheme use, so they must match the Id values set here. The frame refers to
		// no file (XRefId -1); the bracket refers to the part's version id.
		BOMData bom = new BOMData();
		BOMComp frame = new BOMComp();
		frame.Id = 1;
		frame.Name = "Frame";
		frame.UniqueId = Guid.NewGuid().ToString();
		frame.CompTyp = ComponentTypeEnum.Assembly;
		frame.BaseUOM = "Each";
		frame.BaseQty = 1;
		frame.BOMStruct = BOMStructureEnum.Normal;
		frame.XRefTyp = XRefTypeEnum.Internal;
		frame.XRefId = -1;
		BOMComp bracket = new BOMComp();
		bracket.Id = 2;
		bracket.Name = "Bracket";
		bracket.UniqueId = Guid.NewGuid().ToString();
		bracket.CompTyp = ComponentTypeEnum.Part;
		bracket.BaseUOM = "Each";
		bracket.BaseQty = 1;
		bracket.BOMStruct = BOMStructureEnum.Normal;
		bracket.XRefTyp = XRefTypeEnum.External;
		bracket.XRefId = partId;
		bom.GetBom().CompArray = new BOMComp[] { frame, bracket };
		bom.AddInstance(1, 2, 2);
		bom.AddComponentAttribute(2, "{32853F0F-3444-11D1-9E93-0060B03C1CA6}", "Part Number", "Part Number", "Part Number", PropertyTypeEnum.Text, "BR-100");
		bom.AddStructuredScheme(1);
		return bom;
	}
}
