/*
 * Exercises the document service proxy against the Vault collection's shared vault: folder
 * operations, check-out and check-in with downloads by version, large files sent and fetched in
 * parts, dependencies and stored BOMs, properties, vault options, naming schemes, purge, labels
 * and the ACL refusal. Tests make their own folders under distinct names, since the vault carries
 * over between them. Files are added through Vault.AddFile or FolderServices.AddFile and worked on
 * in Vault.Local; downloads go into a directory and keep the file's name.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Web.Services.Protocols;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Document;
using Xunit;
using File = Connectivity.Services.Document.File;
using Folder = Connectivity.Services.Document.Folder;

namespace Connectivity.Tests
{
	[Collection("Vault")]
	public class DocumentClientTests
	{
		readonly Vault m_vault;
		readonly Folders m_folders;

		public DocumentClientTests(Vault vault)
		{
			m_vault = vault;
			m_folders = vault.Service.FolderServices;
		}

		[Fact]
		public void Folders_are_added_renamed_found_moved_and_deleted()
		{
			Folder root = m_folders.GetRootFolder();
			Folder a = m_folders.AddFolder(root, "A", false);
			Folder b = m_folders.AddFolder(root, "B", false);
			Folder child = m_folders.AddFolder(a, "Child", false);
			// UpdateFolderName returns the renamed folder; a is reassigned so that FullName below
			// is the new path.
			a = m_folders.UpdateFolderName(a, "A2");
			Assert.Equal(a.Id, m_folders.GetFolderByPath(a.FullName).Id);
			Assert.True(m_folders.FolderPathExists(a.FullName + "/Child"));
			// The old path is gone after the rename.
			Assert.False(m_folders.FolderPathExists(root.FullName + "/A"));

			// Child moves from A2 to B, so it is listed under B and no longer under A2.
			m_folders.MoveFolder(child, b);
			Assert.Contains(m_folders.GetFolders(b, false).Cast<Folder>(), f => f.Id == child.Id);
			Assert.DoesNotContain(m_folders.GetFolders(a, false).Cast<Folder>(), f => f.Id == child.Id);

			// B, now holding Child, is deleted and its path no longer exists.
			m_folders.DeleteFolder(b);
			Assert.False(m_folders.FolderPathExists(b.FullName));
			// A name already taken under the same parent is refused by the server.
			Assert.Throws<SoapException>(() => m_folders.AddFolder(root, "A2", false));
		}

		[Fact]
		public void A_file_is_added_checked_out_in_and_back_and_downloaded_by_version()
		{
			Folder folder = m_vault.NewFolder("Files");
			File file = m_vault.AddFile(folder, "Plate.ipt", "one");
			// The working copy path in the vault's local folder, where check-out writes the file.
			string path = Path.Combine(m_vault.Local, "Plate.ipt");

			// Checks out to path; the new content is written there and checked in as version 2.
			file.CheckoutLatestFileVersion(folder, Environment.MachineName, path, "edit", m_vault.Local, null);
			Assert.True(file.CheckedOut);
			System.IO.File.WriteAllText(path, "two");
			file.CheckinFileVersionWithDependencies("second", false, path, null, null, false);
			Assert.False(file.CheckedOut);
			// A second check-out that is undone adds no version, so only versions 1 and 2 remain.
			file.CheckoutLatestFileVersion(folder, Environment.MachineName, path, "look", m_vault.Local, null);
			file.UndoCheckout(m_vault.Local);
			Assert.False(file.CheckedOut);

			ArrayList versions = file.GetVersions();
			Assert.Equal(new[] { 1, 2 }, versions.Cast<FileVersion>().Select(v => v.VersionNumber).ToArray());
			string latest = Path.Combine(m_vault.Local, "latest");
			// DownloadFileVersion takes a target directory and writes the file inside it under its
			// own name.
			file.FileVersion.DownloadFileVersion(latest, null);
			Assert.Equal("two", System.IO.File.ReadAllText(Path.Combine(latest, "Plate.ipt")));
			string first = Path.Combine(m_vault.Local, "v1");
			// GetFileVersion(1) is the first version, still holding "one".
			file.GetFileVersion(1).DownloadFileVersion(first, null);
			Assert.Equal("one", System.IO.File.ReadAllText(Path.Combine(first, "Plate.ipt")));
		}

		[Fact]
		public void A_file_over_the_servers_limit_goes_up_in_pieces_and_comes_down_in_parts()
		{
			// 4.5 MB: more than one upload part and more than the site's 4 MB download limit (1101).
			byte[] content = new byte[4608 * 1024];
			// 4608 * 1024 = 4,718,592 bytes; the fixed seed gives the same content on every run.
			new Random(7).NextBytes(content);
			string path = Path.Combine(m_vault.Local, "Big.dwg");
			System.IO.File.WriteAllBytes(path, content);
			Folder folder = m_vault.NewFolder("Big");
			// Uploaded through FolderServices.AddFile from the local path; the stored size must
			// match every byte sent.
			File file = m_folders.AddFile(folder, path, "big", null, null, null, null, null, FileClassification.None, false);
			Assert.Equal(content.Length, file.FileVersion.FileSize);

			string target = Path.Combine(m_vault.Local, "bigdown");
			file.FileVersion.DownloadFileVersion(target, null);
			// The download, put together from its parts, must equal the upload byte for byte.
			Assert.Equal(content, System.IO.File.ReadAllBytes(Path.Combine(target, "Big.dwg")));
		}

		[Fact]
		public void A_file_of_exactly_two_download_parts_comes_down_whole()
		{
			// 8 MB: two full 4 MB parts, so the request for a third part is past the end of the file.
			byte[] content = new byte[8192 * 1024];
			// 8192 * 1024 = 8,388,608 bytes, exactly 2 * 4,194,304; the fixed seed keeps the
			// content repeatable.
			new Random(8).NextBytes(content);
			string path = Path.Combine(m_vault.Local, "Even.dwg");
			System.IO.File.WriteAllBytes(path, content);
			Folder folder = m_vault.NewFolder("Even");
			File file = m_folders.AddFile(folder, path, "even", null, null, null, null, null, FileClassification.None, false);

			string target = Path.Combine(m_vault.Local, "evendown");
			file.FileVersion.DownloadFileVersion(target, null);
			// Equal bytes show that the past-the-end request adds nothing and loses nothing.
			Assert.Equal(content, System.IO.File.ReadAllBytes(Path.Combine(target, "Even.dwg")));
		}

		[Fact]
		public void Associations_and_the_BOM_come_back_as_checked_in()
		{
			Folder folder = m_vault.NewFolder("Assembly");
			File part = m_vault.AddFile(folder, "Pin.ipt", "pin");
			BOMData bom = Bom.Frame(part.FileVersion.Id);
			// The assembly lists the part's version as its dependency and is stored with the BOM.
			File assembly = m_vault.AddFile(folder, "Frame.iam", "frame", new long[] { part.FileVersion.Id }, bom);

			// Exactly one child dependency, pointing at the part's version, and exactly one parent
			// seen from the part.
			FileVersion.Dependency dependency = Assert.Single(assembly.FileVersion.GetChildDependencies(File.Attributes.None).Cast<FileVersion.Dependency>());
			Assert.Equal(part.FileVersion.Id, dependency.Child.Id);
			Assert.Single(part.FileVersion.GetParentDependencies(File.Attributes.None).Cast<FileVersion.Dependency>());

			BOMData stored = m_vault.Service.FileVersionServices.GetBOMDataById(assembly.FileVersion.Id);
			// Both components are stored, and the root is Frame.
			Assert.Equal(2, stored.GetBom().CompArray.Length);
			Assert.Equal("Frame", stored.GetComponentName(stored.GetRootComponentIndex()));
		}

		[Fact]
		public void Properties_come_back_under_the_vaults_definitions()
		{
			Folder folder = m_vault.NewFolder("Properties");
			File part = m_vault.AddFile(folder, "Pin.ipt", "pin");
			ArrayList definitions = m_vault.Service.FileServices.GetAllPropertyDefinitions();
			Assert.NotEmpty(definitions);
			// Asks for every definition's value on the part's version.
			long[] ids = definitions.Cast<File.Property.Definition>().Select(d => d.Id).ToArray();
			ArrayList values = m_vault.Service.FileServices.GetProperties(new long[] { part.FileVersion.Id }, ids);
			// One of the values is the file name, Pin.ipt.
			Assert.Contains(values.Cast<File.Property.Item>(), v => "Pin.ipt".Equals(v.Value));
		}

		[Fact]
		public void Options_naming_schemes_and_purge()
		{
			Folder folder = m_vault.NewFolder("Release");
			File file = m_vault.AddFile(folder, "Sheet.idw", "one");
			string path = Path.Combine(m_vault.Local, "Sheet.idw");
			file.CheckoutLatestFileVersion(folder, Environment.MachineName, path, "edit", m_vault.Local, null);
			System.IO.File.WriteAllText(path, "two");
			file.CheckinFileVersionWithDependencies("second", false, path, null, null, false);
			// Versions younger than the minimum age stay; the database keeps whole seconds.
			System.Threading.Thread.Sleep(1100);
			// With two versions of Sheet.idw, the purge reports success and leaves a single
			// version.
			Purge.Status status = Assert.Single(m_vault.Service.PurgeServices.PurgeFilesByMasterIds(new long[] { file.MasterId }, 1, 0, "purge"));
			Assert.True(status.SuccessfullyPurged);
			Assert.Single(file.GetVersions());

			KnowledgeVaults options = m_vault.Service.KnowledgeVaultServices;
			// The option is flipped, read back and then restored, since other tests share the
			// vault.
			bool unique = options.GetUniqueFileNameRequired();
			options.SetUniqueFileNameRequired(!unique);
			Assert.Equal(!unique, options.GetUniqueFileNameRequired());
			options.SetUniqueFileNameRequired(unique);
			// The working folder setting is written and read back unchanged.
			options.SetRequiredWorkingFolderLocation("/work");
			Assert.Equal("/work", options.GetRequiredWorkingFolderLocation());

			FileNamingScheme scheme = new FileNamingScheme();
			scheme.Name = "Sheets";
			scheme.Description = "";
			scheme.Prefix = "S-";
			scheme.Suffix = "";
			// Start 7, padded to 3 digits: reserving 2 names gives S-007 and S-008.
			scheme.StartNumber = 7;
			scheme.FieldLength = 3;
			scheme = m_vault.Service.FileServices.AddFileNamingScheme(scheme);
			ArrayList names = m_vault.Service.FileServices.ReserveFileNamingDescriptions(scheme.Id, 2);
			Assert.Equal(new[] { "S-007", "S-008" }, names.Cast<object>().Select(n => n.ToString()).ToArray());
			// The reserved names are rolled back before the scheme is deleted.
			m_vault.Service.FileServices.RollbackFileNamingDescriptions(names);
			m_vault.Service.FileServices.DeleteFileNamingScheme(scheme.Id);

		}

		[Fact]
		public void A_label_holds_the_folders_files()
		{
			Folder folder = m_vault.NewFolder("Labelled");
			m_vault.AddFile(folder, "Sheet.idw", "one");
			// The label is made on a folder holding one file, so it holds that one file.
			Connectivity.Services.Document.Label label = m_vault.Service.LabelServices.AddLabel(folder, "R1", "first release");
			Assert.Equal("R1", m_vault.Service.LabelServices.GetLabelByName("R1").Name);
			Assert.Single(label.GetFiles());
			// Deleted by id, so it no longer appears among all labels.
			m_vault.Service.LabelServices.DeleteLabel(label.Id);
			Assert.DoesNotContain(m_vault.Service.LabelServices.GetAllLabels().Cast<Connectivity.Services.Document.Label>(), l => l.Name == "R1");
		}

		[Fact]
		public void ACLs_are_refused_while_the_object_security_facility_is_off()
		{
			// The server refuses with fault code 309, read from the exception.
			SoapException e = Assert.Throws<SoapException>(() => m_vault.Service.AclServices.GetAllAccessPermissionsAndGroups());
			Assert.Equal("309", SoapExceptionParser.GetErrorCode(e));
		}
	}

	static class Bom
	{
		// An assembly with two instances of one part (the given file, an external reference).
		public static BOMData Frame(long partId)
		{
			BOMData bom = new BOMData();
			// Ids 1 and 2 are the component ids the calls below refer to; -1 gives the frame an
			// internal reference.
			bom.GetBom().CompArray = new[] { Comp(1, "Frame", ComponentTypeEnum.Assembly, -1), Comp(2, "Pin", ComponentTypeEnum.Part, partId) };
			bom.AddInstance(1, 2, 2);
			// Gives component 2, the pin, the Part Number PN-7 that the component tests read back.
			bom.AddComponentAttribute(2, "{32853F0F-3444-11D1-9E93-0060B03C1CA6}", "Part Number", "Part Number", "Part Number", PropertyTypeEnum.Text, "PN-7");
			bom.AddStructuredScheme(1);
			return bom;
		}

		static BOMComp Comp(long id, string name, ComponentTypeEnum type, long xref)
		{
			// One BOM component with base unit Each and quantity 1; a new GUID per call gives
			// every component a distinct UniqueId.
			BOMComp comp = new BOMComp();
			comp.Id = id;
			comp.Name = name;
			comp.UniqueId = Guid.NewGuid().ToString();
			comp.CompTyp = type;
			comp.BaseUOM = "Each";
			comp.BaseQty = 1;
			comp.BOMStruct = BOMStructureEnum.Normal;
			// A positive xref is an external file reference; zero or negative, like the frame's
			// -1, is internal.
			comp.XRefTyp = xref > 0 ? XRefTypeEnum.External : XRefTypeEnum.Internal;
			comp.XRefId = xref;
			return comp;
		}
	}
}
