/*
 * Runs property searches over a fresh folder tree and compares the names found. Condition writes
 * one SrchCond element, and Body wraps the conditions in a request over one folder with recursion
 * on, latest versions only and checked-out versions left out. Names sends that request and returns
 * the File names sorted, so the asserts don't depend on the server's order. All conditions in one
 * body must hold together, as the combined size-and-name search shows.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Connectivity.Core.Exceptions;
using Xunit;
using static Connectivity.Web.Services.Document.Tests.DocumentServer;

namespace Connectivity.Web.Services.Document.Tests
{
	[Collection("document")]
	public class SearchTests
	{
		readonly DocumentServer m_server;

		public SearchTests(DocumentServer server)
		{
			m_server = server;
		}

		static string Condition(string propDefId, string valueType, SearchOperator op, string text)
		{
			// The operator goes out as the enum's number, so SrchOper is whatever SearchOperator
			// declares.
			return "<SrchCond PropDefId=\"" + propDefId + "\" ValTyp=\"" + valueType + "\" SrchOper=\"" + (int)op + "\" SrchTxt=\"" + text + "\" PropTyp=\"SingleProperty\" />";
		}

		static string Body(string folderId, params string[] conditions)
		{
			return "<folderIds><long>" + folderId + "</long></folderIds><recurseFolders>true</recurseFolders><conditions>" + string.Concat(conditions) +
				"</conditions><latestOnly>true</latestOnly><includeCheckedOutVersions>false</includeCheckedOutVersions>";
		}

		List<string> Names(string method, string folderId, params string[] conditions)
		{
			XmlDocument answer = m_server.Doc(method, Body(folderId, conditions));
			return Attributes(answer, "File", "Name").OrderBy(n => n).ToList();
		}

		/// <summary>
		/// Only the operators these tests use; the numbers are what the service receives.
		/// </summary>
		enum SearchOperator { Contains = 1, IsExactly = 3, GreaterThan = 6, LessThan = 8 }

		[Fact]
		public void Files_are_found_by_name_and_by_an_indexed_number_in_the_folders_searched()
		{
			string folder = m_server.NewFolder("Search");
			string sub = Attribute(m_server.Doc("AddFolder", "<name>Sub</name><parentId>" + folder + "</parentId><isLibrary>false</isLibrary>"), "AddFolderResult", "Id");
			// Content lengths are alpha.txt 5, alphabet.txt 20, beta.txt 24 and beta_2.txt 4, so
			// only alphabet.txt and beta.txt are above 10. alpha2.txt sits in a folder outside the
			// search.
			m_server.AddFile(folder, "alpha.txt", "short");
			m_server.AddFile(folder, "alphabet.txt", "a rather longer text");
			m_server.AddFile(sub, "beta.txt", "another rather long text");
			m_server.AddFile(sub, "beta_2.txt", "tiny");
			m_server.AddFile(m_server.NewFolder("Elsewhere"), "alpha2.txt", "not in the folders searched");
			string size = m_server.Doc("GetAllPropertyDefinitions", "").SelectSingleNode(
				"//*[local-name()='PropDef'][@SetId='b725f130-47ef-101a-a5f1-02608c9eebac'][@PropId='12'][@Src='Derived']/@Id").Value;

			// the file name (-30, intrinsic), in the folder and its subfolder
			Assert.Equal(new[] { "alpha.txt", "alphabet.txt" }, Names("FindFilesBySearchConditions", folder, Condition("-30", "nvarchar", SearchOperator.Contains, "alpha")));
			// IsExactly matches the whole name, so beta_2.txt is not found along with beta.txt.
			Assert.Equal(new[] { "beta.txt" }, Names("FindFilesBySearchConditions", folder, Condition("-30", "nvarchar", SearchOperator.IsExactly, "beta.txt")));
			// an underscore is itself, not LIKE's one-letter wildcard
			Assert.Equal(new[] { "beta_2.txt" }, Names("FindFilesBySearchConditions", folder, Condition("-30", "nvarchar", SearchOperator.Contains, "a_")));
			// the indexed size (a property value stored as the definition's bigint), and both conditions together
			Assert.Equal(new[] { "alphabet.txt", "beta.txt" }, Names("FindFilesBySearchConditions", folder, Condition(size, "bigint", SearchOperator.GreaterThan, "10")));
			// alpha.txt (5) is under 10 and contains alpha, while alphabet.txt (20) fails the
			// size, so both conditions must hold.
			Assert.Equal(new[] { "alpha.txt" }, Names("FindFilesBySearchConditions", folder,
				Condition(size, "bigint", SearchOperator.LessThan, "10"), Condition("-30", "nvarchar", SearchOperator.Contains, "alpha")));
			Assert.Empty(Names("FindFilesBySearchConditions", folder, Condition("-30", "nvarchar", SearchOperator.Contains, "gamma")));

			// files with the folders that hold them
			XmlDocument found = m_server.Doc("FindFileFoldersBySearchConditions", Body(folder, Condition(size, "bigint", SearchOperator.GreaterThan, "10")));
			XmlNodeList pairs = found.SelectNodes("//*[local-name()='FileFolder']");
			Assert.Equal(2, pairs.Count);
			foreach (XmlNode pair in pairs)
				Assert.Equal(pair.SelectSingleNode("*[local-name()='File']/@Name").Value == "beta.txt" ? sub : folder, pair.SelectSingleNode("*[local-name()='Folder']/@Id").Value);

			// a condition without its operator is refused before any query
			Assert.Equal(Code(DocServiceErrCodes.UnrecognizedSearchOperator), m_server.DocFault("FindFileFoldersBySearchConditions",
				Body(folder, "<SrchCond PropDefId=\"-30\" ValTyp=\"nvarchar\" SrchTxt=\"alpha\" PropTyp=\"SingleProperty\" />")));
		}

		[Fact]
		public void Files_are_found_by_their_size_while_a_property_group_exists()
		{
			// a group's id is no definition's id (the first group was numbered as File Size)
			m_server.Doc("AddPropertyGroup", "<displayName>Machines</displayName><documentColumnName>Machines</documentColumnName><state>1</state><propertyDefIds><long>-41</long></propertyDefIds>");
			string folder = m_server.NewFolder("Grouped");
			m_server.AddFile(folder, "small.txt", "small");
			string size = m_server.Doc("GetAllPropertyDefinitions", "").SelectSingleNode(
				"//*[local-name()='PropDef'][@SetId='b725f130-47ef-101a-a5f1-02608c9eebac'][@PropId='12']/@Id").Value;
			// small.txt has 5 characters, below 10, and must still be found with the group
			// present.
			Assert.Equal(new[] { "small.txt" }, Names("FindFilesBySearchConditions", folder, Condition(size, "bigint", SearchOperator.LessThan, "10")));
		}
	}
}
