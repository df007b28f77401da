/*
 * Exercises folder operations of the document service: adding under the root, finding by path,
 * renaming, setting a UNC path, moving and deleting. It also covers the restriction queries that
 * explain why a move, rename or delete is refused. Each test makes its own folders with NewFolder,
 * reads ids from the answers and feeds them into later requests. Refused operations are checked by
 * fault code, and restriction queries by searching the answer's XML for a restriction or file
 * name.
 */
using System.Xml;
using Connectivity.Core.Exceptions;
using Xunit;
using static Connectivity.Web.Services.Document.Tests.DocumentServer;

namespace Connectivity.Web.Services.Document.Tests
{
	[Collection("document")]
	public class FolderTests
	{
		readonly DocumentServer m_server;

		public FolderTests(DocumentServer server)
		{
			m_server = server;
		}

		[Fact]
		public void Folders_are_added_found_by_path_and_refused_twice()
		{
			XmlDocument root = m_server.Doc("GetFolderRoot", "");
			string rootId = Attribute(root, "GetFolderRootResult", "Id");
			// The root's full name is "$", and a child's full name is "$/" followed by its name,
			// as the asserts below show.
			Assert.Equal("$", Attribute(root, "GetFolderRootResult", "FullName"));
			XmlDocument added = m_server.Doc("AddFolder", "<name>Parts</name><parentId>" + rootId + "</parentId><isLibrary>false</isLibrary>");
			Assert.Equal("$/Parts", Attribute(added, "AddFolderResult", "FullName"));
			XmlDocument found = m_server.Doc("GetFolderByPath", "<path>$/Parts</path>");
			Assert.Equal(Attribute(added, "AddFolderResult", "Id"), Attribute(found, "GetFolderByPathResult", "Id"));
			// The same name under the same parent faults with the duplicate code.
			Assert.Equal(Code(DocServiceErrCodes.ADD_FOLDER_DUPLICATE), m_server.DocFault("AddFolder", "<name>Parts</name><parentId>" + rootId + "</parentId><isLibrary>false</isLibrary>"));
		}

		[Fact]
		public void Folders_are_renamed_moved_and_deleted_with_and_without_their_restrictions()
		{
			string a = m_server.NewFolder("A"), b = m_server.NewFolder("B");
			string child = Attribute(m_server.Doc("AddFolder", "<name>Child</name><parentId>" + a + "</parentId><isLibrary>false</isLibrary>"), "AddFolderResult", "Id");
			string aName = "Renamed" + m_server.Suffix;
			Assert.Equal("$/" + aName, Attribute(m_server.Doc("UpdateFolderName", "<folderId>" + a + "</folderId><folderName>" + aName + "</folderName>"), "UpdateFolderNameResult", "FullName"));
			// Renaming A changes the full name read through its child, e.g. $/Renamed plus the
			// suffix, then /Child, so full names follow the parent's current name.
			Assert.Equal("$/" + aName + "/Child", Attribute(m_server.Doc("GetFolderById", "<folderId>" + child + "</folderId>"), "GetFolderByIdResult", "FullName"));
			Assert.Equal("//server/share", Attribute(m_server.Doc("UpdateFolderUNCPath", "<folderId>" + a + "</folderId><uncPath>//server/share</uncPath>"), "UpdateFolderUNCPathResult", "FullUncName"));

			// a folder can't go below itself
			Assert.Contains("MoveFolderDestinationIsDescendant", m_server.Doc("GetFolderMoveRestrictions", "<folderId>" + a + "</folderId><newParentFolderId>" + child + "</newParentFolderId>").OuterXml);
			// The move faults with RESTRICTED_ROLLBACK, the same code as the move over a
			// checked-out file in the last test, so only the restriction query tells the two cases
			// apart.
			Assert.Equal(Code(DocServiceErrCodes.RESTRICTED_ROLLBACK), m_server.DocFault("MoveFolder", "<folderId>" + a + "</folderId><newParentFolderId>" + child + "</newParentFolderId>"));
			m_server.Doc("MoveFolder", "<folderId>" + child + "</folderId><newParentFolderId>" + b + "</newParentFolderId>");
			// After the move, Child is B's only direct subfolder.
			Assert.Single(Attributes(m_server.Doc("GetFoldersByParentId", "<parentFolderId>" + b + "</parentFolderId><recurse>false</recurse>"), "Folder", "Id"));

			// a checked-out file below keeps the folder unless the delete is unconditional
			string master = Attribute(m_server.AddFile(child, "held.txt", "held"), "AddFileResult", "MasterId");
			m_server.Doc("CheckoutFile", "<folderId>" + child + "</folderId><fileMasterId>" + master + "</fileMasterId><machine>pc</machine><localPath>/w</localPath><comment>c</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>");
			// B's delete restrictions name the checked-out file even though it lies one level
			// below B.
			Assert.Contains("held.txt", m_server.Doc("GetFolderDeleteRestrictionsById", "<folderId>" + b + "</folderId>").OuterXml);
			// The conditional delete faults as locked and leaves B in place. The unconditional
			// delete that follows removes B despite the checkout.
			Assert.Equal(Code(DocServiceErrCodes.DOCFLDR_DELETE_FAILED_LOCKED), m_server.DocFault("DeleteFolderHierarchy", "<folderId>" + b + "</folderId>"));
			m_server.Doc("DeleteFolderHierarchyUnconditional", "<folderId>" + b + "</folderId>");
			string rootId = Attribute(m_server.Doc("GetFolderRoot", ""), "GetFolderRootResult", "Id");
			// B's id is no longer among the root's direct children.
			Assert.DoesNotContain(b, Attributes(m_server.Doc("GetFoldersByParentId", "<parentFolderId>" + rootId + "</parentFolderId><recurse>false</recurse>"), "Folder", "Id"));
		}

		[Fact]
		public void Folder_moves_and_renames_that_meet_a_file_list_it_as_a_restriction()
		{
			// Held, under Parent, gets a checked-out file. To gets a file named Held, and Parent a
			// file named taken.txt. Moving Held into To, or renaming it to taken.txt, therefore
			// meets a file of the same name.
			string parent = m_server.NewFolder("Parent"), to = m_server.NewFolder("To");
			string held = Attribute(m_server.Doc("AddFolder", "<name>Held</name><parentId>" + parent + "</parentId><isLibrary>false</isLibrary>"), "AddFolderResult", "Id");
			string master = Attribute(m_server.AddFile(held, "out.txt", "out"), "AddFileResult", "MasterId");
			m_server.Doc("CheckoutFile", "<folderId>" + held + "</folderId><fileMasterId>" + master + "</fileMasterId><machine>pc</machine><localPath>/w</localPath><comment>c</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>");
			m_server.AddFile(parent, "taken.txt", "taken");
			m_server.AddFile(to, "Held", "a file named as the folder");

			string move = "<folderId>" + held + "</folderId><newParentFolderId>" + to + "</newParentFolderId>";
			XmlDocument restrictions = m_server.Doc("GetFolderMoveRestrictions", move);
			// One restriction query reports both problems of the move at once: the checked-out
			// descendant and the name collision.
			Assert.Contains("MoveFolderDescendentCheckedOut", restrictions.OuterXml);
			Assert.Contains("MoveFolderFolderFileNameCollision", restrictions.OuterXml);
			Assert.Equal(Code(DocServiceErrCodes.RESTRICTED_ROLLBACK), m_server.DocFault("MoveFolder", move));
			// Renaming Held to the name of a file beside it in Parent counts as the same kind of
			// collision as the move.
			Assert.Contains("MoveFolderFolderFileNameCollision", m_server.Doc("GetFolderRenameRestrictions", "<folderId>" + held + "</folderId><newFolderName>taken.txt</newFolderName>").OuterXml);
		}
	}
}
