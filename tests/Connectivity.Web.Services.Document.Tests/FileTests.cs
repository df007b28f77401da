/*
 * Drives one file through its life on the document service. Two files go into a new folder, and a
 * third with a taken name is refused. The first file is then downloaded, checked out, refused a
 * second checkout and checked in with new contents. The AddFile answer supplies two ids: the file
 * id for downloads, and the master id for checkout, check-in and the version list.
 */
using System;
using System.Text;
using System.Xml;
using Connectivity.Core.Exceptions;
using Xunit;
using static Connectivity.Web.Services.Document.Tests.DocumentServer;

namespace Connectivity.Web.Services.Document.Tests
{
	[Collection("document")]
	public class FileTests
	{
		readonly DocumentServer m_server;

		public FileTests(DocumentServer server)
		{
			m_server = server;
		}

		[Fact]
		public void Files_are_added_downloaded_checked_out_and_in_with_a_new_version()
		{
			string folderId = m_server.NewFolder("Files");
			XmlDocument a = m_server.Doc("AddFile", AddFileBody(folderId, "a.txt", "first text"));
			m_server.Doc("AddFile", AddFileBody(folderId, "b.txt", "other"));
			// Same folder and name as the first AddFile, so the fault must be the name conflict;
			// b.txt in the same folder was accepted.
			Assert.Equal(Code(DocServiceErrCodes.DOCFILE_NAME_CONFLICTS_WITH_FILE), m_server.DocFault("AddFile", AddFileBody(folderId, "a.txt", "again")));
			// Only the two accepted files are listed, so the refused add left no file behind.
			Assert.Equal(2, Attributes(m_server.Doc("GetLatestFilesByFolderId", "<folderId>" + folderId + "</folderId><includeHidden>true</includeHidden>"), "File", "Id").Count);

			string fileId = Attribute(a, "AddFileResult", "Id");
			string masterId = Attribute(a, "AddFileResult", "MasterId");
			XmlDocument download = m_server.Doc("DownloadFile", "<fileId>" + fileId + "</fileId><allowSync>false</allowSync>");
			// Contents come back base64-encoded, so the bytes are decoded from base64 first and
			// then read as UTF-8.
			Assert.Equal("first text", Encoding.UTF8.GetString(Convert.FromBase64String(Text(download, "fileContents"))));

			XmlDocument checkedOut = m_server.Doc("CheckoutFile", "<folderId>" + folderId + "</folderId><fileMasterId>" + masterId + "</fileMasterId><machine>pc</machine><localPath>/w/a.txt</localPath><comment>edit</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>");
			Assert.Equal("true", Attribute(checkedOut, "CheckoutFileResult", "CheckedOut"));
			// The identical request faults while the first checkout still holds the file.
			Assert.Equal(Code(DocServiceErrCodes.ERR_FILE_ALREADY_CHECKEDOUT), m_server.DocFault("CheckoutFile", "<folderId>" + folderId + "</folderId><fileMasterId>" + masterId + "</fileMasterId><machine>pc</machine><localPath>/w/a.txt</localPath><comment>edit</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>"));

			XmlDocument checkedIn = m_server.Doc("CheckinFile", "<fileMasterId>" + masterId + "</fileMasterId><comment>second</comment><keepCheckedOut>false</keepCheckedOut><lastWrite>2024-05-02T10:00:00Z</lastWrite>" +
				"<dependFileIds /><dependSources /><attachFileIds /><attachSources /><copyBom>false</copyBom><newFileName>a.txt</newFileName><fileClassification>None</fileClassification><hidden>false</hidden>" +
				"<fileContents>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("second text")) + "</fileContents>");
			// Checking in on the master makes version 2 and releases the file because
			// keepCheckedOut is false. The new version has its own Id, which the download below
			// uses.
			Assert.Equal("2", Attribute(checkedIn, "CheckinFileResult", "VerNum"));
			Assert.Equal("false", Attribute(checkedIn, "CheckinFileResult", "CheckedOut"));
			// Both versions are listed under the one master id.
			Assert.Equal(2, Attributes(m_server.Doc("GetFilesByMasterId", "<fileMasterId>" + masterId + "</fileMasterId>"), "File", "Id").Count);
			XmlDocument latest = m_server.Doc("DownloadFile", "<fileId>" + Attribute(checkedIn, "CheckinFileResult", "Id") + "</fileId><allowSync>false</allowSync>");
			Assert.Equal("second text", Encoding.UTF8.GetString(Convert.FromBase64String(Text(latest, "fileContents"))));
		}
	}
}
