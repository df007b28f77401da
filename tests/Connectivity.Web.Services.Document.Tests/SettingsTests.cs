/*
 * Checks server-wide options and file naming schemes. Get calls the service method named "Get"
 * plus the option name and reads the text of its Result element, pairing with the Set calls made
 * by name. The options outlive a test, so the tests turn UniqueFileNameRequired and
 * EnforceWorkingFolder back off when done. The unique-name test does this in a finally, so a
 * failed assert doesn't leave the option on for the AddFile calls that follow.
 */
using System.Xml;
using Connectivity.Core.Exceptions;
using Xunit;
using static Connectivity.Web.Services.Document.Tests.DocumentServer;

namespace Connectivity.Web.Services.Document.Tests
{
	[Collection("document")]
	public class SettingsTests
	{
		readonly DocumentServer m_server;

		public SettingsTests(DocumentServer server)
		{
			m_server = server;
		}

		string Get(string name)
		{
			// For "TrackFileStatus" this calls GetTrackFileStatus and reads
			// GetTrackFileStatusResult.
			return Text(m_server.Doc("Get" + name, ""), "Get" + name + "Result");
		}

		[Fact]
		public void Vault_options_start_from_the_install_and_keep_what_is_set()
		{
			// Both options read false before this test sets anything.
			Assert.Equal("false", Get("UniqueFileNameRequired"));
			Assert.Equal("false", Get("TrackFileStatus"));
			m_server.Doc("SetUniqueFileNameRequired", "<required>true</required>");
			m_server.Doc("SetEnableDWFAttachment", "<enabled>true</enabled>");
			m_server.Doc("SetDWFPublishFolderLocation", "<location>$/Published</location>");
			m_server.Doc("SetDWFPublishPreserveFolderHierarchy", "<preserve>true</preserve>");
			m_server.Doc("SetEnforceWorkingFolder", "<enforce>true</enforce>");
			m_server.Doc("SetRequiredWorkingFolderLocation", "<location>C:\\Work</location>");
			Assert.Equal("true", Get("UniqueFileNameRequired"));
			Assert.Equal("true", Get("EnableDWFAttachment"));
			Assert.Equal("$/Published", Get("DWFPublishFolderLocation"));
			Assert.Equal("true", Get("DWFPublishPreserveFolderHierarchy"));
			Assert.Equal("true", Get("EnforceWorkingFolder"));
			Assert.Equal("C:\\Work", Get("RequiredWorkingFolderLocation"));
			// Both options are switched back off so the other tests' adds and check-ins are not
			// held to them.
			m_server.Doc("SetUniqueFileNameRequired", "<required>false</required>");
			m_server.Doc("SetEnforceWorkingFolder", "<enforce>false</enforce>");
			Assert.Equal("false", Get("UniqueFileNameRequired"));
		}

		[Fact]
		public void Unique_file_names_when_required_refuse_a_name_used_in_another_folder()
		{
			string u1 = m_server.NewFolder("U1"), u2 = m_server.NewFolder("U2");
			// The second file is named "other" plus this name, so the two names differ until the
			// rename tried below.
			string name = "unique" + m_server.Suffix + ".txt";
			m_server.AddFile(u1, name, "first");
			string other = Attribute(m_server.AddFile(u2, "other" + name, "other"), "AddFileResult", "MasterId");
			// The option is switched on only after both files exist.
			m_server.Doc("SetUniqueFileNameRequired", "<required>true</required>");
			try
			{
				string violated = Code(DocServiceErrCodes.UniqueFileNameRequiredViolated);
				// The same name in another folder is refused when the option is on.
				Assert.Equal(violated, m_server.DocFault("AddFile", AddFileBody(u2, name, "second")));
				// The rename restrictions list the existing file by its path, which starts with
				// $/.
				Assert.Contains("$/", m_server.Doc("GetFileRenameRestrictionsByMasterId", "<fileMasterId>" + other + "</fileMasterId><newFileName>" + name + "</newFileName>").OuterXml);
				m_server.Doc("CheckoutFile", "<folderId>" + u2 + "</folderId><fileMasterId>" + other + "</fileMasterId><machine>pc</machine><localPath>/w/f</localPath><comment>edit</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>");
				// The Replace depends on CheckinBody writing an empty newFileName element. Filled
				// with the taken name, the check-in becomes a rename and faults.
				Assert.Equal(violated, m_server.DocFault("CheckinFile", m_server.CheckinBody(other, "renamed", "other").Replace("<newFileName></newFileName>", "<newFileName>" + name + "</newFileName>")));
				// a check-in that keeps its name is taken
				m_server.Doc("CheckinFile", m_server.CheckinBody(other, "kept", "other v2"));
			}
			finally
			{
				m_server.Doc("SetUniqueFileNameRequired", "<required>false</required>");
			}
			// With the option off again, the same name is accepted in U2.
			m_server.AddFile(u2, name, "second");
		}

		[Fact]
		public void File_naming_schemes_are_added_made_default_reserve_numbers_and_are_deleted()
		{
			// StartNum 7, FieldLen 4 and prefix DWG- make DWG-0007 the first description.
			XmlDocument added = m_server.Doc("AddFileNamingScheme", "<scheme Name=\"Drawings\" Descr=\"drawing numbers\" Prefix=\"DWG-\" Suffix=\"\" StartNum=\"7\" FieldLen=\"4\" IsDflt=\"false\" />");
			string id = Attribute(added, "AddFileNamingSchemeResult", "Id");
			m_server.Doc("AddFileNamingScheme", "<scheme Name=\"Parts\" Descr=\"\" Prefix=\"P\" Suffix=\"\" StartNum=\"1\" FieldLen=\"3\" IsDflt=\"false\" />");
			// a start number longer than the field
			Assert.NotNull(m_server.DocFault("AddFileNamingScheme", "<scheme Name=\"Bad\" Descr=\"\" Prefix=\"\" Suffix=\"\" StartNum=\"12345\" FieldLen=\"3\" IsDflt=\"false\" />"));
			m_server.Doc("SetDefaultFileNamingScheme", "<schemeId>" + id + "</schemeId>");
			XmlDocument all = m_server.Doc("GetAllFileNamingSchemes", "");
			Assert.Equal("true", DefaultOf(all, id));

			XmlDocument reserved = m_server.Doc("ReserveFileNamingDescriptions", "<fileNamingSchemeId>" + id + "</fileNamingSchemeId><size>2</size>");
			// Reserving 2 hands out 7 and 8, padded to four digits behind the prefix.
			Assert.Equal(new[] { "7", "8" }, Attributes(reserved, "FileNmngDescr", "Num").ToArray());
			Assert.Equal(new[] { "DWG-0007", "DWG-0008" }, Attributes(reserved, "FileNmngDescr", "Val").ToArray());
			// given back, the same numbers are reserved again
			m_server.Doc("RollbackFileNamingDescriptions", "<descriptions>" + reserved.SelectSingleNode("//*[local-name()='ReserveFileNamingDescriptionsResult']").InnerXml + "</descriptions>");
			Assert.Equal(new[] { "7", "8" }, Attributes(m_server.Doc("ReserveFileNamingDescriptions", "<fileNamingSchemeId>" + id + "</fileNamingSchemeId><size>2</size>"), "FileNmngDescr", "Num").ToArray());

			m_server.Doc("DeleteFileNamingScheme", "<schemeId>" + id + "</schemeId>");
			Assert.DoesNotContain(id, Attributes(m_server.Doc("GetAllFileNamingSchemes", ""), "FileNmngSchm", "Id"));
		}

		/// <summary>
		/// Returns IsDflt of the first element of any name whose Id attribute matches, or null when
		/// none does.
		/// </summary>
		static string DefaultOf(XmlDocument all, string id)
		{
			foreach (XmlNode node in all.SelectNodes("//*[@Id='" + id + "']"))
				return node.Attributes["IsDflt"].Value;
			return null;
		}
	}
}
