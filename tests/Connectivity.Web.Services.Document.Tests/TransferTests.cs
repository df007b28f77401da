/*
 * Exercises the document service through the DocumentServer fixture shared by the "document"
 * collection. Each test makes its own folder and sends SOAP calls with Doc. Answers are read with
 * the statically imported Text and Attribute helpers, and faults are checked by comparing DocFault
 * with Code of an error constant. The tests cover a chunked upload with a ranged download, the
 * server-wide status tracking switch, and the checkout, undo and uploaded check-in cycle of one
 * file master.
 */
using System;
using System.Text;
using System.Xml;
using Connectivity.Core.Exceptions;
using Xunit;
using static Connectivity.Web.Services.Document.Tests.DocumentServer;

namespace Connectivity.Web.Services.Document.Tests
{
	/// <summary>
	/// Every class in the "document" collection gets the same DocumentServer instance, so settings
	/// changed on it stay changed for later tests.
	/// </summary>
	[Collection("document")]
	public class TransferTests
	{
		readonly DocumentServer m_server;

		public TransferTests(DocumentServer server)
		{
			m_server = server;
		}

		[Fact]
		public void A_file_uploaded_in_parts_is_added_found_and_downloaded_in_parts()
		{
			string folder = m_server.NewFolder("Parts");
			// The answer to the first part is the identifier that the next part and
			// AddUploadedFile must carry.
			XmlDocument first = m_server.Doc("UploadFilePart", "<uploadIdentifier>00000000-0000-0000-0000-000000000000</uploadIdentifier><filePart>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("hello ")) + "</filePart>");
			string upload = Text(first, "UploadFilePartResult");
			// A second part sent under that identifier answers with the same identifier, and its
			// bytes are appended after the first part's.
			Assert.Equal(upload, Text(m_server.Doc("UploadFilePart", "<uploadIdentifier>" + upload + "</uploadIdentifier><filePart>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("world")) + "</filePart>"), "UploadFilePartResult"));
			XmlDocument added = m_server.Doc("AddUploadedFile", "<folderId>" + folder + "</folderId><fileName>hello.txt</fileName><comment>parts</comment><lastWrite>2024-05-01T10:00:00Z</lastWrite>" +
				"<dependFileIds /><dependSources /><attachFileIds /><attachSources /><fileClass>None</fileClass><hidden>false</hidden><uploadIdentifier>" + upload + "</uploadIdentifier>");
			string fileId = Attribute(added, "AddUploadedFileResult", "Id");
			// The two parts together: "hello " is 6 UTF-8 bytes and "world" is 5, so 11.
			Assert.Equal("11", Attribute(added, "AddUploadedFileResult", "FileSize"));
			// The range is inclusive at both ends: bytes 6 through 10 are the five bytes of
			// "world" that follow the 6-byte "hello ".
			XmlDocument part = m_server.Doc("DownloadFilePart", "<fileId>" + fileId + "</fileId><firstByte>6</firstByte><lastByte>10</lastByte><allowSync>false</allowSync>");
			Assert.Equal("world", Encoding.UTF8.GetString(Convert.FromBase64String(Text(part, "DownloadFilePartResult"))));

			string master = Attribute(added, "AddUploadedFileResult", "MasterId");
			// Version 1 of the new master is the file just added.
			Assert.Equal(fileId, Attribute(m_server.Doc("GetFileByVersion", "<fileMasterId>" + master + "</fileMasterId><versionNumber>1</versionNumber>"), "GetFileByVersionResult", "Id"));
			string fullName = Attribute(m_server.Doc("GetFolderById", "<folderId>" + folder + "</folderId>"), "GetFolderByIdResult", "FullName");
			string checksum = Attribute(added, "AddUploadedFileResult", "Cksum");
			// The two lists line up by position, and the second entry names a file that was never
			// added.
			XmlDocument found = m_server.Doc("FindFilesByPathsAndChecksums", "<filePaths><string>" + fullName + "/hello.txt</string><string>" + fullName + "/none.txt</string></filePaths><checksums><int>" + checksum + "</int><int>1</int></checksums>");
			Assert.Equal(fileId, Attribute(found, "File", "Id"));
			// A first byte after the last byte (8 > 3) is refused with the invalid-range fault
			// code.
			Assert.Equal(Code(DocServiceErrCodes.INVALID_BYTE_RANGE), m_server.DocFault("DownloadFilePart", "<fileId>" + fileId + "</fileId><firstByte>8</firstByte><lastByte>3</lastByte><allowSync>false</allowSync>"));
		}

		[Fact]
		public void File_status_follows_tracking_and_is_set_by_master()
		{
			string folder = m_server.NewFolder("Status");
			string master = Attribute(m_server.AddFile(folder, "s.txt", "status"), "AddFileResult", "MasterId");
			// Tracking is one server-wide switch, with no file named in the call, so it is turned
			// off here before the restriction check whatever state an earlier test left.
			m_server.Doc("SetTrackFileStatus", "<trackStatus>false</trackStatus>");
			// with tracking off, setting a status is restricted (FileStatusTrackingDisabled)
			XmlDocument restrictions = m_server.Doc("GetFileStatusSetRestrictionsByMasterIds", "<fileMasterIds><long>" + master + "</long></fileMasterIds><fileStatus>UpToDate</fileStatus>");
			Assert.Contains("FileStatusTrackingDisabled", restrictions.OuterXml);
			m_server.Doc("SetTrackFileStatus", "<trackStatus>true</trackStatus>");
			Assert.Equal("true", Text(m_server.Doc("GetTrackFileStatus", ""), "GetTrackFileStatusResult"));
			XmlDocument set = m_server.Doc("SetFileStatusByMasterId", "<fileMasterId>" + master + "</fileMasterId><fileStatus>NeedsUpdating</fileStatus>");
			Assert.Equal("NeedsUpdating", Attribute(set, "SetFileStatusByMasterIdResult", "FileStatus"));
			// Turns tracking off again so the switch does not stay on for later tests on the
			// shared server.
			m_server.Doc("SetTrackFileStatus", "<trackStatus>false</trackStatus>");
		}

		[Fact]
		public void An_uploaded_version_is_checked_in_a_checkout_is_undone_and_duplicate_names_are_listed()
		{
			string folder = m_server.NewFolder("Uploads"), other = m_server.NewFolder("Other");
			// The name carries the fixture's Suffix, and the count below expects exactly two files
			// of that name: the ones added here to two folders.
			string name = "dup" + m_server.Suffix + ".txt";
			XmlDocument added = m_server.AddFile(folder, name, "one");
			string master = Attribute(added, "AddFileResult", "MasterId");
			m_server.AddFile(other, name, "two");
			XmlDocument duplicates = m_server.Doc("GetLatestDuplicateFilePaths", "");
			// Matching on local-name ignores the answer's namespaces; one File element is expected
			// for each folder.
			Assert.Equal(2, duplicates.SelectNodes("//*[local-name()='File'][@Name='" + name + "']").Count);

			m_server.Doc("CheckoutFile", "<folderId>" + folder + "</folderId><fileMasterId>" + master + "</fileMasterId><machine>pc</machine><localPath>/w</localPath><comment>c</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>");
			// Undoing with downloadFile true also returns the current contents, still version 1
			// holding "one".
			XmlDocument undone = m_server.Doc("UndoCheckoutFile", "<fileMasterId>" + master + "</fileMasterId><downloadFile>true</downloadFile>");
			Assert.Equal("false", Attribute(undone, "UndoCheckoutFileResult", "CheckedOut"));
			Assert.Equal("1", Attribute(undone, "UndoCheckoutFileResult", "VerNum"));
			Assert.Equal("one", Encoding.UTF8.GetString(Convert.FromBase64String(Text(undone, "fileContents"))));
			// A second undo, with nothing checked out, is refused with its own fault code.
			Assert.Equal(Code(DocServiceErrCodes.ERR_UNDO_CHECKOUT_NOT_CHECKEDOUT), m_server.DocFault("UndoCheckoutFile", "<fileMasterId>" + master + "</fileMasterId><downloadFile>false</downloadFile>"));

			m_server.Doc("CheckoutFile", "<folderId>" + folder + "</folderId><fileMasterId>" + master + "</fileMasterId><machine>pc</machine><localPath>/w</localPath><comment>c</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>");
			string upload = Text(m_server.Doc("UploadFilePart", "<uploadIdentifier>00000000-0000-0000-0000-000000000000</uploadIdentifier><filePart>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("uploaded")) + "</filePart>"), "UploadFilePartResult");
			// Checking in the 8-byte upload makes version 2, and its size comes from the uploaded
			// bytes, not the first version's 3.
			XmlDocument checkedIn = m_server.Doc("CheckinUploadedFile", "<fileMasterId>" + master + "</fileMasterId><comment>up</comment><keepCheckedOut>false</keepCheckedOut><lastWrite>2024-05-03T10:00:00Z</lastWrite>" +
				"<dependFileIds /><dependSources /><attachFileIds /><attachSources /><copyBom>false</copyBom><newFileName></newFileName><uploadIdentifier>" + upload + "</uploadIdentifier><fileClassification>None</fileClassification><hidden>false</hidden>");
			Assert.Equal("2", Attribute(checkedIn, "CheckinUploadedFileResult", "VerNum"));
			Assert.Equal("8", Attribute(checkedIn, "CheckinUploadedFileResult", "FileSize"));
		}
	}
}
