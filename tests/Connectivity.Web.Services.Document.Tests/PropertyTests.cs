/*
 * Checks property definitions and groups, component custom properties, component properties stored
 * from a BOM, and the values indexed when a file is added. Definitions are found in the
 * GetAllPropertyDefinitions answer by XPath with local-name(), so the lookups ignore the answer's
 * namespaces. Their Id attributes are then passed into GetProperties or the other calls. Intrinsic
 * definitions are addressed by fixed negative ids, and indexed ones by their property set and
 * property id. Two tests add a property group before reading or searching values, so that a group
 * id and a definition id can't be confused.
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
			// The failure message is the answer's start; Math.Min keeps Substring in range when
			// the answer is shorter than 3000 characters.
			Assert.True(title != null, all.OuterXml.Substring(0, System.Math.Min(3000, all.OuterXml.Length)));
			string titleId = title.Attributes["Id"].Value;
			XmlDocument renamed = m_server.Doc("SetPropertyDefinitionDisplayName", "<propertyDefinitionId>" + titleId + "</propertyDefinitionId><displayName>Document title</displayName>");
			Assert.Equal("Document title", Attribute(renamed, "SetPropertyDefinitionDisplayNameResult", "DispName"));
			// A voided definition stays listed, only with IsAct false, since the lookup below
			// reads its attribute. The unvoid puts it back before it is grouped.
			m_server.Doc("VoidPropertyDefinitions", "<propertyDefinitions><long>" + titleId + "</long></propertyDefinitions>");
			Assert.Equal("false", m_server.Doc("GetAllPropertyDefinitions", "").SelectSingleNode("//*[local-name()='PropDef'][@Id='" + titleId + "']/@IsAct").Value);
			m_server.Doc("UnvoidPropertyDefinitions", "<propertyDefinitions><long>" + titleId + "</long></propertyDefinitions>");
			// The new group has the definition found above as its only member.
			XmlDocument group = m_server.Doc("AddPropertyGroup", "<displayName>Titles</displayName><documentColumnName>Titles</documentColumnName><state>1</state><propertyDefIds><long>" + titleId + "</long></propertyDefIds>");
			// the group lists its definition; the ungrouped ones (group -1) are the others
			XmlDocument groups = m_server.Doc("GetAllPropertyGroups", "");
			// {0} takes a group id; the XPath yields the Id of every definition nested under that
			// group.
			string groupDefs = "//*[local-name()='PropGrp'][@Id='{0}']//*[local-name()='PropDef']/@Id";
			// Whole arrays are compared, so the group must hold exactly that one definition.
			Assert.Equal(new[] { titleId }, groups.SelectNodes(string.Format(groupDefs, Attribute(group, "AddPropertyGroupResult", "Id"))).Cast<XmlNode>().Select(n => n.Value).ToArray());
			List<string> ungrouped = groups.SelectNodes(string.Format(groupDefs, "-1")).Cast<XmlNode>().Select(n => n.Value).ToList();
			Assert.DoesNotContain(titleId, ungrouped);
			// The intrinsic name definition -30 is among those still outside any group.
			Assert.Contains("-30", ungrouped);

			// an operator the search does not know is refused before any query (searches: SearchTests)
			Assert.Equal(Code(DocServiceErrCodes.UnrecognizedSearchOperator), m_server.DocFault("FindFilesBySearchConditions", "<folderIds /><recurseFolders>false</recurseFolders>" +
				"<conditions><SrchCond PropDefId=\"-30\" SrchOper=\"99\" SrchTxt=\"x\" PropTyp=\"SingleProperty\" /></conditions><latestOnly>true</latestOnly><includeCheckedOutVersions>false</includeCheckedOutVersions>"));
			m_server.Doc("ReIndexProperties", "");
		}

		[Fact]
		public void A_file_size_reads_back_while_a_property_group_exists()
		{
			// a group's id is no definition's id (the first groups were numbered as File Size, Last Write, ...)
			m_server.Doc("AddPropertyGroup", "<displayName>Checkout</displayName><documentColumnName>Checkout</documentColumnName><state>1</state><propertyDefIds><long>-41</long><long>-42</long></propertyDefIds>");
			// The content string has 18 characters, the size expected back.
			string fileId = Attribute(m_server.AddFile(m_server.NewFolder("Grouped"), "grouped.txt", "eighteen bytes ok!"), "AddFileResult", "Id");
			string size = m_server.Doc("GetAllPropertyDefinitions", "").SelectSingleNode(
				"//*[local-name()='PropDef'][@SetId='b725f130-47ef-101a-a5f1-02608c9eebac'][@PropId='12']/@Id").Value;
			Assert.Equal("18", Text(m_server.Doc("GetProperties", "<fileIds><long>" + fileId + "</long></fileIds><propertyDefinitionIds><long>" + size + "</long></propertyDefinitionIds>"), "Val"));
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
			// A name of only a space faults as illegal arguments, not as a duplicate.
			Assert.Equal(Code(DocServiceErrCodes.IllegalArguments), m_server.DocFault("AddComponentCustomPropertyDefinition", "<name> </name><dataType>nvarchar</dataType>"));
			m_server.Doc("DeleteComponentCustomPropertyDefinition", "<propertyDefId>" + id + "</propertyDefId>");
			// the file filter configuration starts empty
			Assert.Equal("", Text(m_server.Doc("GetFilterConfigXml", ""), "GetFilterConfigXmlResult") ?? "");
		}

		[Fact]
		public void A_component_answers_the_properties_its_BOM_stored()
		{
			string folder = m_server.NewFolder("Bolts");
			// One component, one property and one attribute tie them together: CompAttr's CompId 1
			// and PropId 7 point at the Comp and the Prop.
			string bom = "<bom><CompArray><Comp Id=\"1\" UniqueId=\"{6F1D9C2A-0B7E-4C55-9A31-2E8D7B6C5A40}\" XRefTyp=\"Internal\" XRefId=\"-1\" Name=\"u-bolt\" CompTyp=\"Part\" BaseUOM=\"ea\" BaseQty=\"1\" BOMStruct=\"Normal\" /></CompArray>" +
				"<PropArray><Prop Id=\"7\" PropSetId=\"{32853F0F-3444-11D1-9E93-0060B03C1CA6}\" PropId=\"Part Number\" Name=\"Part Number\" DispName=\"Part No.\" Typ=\"Text\" /></PropArray>" +
				"<CompAttrArray><CompAttr Id=\"1\" CompId=\"1\" PropId=\"7\" Val=\"BLT-M8\" /></CompAttrArray></bom>";
			// The BOM is spliced into the AddFile body just before fileClassification, so it
			// travels as one more parameter of the add.
			string fileId = Attribute(m_server.Doc("AddFile", AddFileBody(folder, "u-bolt.ipt", "bolt").Replace("<fileClassification>", bom + "<fileClassification>")), "AddFileResult", "Id");
			// the unique id asked in another spelling
			XmlDocument info = m_server.Doc("GetComponentProperties", "<fileId>" + fileId + "</fileId><uniqueId>6f1d9c2a0b7e4c559a312e8d7b6c5a40</uniqueId>");
			// The request uses a unique id without braces or hyphens and in lower case, yet the
			// stored component's value comes back.
			Assert.Equal("BLT-M8", Attribute(info, "Attr", "Val"));
			Assert.Equal("Part Number", Attribute(info, "Prop", "Name"));
			Assert.Equal("Part No.", Attribute(info, "Prop", "DispName"));
			// The returned attribute points at the returned property by Id, whatever Id the server
			// gave it.
			Assert.Equal(Attribute(info, "Prop", "Id"), Attribute(info, "Attr", "PropId"));
		}

		[Fact]
		public void Adding_a_file_indexes_its_properties_through_the_filter()
		{
			string folder = m_server.NewFolder("Indexed");
			// "twelve bytes" has 12 characters, the size read back below.
			string fileId = Attribute(m_server.AddFile(folder, "sized.txt", "twelve bytes"), "AddFileResult", "Id");
			// the filter's storage set: property 12 is the size; indexing filled the definition the install made (one
			// per set and id), the one the lookup by set, id and type finds
			XmlNode size = Assert.Single(m_server.Doc("GetAllPropertyDefinitions", "").SelectNodes(
				"//*[local-name()='PropDef'][@SetId='b725f130-47ef-101a-a5f1-02608c9eebac'][@PropId='12']").Cast<XmlNode>());
			// The lookup by set, property id and bigint type must land on that same definition.
			Assert.Equal(size.Attributes["Id"].Value, Attribute(m_server.Doc("FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes",
				"<propertySetIds><string>b725f130-47ef-101a-a5f1-02608c9eebac</string></propertySetIds><propIds><string>12</string></propIds><types><string>bigint</string></types>"), "PropDef", "Id"));
			// The Src filter picks the Derived definition for property 14, read back below as a
			// date.
			string modified = m_server.Doc("GetAllPropertyDefinitions", "").SelectSingleNode(
				"//*[local-name()='PropDef'][@SetId='b725f130-47ef-101a-a5f1-02608c9eebac'][@PropId='14'][@Src='Derived']/@Id").Value;
			// read back in the definitions' types: the size a long, the write time a date, the name (intrinsic -30) text,
			// status (-45) and item link (-33) through the casts of the document product's query knowledge
			XmlDocument values = m_server.Doc("GetProperties", "<fileIds><long>" + fileId + "</long></fileIds><propertyDefinitionIds><long>" + size.Attributes["Id"].Value +
				"</long><long>" + modified + "</long><long>-30</long><long>-45</long><long>-33</long></propertyDefinitionIds>");
			XmlNode sizeValue = values.SelectSingleNode("//*[local-name()='PropInst'][@PropDefId='" + size.Attributes["Id"].Value + "']/*[local-name()='Val']");
			Assert.True(sizeValue != null, values.OuterXml);
			Assert.Equal("12", sizeValue.InnerText);
			// The xsi:type shows that each value kept its definition's type: xsd:long for the size
			// and xsd:dateTime for the other value.
			Assert.Equal("xsd:long", sizeValue.Attributes["xsi:type"].Value);
			XmlNode modifiedValue = values.SelectSingleNode("//*[local-name()='PropInst'][@PropDefId='" + modified + "']/*[local-name()='Val']");
			Assert.Equal("xsd:dateTime", modifiedValue.Attributes["xsi:type"].Value);
			// Utc mode reads the value as UTC, so the comparison does not depend on the machine's
			// time zone.
			Assert.Equal(new System.DateTime(2024, 5, 1, 10, 0, 0, System.DateTimeKind.Utc), XmlConvert.ToDateTime(modifiedValue.InnerText, XmlDateTimeSerializationMode.Utc));
			Assert.Equal("sized.txt", values.SelectSingleNode("//*[local-name()='PropInst'][@PropDefId='-30']/*[local-name()='Val']").InnerText);
			// A freshly added file reads Unknown for -45 and false for -33.
			Assert.Equal("Unknown", values.SelectSingleNode("//*[local-name()='PropInst'][@PropDefId='-45']/*[local-name()='Val']").InnerText);
			Assert.Equal("false", values.SelectSingleNode("//*[local-name()='PropInst'][@PropDefId='-33']/*[local-name()='Val']").InnerText);
		}

		[Fact]
		public void Every_version_answers_the_highest_version_number_of_its_file()
		{
			string folder = m_server.NewFolder("Versions");
			XmlDocument first = m_server.AddFile(folder, "versioned.txt", "v1");
			string v1 = Attribute(first, "AddFileResult", "Id");
			string master = Attribute(first, "AddFileResult", "MasterId");
			// Two check-ins on the master make versions 2 and 3; only version 3's Id is kept.
			m_server.NewVersion(folder, master, "v2");
			string v3 = Attribute(m_server.NewVersion(folder, master, "v3"), "CheckinFileResult", "Id");
			// intrinsic -22 (Max Iteration Number) through the document product's query knowledge
			XmlDocument values = m_server.Doc("GetProperties", "<fileIds><long>" + v1 + "</long><long>" + v3 + "</long></fileIds><propertyDefinitionIds><long>-22</long></propertyDefinitionIds>");
			// The first and the last version both answer 3, so -22 follows the whole file, not the
			// version asked.
			Assert.Equal(new[] { "3", "3" }, values.SelectNodes("//*[local-name()='PropInst'][@PropDefId='-22']/*[local-name()='Val']").Cast<XmlNode>().Select(n => n.InnerText).ToArray());
		}
	}
}
