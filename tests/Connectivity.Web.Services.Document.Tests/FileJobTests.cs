/*
 * Drives DocumentService file operations end to end: locking, sharing, moving and deleting from
 * folders, associations with a BOM, purging old versions, and labels. All test classes in the
 * collection share one DocumentServer, so each test makes its own uniquely named folders through
 * NewFolder and sees only the files it added. Calls that must work go through Doc, which asserts
 * success; expected failures go through DocFault, whose errorcode is compared with a
 * DocServiceErrCodes member converted by Code. Replies are read by local name with the statically
 * imported helpers.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using Connectivity.Core.Exceptions;
using Xunit;
using static Connectivity.Web.Services.Document.Tests.DocumentServer;

namespace Connectivity.Web.Services.Document.Tests
{
	// Jobs on files already in the vault; each test has its own folder.
	[Collection("document")]
	public class FileJobTests
	{
		readonly DocumentServer m_server;

		public FileJobTests(DocumentServer server)
		{
			m_server = server;
		}

		/// <summary>
		/// Reads an attribute of the "&lt;method&gt;Result" element, Id by default; for example,
		/// Id(answer, "AddFile", "MasterId") gives the new file's master id.
		/// </summary>
		static string Id(XmlDocument answer, string method, string attribute = "Id")
		{
			return Attribute(answer, method + "Result", attribute);
		}

		[Fact]
		public void Files_are_locked_shared_moved_and_deleted_from_folders()
		{
			string from = m_server.NewFolder("From"), to = m_server.NewFolder("To");
			string master = Id(m_server.AddFile(from, "part.ipt", "part"), "AddFile", "MasterId");
			m_server.AddFile(to, "other.ipt", "other");

			// While the master is locked, checking it out must fail with ERR_FILE_LOCKED; it is
			// unlocked again before the sharing steps.
			Assert.Equal("true", Id(m_server.Doc("LockFileByMasterId", "<fileMasterId>" + master + "</fileMasterId><locked>true</locked>"), "LockFileByMasterId", "Locked"));
			Assert.Equal(Code(DocServiceErrCodes.ERR_FILE_LOCKED), m_server.DocFault("CheckoutFile", "<folderId>" + from + "</folderId><fileMasterId>" + master + "</fileMasterId><machine>pc</machine><localPath>/w</localPath><comment>c</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>"));
			m_server.Doc("LockFileByMasterId", "<fileMasterId>" + master + "</fileMasterId><locked>false</locked>");

			m_server.Doc("ShareFile", "<fileMasterId>" + master + "</fileMasterId><folderId>" + to + "</folderId>");
			// After sharing, the one master is listed in two folders, From and To.
			Assert.Equal(2, Attributes(m_server.Doc("GetFoldersByFileMasterId", "<fileMasterId>" + master + "</fileMasterId>"), "Folder", "Id").Count);
			// Sharing the same master into To a second time fails, because that file name is
			// already present there.
			Assert.Equal(Code(DocServiceErrCodes.SHARE_FILENAME_DUPLICATED), m_server.DocFault("ShareFile", "<fileMasterId>" + master + "</fileMasterId><folderId>" + to + "</folderId>"));

			// Removing the file from To leaves it only in From, which is then moved to a third
			// folder; afterwards From lists no files and the new folder lists one.
			m_server.Doc("DeleteFileFromFolder", "<fileMasterId>" + master + "</fileMasterId><folderId>" + to + "</folderId>");
			string elsewhere = m_server.NewFolder("Else");
			m_server.Doc("MoveFile", "<fileMasterId>" + master + "</fileMasterId><srcFolderId>" + from + "</srcFolderId><dstFolderId>" + elsewhere + "</dstFolderId>");
			Assert.Empty(Attributes(m_server.Doc("GetLatestFilesByFolderId", "<folderId>" + from + "</folderId><includeHidden>true</includeHidden>"), "File", "Id"));
			Assert.Single(Attributes(m_server.Doc("GetLatestFilesByFolderId", "<folderId>" + elsewhere + "</folderId><includeHidden>true</includeHidden>"), "File", "Id"));
		}

		[Fact]
		public void A_shared_file_keeps_its_contents_when_deleted_from_one_folder_or_with_a_folder()
		{
			string from = m_server.NewFolder("From"), to = m_server.NewFolder("To");
			// Below is a child of From, so DeleteFolderHierarchy on From also removes Below, which
			// holds two.txt.
			string below = Attribute(m_server.Doc("AddFolder", "<name>Below</name><parentId>" + from + "</parentId><isLibrary>false</isLibrary>"), "AddFolderResult", "Id");
			XmlDocument one = m_server.AddFile(from, "one.txt", "one"), two = m_server.AddFile(below, "two.txt", "two");
			m_server.Doc("ShareFile", "<fileMasterId>" + Id(one, "AddFile", "MasterId") + "</fileMasterId><folderId>" + to + "</folderId>");
			m_server.Doc("ShareFile", "<fileMasterId>" + Id(two, "AddFile", "MasterId") + "</fileMasterId><folderId>" + to + "</folderId>");

			// Both files are shared into To, then removed from their original folders; To must
			// still list both, and each version id downloads its first contents.
			m_server.Doc("DeleteFileFromFolder", "<fileMasterId>" + Id(one, "AddFile", "MasterId") + "</fileMasterId><folderId>" + from + "</folderId>");
			m_server.Doc("DeleteFolderHierarchy", "<folderId>" + from + "</folderId>");
			Assert.Equal(2, Attributes(m_server.Doc("GetLatestFilesByFolderId", "<folderId>" + to + "</folderId><includeHidden>true</includeHidden>"), "File", "Id").Count);
			Assert.Equal("one", Encoding.UTF8.GetString(Convert.FromBase64String(Text(m_server.Doc("DownloadFile", "<fileId>" + Id(one, "AddFile") + "</fileId><allowSync>false</allowSync>"), "fileContents"))));
			Assert.Equal("two", Encoding.UTF8.GetString(Convert.FromBase64String(Text(m_server.Doc("DownloadFile", "<fileId>" + Id(two, "AddFile") + "</fileId><allowSync>false</allowSync>"), "fileContents"))));
		}

		[Fact]
		public void Associations_link_versions_and_a_used_version_is_not_purged()
		{
			string folder = m_server.NewFolder("Assy");
			XmlDocument part = m_server.AddFile(folder, "part.ipt", "part v1");
			string partId = Id(part, "AddFile"), partMaster = Id(part, "AddFile", "MasterId");
			// the assembly's BOM names the part version it was saved with
			string bom = "<bom><CompArray><Comp Id=\"1\" UniqueId=\"d68cf70140b0495b99ee69ddab9550f3\" XRefTyp=\"External\" XRefId=\"" + partId +
				"\" Name=\"part\" CompTyp=\"Part\" BaseUOM=\"ea\" BaseQty=\"1\" BOMStruct=\"Normal\" /></CompArray></bom>";
			// The part's version id goes in as the dependency, and the BOM is spliced in just
			// before fileClassification.
			XmlDocument assy = m_server.Doc("AddFile", AddFileBody(folder, "assy.iam", "assembly")
				.Replace("<dependFileIds /><dependSources />", "<dependFileIds><long>" + partId + "</long></dependFileIds><dependSources><string>/w/part.ipt</string></dependSources>")
				.Replace("<fileClassification>", bom + "<fileClassification>"));
			string assyId = Id(assy, "AddFile");
			Assert.Equal(partId, Attribute(m_server.Doc("GetBOMByFileId", "<fileId>" + assyId + "</fileId>"), "Comp", "XRefId"));

			// Recursing over children must find exactly one association, with the part's first
			// version as the child.
			XmlDocument links = m_server.Doc("GetFileAssociationsById", "<fileId>" + assyId + "</fileId><relation>Children</relation><recurse>true</recurse><includeHidden>true</includeHidden>");
			Assert.Single(Attributes(links, "FileAssoc", "Id"));
			Assert.Equal(partId, links.SelectSingleNode("//*[local-name()='CldFile']/@Id").Value);
			XmlDocument parents = m_server.Doc("GetLatestAssociatedFilePathsByMasterId", "<fileMasterId>" + partMaster + "</fileMasterId><relation>Parents</relation><recurse>false</recurse><includeHidden>true</includeHidden>");
			Assert.Contains("assy.iam", parents.OuterXml);
			Assert.Equal("true", Text(m_server.Doc("ValidateBOMByFileId", "<fileId>" + assyId + "</fileId>"), "ValidateBOMByFileIdResult"));

			// two newer versions of the part: version 1 is still used by the assembly, so purge keeps it
			m_server.NewVersion(folder, partMaster, "part v2");
			m_server.NewVersion(folder, partMaster, "part v3");
			// Once the part has newer versions, the BOM, which still names version 1, no longer
			// validates.
			Assert.Equal("false", Text(m_server.Doc("ValidateBOMByFileId", "<fileId>" + assyId + "</fileId>"), "ValidateBOMByFileIdResult"));
			// keepCount 1 would keep only version 3, so version 1 is listed as restricted because
			// the assembly uses it.
			XmlDocument restrictions = m_server.Doc("GetFileVersionDeleteRestrictionsByMasterIds", "<fileMasterIds><long>" + partMaster + "</long></fileMasterIds><keepCount>1</keepCount><minAge>0</minAge><comment></comment>");
			Assert.Contains(partId, restrictions.OuterXml);
			m_server.Doc("DeleteFileVersionsByMasterIds", "<fileMasterIds><long>" + partMaster + "</long></fileMasterIds><keepCount>1</keepCount><minAge>0</minAge><comment></comment>");
			XmlDocument versions = m_server.Doc("GetFilesByMasterId", "<fileMasterId>" + partMaster + "</fileMasterId>");
			// The purge removes only version 2; version 1 survives through the association and
			// version 3 as the latest.
			Assert.Equal(new[] { "1", "3" }, Attributes(versions, "File", "VerNum").ToArray());
		}

		[Fact]
		public void Purge_removes_the_older_versions_contents_and_keeps_the_latest()
		{
			string folder = m_server.NewFolder("Purged");
			// one gets two versions and two gets three, so keeping one version each purges 1 + 2 =
			// 3 versions.
			string one = Id(m_server.AddFile(folder, "one.txt", "one v1"), "AddFile", "MasterId");
			string oneLatest = Id(m_server.NewVersion(folder, one, "one v2"), "CheckinFile");
			string two = Id(m_server.AddFile(folder, "two.txt", "two v1"), "AddFile", "MasterId");
			m_server.NewVersion(folder, two, "two v2");
			string twoLatest = Id(m_server.NewVersion(folder, two, "two v3"), "CheckinFile");

			// one status per purged version, code 1 (purged) and the version purged
			XmlDocument purged = m_server.Doc("DeleteFileVersionsByMasterIds", "<fileMasterIds><long>" + one + "</long><long>" + two + "</long></fileMasterIds><keepCount>1</keepCount><minAge>0</minAge><comment></comment>");
			Assert.Equal(new[] { "1", "1", "1" }, Attributes(purged, "FileDelStatus", "Code").ToArray());
			// Name and version number are joined and sorted, so "one.txt1", "two.txt1" and
			// "two.txt2" list the purged versions whatever order the server returns them in.
			Assert.Equal(new[] { "one.txt1", "two.txt1", "two.txt2" }, purged.SelectNodes("//*[local-name()='FileDelStatus']/*[local-name()='File']").Cast<XmlElement>()
				.Select(f => f.GetAttribute("Name") + f.GetAttribute("VerNum")).OrderBy(v => v).ToArray());
			Assert.Equal("one v2", Encoding.UTF8.GetString(Convert.FromBase64String(Text(m_server.Doc("DownloadFile", "<fileId>" + oneLatest + "</fileId><allowSync>false</allowSync>"), "fileContents"))));
			Assert.Equal("two v3", Encoding.UTF8.GetString(Convert.FromBase64String(Text(m_server.Doc("DownloadFile", "<fileId>" + twoLatest + "</fileId><allowSync>false</allowSync>"), "fileContents"))));
			// Every file in the store is read as text, to check that purged contents are gone from
			// disk while the latest contents remain.
			string[] stored = Directory.GetFiles(m_server.FileStore, "*", SearchOption.AllDirectories).Select(f => System.IO.File.ReadAllText(f)).ToArray();
			Assert.Contains("one v2", stored);
			Assert.DoesNotContain("one v1", stored);
			Assert.DoesNotContain("two v1", stored);
			Assert.DoesNotContain("two v2", stored);
		}

		[Fact]
		public void Labels_take_the_latest_versions_and_are_renamed_found_and_deleted()
		{
			string folder = m_server.NewFolder("Labelled");
			string empty = m_server.NewFolder("Empty");
			string master = Id(m_server.AddFile(folder, "doc.txt", "v1"), "AddFile", "MasterId");
			string v2 = Id(m_server.NewVersion(folder, master, "v2"), "CheckinFile");
			// The suffix keeps this label name distinct from labels made on other runs.
			string name = "Release" + m_server.Suffix;

			XmlDocument label = m_server.Doc("AddLabel", "<folderId>" + folder + "</folderId><labelName>" + name + "</labelName><comment>first</comment>");
			string labelId = Id(label, "AddLabel");
			// A label on a folder that holds no files fails with
			// CANNOT_CREATE_LABEL_FROM_AN_EMPTY_FOLDER.
			Assert.Equal(Code(DocServiceErrCodes.CANNOT_CREATE_LABEL_FROM_AN_EMPTY_FOLDER), m_server.DocFault("AddLabel", "<folderId>" + empty + "</folderId><labelName>x" + name + "</labelName><comment>c</comment>"));
			XmlDocument contents = m_server.Doc("GetFileFoldersByLabelId", "<labelId>" + labelId + "</labelId>");
			// The label captures the latest version, v2, not the first one.
			Assert.Equal(v2, contents.SelectSingleNode("//*[local-name()='File']/@Id").Value);

			// After renaming to the name plus "b", finding by the new name must return the same
			// label id.
			m_server.Doc("UpdateLabel", "<labelId>" + labelId + "</labelId><labelName>" + name + "b</labelName><comment>second</comment>");
			Assert.Equal(labelId, Id(m_server.Doc("FindLabelByName", "<labelName>" + name + "b</labelName>"), "FindLabelByName"));
			m_server.Doc("DeleteLabel", "<labelId>" + labelId + "</labelId>");
			// Once deleted, the label's id no longer appears among all labels.
			Assert.DoesNotContain(labelId, Attributes(m_server.Doc("GetAllLabels", ""), "Label", "Id"));
		}
	}
}
