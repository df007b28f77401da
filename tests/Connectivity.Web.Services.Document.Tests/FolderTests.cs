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
			Assert.Equal("$", Attribute(root, "GetFolderRootResult", "FullName"));
			XmlDocument added = m_server.Doc("AddFolder", "<name>Parts</name><parentId>" + rootId + "</parentId><isLibrary>false</isLibrary>");
			Assert.Equal("$/Parts", Attribute(added, "AddFolderResult", "FullName"));
			XmlDocument found = m_server.Doc("GetFolderByPath", "<path>$/Parts</path>");
			Assert.Equal(Attribute(added, "AddFolderResult", "Id"), Attribute(found, "GetFolderByPathResult", "Id"));
			Assert.Equal(Code(DocServiceErrCodes.ADD_FOLDER_DUPLICATE), m_server.DocFault("AddFolder", "<name>Parts</name><parentId>" + rootId + "</parentId><isLibrary>false</isLibrary>"));
		}
	}
}
