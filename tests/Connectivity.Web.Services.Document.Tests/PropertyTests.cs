using System.Linq;
using System.Xml;
using Connectivity.Core.Exceptions;
using MySqlConnector;
using Xunit;
using static Connectivity.Web.Services.Document.Tests.DocumentServer;

namespace Connectivity.Web.Services.Document.Tests
{
	[Collection("document")]
	public class PropertyTests
	{
		readonly DocumentServer m_server;

		public PropertyTests(DocumentServer server)
		{
			m_server = server;
		}

		[Fact]
		public void Property_definitions_are_renamed_voided_grouped_and_an_unknown_search_operator_is_refused()
		{
			XmlDocument all = m_server.Doc("GetAllPropertyDefinitions", "");
			XmlNode title = all.SelectSingleNode("//*[local-name()='PropDef'][@Id='-21']");
			Assert.True(title != null, all.OuterXml.Substring(0, System.Math.Min(3000, all.OuterXml.Length)));
			string titleId = title.Attributes["Id"].Value;
			XmlDocument renamed = m_server.Doc("SetPropertyDefinitionDisplayName", "<propertyDefinitionId>" + titleId + "</propertyDefinitionId><displayName>Document title</displayName>");
			Assert.Equal("Document title", Attribute(renamed, "SetPropertyDefinitionDisplayNameResult", "DispName"));
			m_server.Doc("VoidPropertyDefinitions", "<propertyDefinitions><long>" + titleId + "</long></propertyDefinitions>");
			Assert.Equal("false", m_server.Doc("GetAllPropertyDefinitions", "").SelectSingleNode("//*[local-name()='PropDef'][@Id='" + titleId + "']/@IsAct").Value);
			m_server.Doc("UnvoidPropertyDefinitions", "<propertyDefinitions><long>" + titleId + "</long></propertyDefinitions>");
			XmlDocument group = m_server.Doc("AddPropertyGroup", "<displayName>Titles</displayName><documentColumnName>Titles</documentColumnName><state>1</state><propertyDefIds><long>" + titleId + "</long></propertyDefIds>");
			Assert.Contains(Attribute(group, "AddPropertyGroupResult", "Id"), Attributes(m_server.Doc("GetAllPropertyGroups", ""), "PropGrp", "Id").Concat(Attributes(m_server.Doc("GetAllPropertyGroups", ""), "PropertyGroup", "Id")));

			// an operator the search does not know is refused before any query (the query itself is 008's
			// generated T-SQL, which MariaDB does not run: see the README)
			Assert.Equal(Code(DocServiceErrCodes.UnrecognizedSearchOperator), m_server.DocFault("FindFilesBySearchConditions", "<folderIds /><recurseFolders>false</recurseFolders>" +
				"<conditions><SrchCond PropDefId=\"-30\" SrchOper=\"99\" SrchTxt=\"x\" PropTyp=\"SingleProperty\" /></conditions><latestOnly>true</latestOnly><includeCheckedOutVersions>false</includeCheckedOutVersions>"));
			m_server.Doc("ReIndexProperties", "");
		}

		[Fact]
		public void Component_custom_properties_are_added_checked_and_deleted()
		{
			string name = "Finish" + m_server.Suffix;
			XmlDocument added = m_server.Doc("AddComponentCustomPropertyDefinition", "<name>" + name + "</name><dataType>nvarchar</dataType>");
			string id = Attribute(added, "AddComponentCustomPropertyDefinitionResult", "Id");
			Assert.Equal(name, Attribute(added, "AddComponentCustomPropertyDefinitionResult", "DispName"));
			// a type the database does not know comes back as DuplicatePropName (the service maps every ArgumentException to it)
			Assert.Equal(Code(DocServiceErrCodes.DuplicatePropName), m_server.DocFault("AddComponentCustomPropertyDefinition", "<name>x" + name + "</name><dataType>nosuchtype</dataType>"));
			Assert.Equal(Code(DocServiceErrCodes.IllegalArguments), m_server.DocFault("AddComponentCustomPropertyDefinition", "<name> </name><dataType>nvarchar</dataType>"));
			m_server.Doc("DeleteComponentCustomPropertyDefinition", "<propertyDefId>" + id + "</propertyDefId>");
			// the file filter configuration starts empty
			Assert.Equal("", Text(m_server.Doc("GetFilterConfigXml", ""), "GetFilterConfigXmlResult") ?? "");
		}

		[Fact]
		public void Adding_a_file_indexes_its_properties_through_the_filter()
		{
			string folder = m_server.NewFolder("Indexed");
			string fileId = Attribute(m_server.AddFile(folder, "sized.txt", "twelve bytes"), "AddFileResult", "Id");
			// the filter's storage set: property 12 is the size; indexing made a file definition for it
			XmlNode size = m_server.Doc("GetAllPropertyDefinitions", "").SelectSingleNode(
				"//*[local-name()='PropDef'][@SetId='b725f130-47ef-101a-a5f1-02608c9eebac'][@PropId='12'][@Src='Derived']");
			Assert.NotNull(size);
			// the value as stored (GetProperties reads values back through 008's property builder, see the README)
			using (MySqlConnection connection = m_server.Connect())
				Assert.Equal("12", new MySqlCommand("SELECT Value FROM `" + m_server.VaultName.ToLowerInvariant() + "`.Property WHERE EntityId = " + fileId +
					" AND PropertyDefId = " + size.Attributes["Id"].Value, connection).ExecuteScalar());
		}
	}
}
