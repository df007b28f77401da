/*
 * Tests ContentService end to end on one ContentServer per test class, which xUnit shares across
 * all the class's tests. Each test makes its own libraries, so their contents never meet. Calls go
 * through Call, which fails the test on any fault, or FaultOf, which returns the fault's code;
 * both take the library name for the header, or null for none. AddFamily builds each family from
 * two aspects sent in base64: a Properties aspect whose XML carries Name, Category and member
 * Length properties, and a geometry aspect. The tests then follow families, categories, searches
 * and tables of contents through adds, updates, deletes and derived copies.
 */
using System;
using System.Text;
using System.Xml;
using Xunit;

namespace Connectivity.Web.Services.Content.Tests
{
	// The content service over SOAP, signed in as the Administrator, on libraries made by
	// KnowledgeLibraryService.AddKnowledgeLibrary. Faults are checked by their error code
	// (CoreErrCodes: 137 IllegalInputParam, 155 IllegalNullParam, 160 BadId, 165
	// KnowledgeLibraryDoesNotExist, 193 ContentfileWrongFormatted, 106 TransactionInvalidPrincipal).
	public class ContentServiceTests : IClassFixture<ContentServer>
	{
		/// <summary>
		/// The namespace that object calls pass as strTypeNamespace and strDataNamespace when they
		/// name a family and its data.
		/// </summary>
		const string TypeNs = "urn:Connectivity.Content";
		readonly ContentServer m_server;

		public ContentServiceTests(ContentServer server)
		{
			m_server = server;
		}

		string NewLibrary(string name, out long id)
		{
			// Prefixing the fixture's system database name ties the library to this fixture; for
			// example "info" becomes that database name followed by "_info".
			string library = m_server.SystemDatabase + "_" + name;
			id = m_server.AddLibrary(library);
			return library;
		}

		/// <summary>
		/// On a fault, the assertion message carries the method name and the whole answer, so a
		/// failing step shows what the server said.
		/// </summary>
		XmlDocument Call(string library, string method, string body = "")
		{
			XmlDocument answer = m_server.Content(method, body, library);
			Assert.True(ContentServer.Fault(answer) == null, method + ": " + answer.OuterXml);
			return answer;
		}

		/// <summary>
		/// Returns null when the call succeeded, so an Assert.Equal on a code also fails on an
		/// unexpected success.
		/// </summary>
		string FaultOf(string library, string method, string body = "")
		{
			return ContentServer.Fault(m_server.Content(method, body, library));
		}

		// A query for every family (the web query needs a constraint and a return field).
		const string AnyFamily = "<query maxResults=\"0\"><constraint property=\"Name\" operator=\"LIKE\"><value>%</value></constraint><return property=\"Name\" /></query><recurse>false</recurse>";

		/// <summary>
		/// A null index leaves the Index attribute out. Aspect("Geometry", "0",
		/// "application/octet-stream") gives a FamilyAspect with AspectName Geometry, Index 0 and
		/// that format.
		/// </summary>
		static string Aspect(string name, string index, string format)
		{
			return "<FamilyAspect AspectName=\"" + name + "\"" + (index == null ? "" : " Index=\"" + index + "\"") + " Format=\"" + format + "\" />";
		}

		/// <summary>
		/// The text is encoded as UTF-8, then base64, the form aspect blobs travel in; Blob("x")
		/// yields eA== inside base64Binary.
		/// </summary>
		static string Blob(string text)
		{
			return "<base64Binary>" + Convert.ToBase64String(Encoding.UTF8.GetBytes(text)) + "</base64Binary>";
		}

		/// <summary>
		/// Each member length becomes a Property of type member, indexed by its position.
		/// Properties("Bolt", "Bolts", "10", "20") adds index 0 Length 10 and index 1 Length 20,
		/// which the member Length search later matches.
		/// </summary>
		static string Properties(string name, string category, params string[] memberLengths)
		{
			StringBuilder xml = new StringBuilder("<Properties><Property name=\"Name\" value=\"" + name + "\"/><Property name=\"Category\" value=\"" + category + "\"/>");
			for (int i = 0; i < memberLengths.Length; i++)
				xml.Append("<Property type=\"member\" index=\"" + i + "\" name=\"Length\" value=\"" + memberLengths[i] + "\"/>");
			return xml.Append("</Properties>").ToString();
		}

		// Adds a family with a Properties aspect and a geometry aspect; its revision.
		string AddFamily(string library, Guid id, string name, string category, params string[] lengths)
		{
			// The aspects and their blobs are listed in the same order: first the Properties XML,
			// then the geometry text.
			XmlDocument added = Call(library, "AddFamily", "<lang>en-US</lang><id>" + id + "</id><aspects>" +
				Aspect("Properties", null, "text/xml") + Aspect("Geometry", "0", "application/octet-stream") +
				"</aspects><aspectBlobs>" + Blob(Properties(name, category, lengths)) + Blob("geometry of " + name) + "</aspectBlobs>");
			// Later aspect adds and updates must name the current revision, so the RevisionId of
			// the new family is returned for them.
			return ((XmlElement)added.SelectSingleNode("//*[local-name()='AddFamilyResult']")).GetAttribute("RevisionId");
		}

		[Fact]
		public void Library_info_is_read_updated_and_cleared()
		{
			long id;
			string library = NewLibrary("info", out id);
			// GetLibraryId answers the library's guid, which GetLibraryInfo must then report as
			// LibraryId.
			Guid libraryId = new Guid(ContentServer.Value(Call(library, "GetLibraryId"), "GetLibraryIdResult"));
			Assert.NotEqual(Guid.Empty, libraryId);

			XmlElement info = (XmlElement)Call(library, "GetLibraryInfo").SelectSingleNode("//*[local-name()='GetLibraryInfoResult']");
			Assert.Equal(libraryId.ToString(), info.GetAttribute("LibraryId"));
			// A new library's DisplayName is the name it was added under.
			Assert.Equal(library, info.GetAttribute("DisplayName"));

			XmlElement updated = (XmlElement)Call(library, "UpdateLibraryInfo",
				"<info DisplayName=\"Fasteners\" Description=\"Bolts and nuts\" Publisher=\"Us\" Version=\"2\" />").SelectSingleNode("//*[local-name()='UpdateLibraryInfoResult']");
			// The answer of UpdateLibraryInfo already carries the new values, without a second
			// read.
			Assert.Equal("Fasteners", updated.GetAttribute("DisplayName"));
			Assert.Equal("Bolts and nuts", updated.GetAttribute("Description"));
			Assert.Equal("2", updated.GetAttribute("Version"));
			// The library's id can't change.
			Assert.Equal("137", FaultOf(library, "UpdateLibraryInfo", "<info LibraryId=\"" + Guid.NewGuid() + "\" DisplayName=\"Other\" />"));
			// No library header: no library to work on.
			Assert.Equal("106", FaultOf(null, "GetLibraryInfo"));

			// A domain and a family are added, so Clear has something to remove.
			Call(library, "AddCategoryDomain", "<domainName>Parts</domainName><hidden>false</hidden>");
			AddFamily(library, Guid.NewGuid(), "Bolt", "Bolts");
			Call(library, "Clear");
			// Value returns null when no Domain element is left in the answer.
			Assert.Null(ContentServer.Value(Call(library, "GetCategoryDomains"), "Domain"));
			// AnyFamily matches every name with "%", so a count of 0 means no family is left.
			Assert.Equal("0", ((XmlElement)Call(library, "Search2", AnyFamily)
				.SelectSingleNode("//*[local-name()='SearchResults']")).GetAttribute("count"));
			// Clear leaves the library info alone: the DisplayName set by UpdateLibraryInfo is
			// still there.
			Assert.Equal("Fasteners", ((XmlElement)Call(library, "GetLibraryInfo").SelectSingleNode("//*[local-name()='GetLibraryInfoResult']")).GetAttribute("DisplayName"));
		}

		[Fact]
		public void Families_and_their_aspects_are_added_read_updated_and_deleted()
		{
			long id;
			string library = NewLibrary("families", out id);
			Guid bolt = Guid.NewGuid(), nut = Guid.NewGuid();
			// The bolt gets two member lengths, the nut none.
			string boltRevision = AddFamily(library, bolt, "Bolt", "Bolts", "10", "20");
			AddFamily(library, nut, "Nut", "Nuts");
			string family = "<idObject>" + bolt + "</idObject><strTypeNamespace>" + TypeNs + "</strTypeNamespace><strType>Family</strType>";
			string familyByTypeName = "<idObject>" + bolt + "</idObject><strTypeNamespace>" + TypeNs + "</strTypeNamespace><strTypeName>Family</strTypeName>";
			// The family's version is the revision AddFamily returned.
			Assert.Equal(boltRevision, ContentServer.Value(Call(library, "GetObjectVersion", family), "GetObjectVersionResult"));
			// The same id again is refused.
			Assert.Equal("137", FaultOf(library, "AddFamily", "<lang>en-US</lang><id>" + bolt + "</id><aspects>" + Aspect("Geometry", null, "bin") + "</aspects><aspectBlobs>" + Blob("x") + "</aspectBlobs>"));

			// A third aspect at the current revision; the revision stays.
			Call(library, "AddFamilyAspect", "<internalName>" + bolt + "</internalName><revisionId>" + boltRevision + "</revisionId><aspect>Geometry</aspect><index>1</index><format>bin</format><data>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("second")) + "</data>");
			// With Geometry index 1 added, the bolt has Properties, Geometry 0 and Geometry 1:
			// three aspects and three blobs.
			XmlDocument all = Call(library, "GetAllFamilyAspects", "<familyId>" + bolt + "</familyId>");
			Assert.Equal(3, all.SelectNodes("//*[local-name()='GetAllFamilyAspectsResult']/*").Count);
			Assert.Equal(3, all.SelectNodes("//*[local-name()='aspectBlobs']/*").Count);
			XmlDocument one = Call(library, "GetFamilyAspect", "<familyId>" + bolt + "</familyId><aspectName>Geometry</aspectName><index>1</index>");
			// The data element holds the aspect in base64, and it decodes back to the text sent.
			Assert.Equal("second", Encoding.UTF8.GetString(Convert.FromBase64String(ContentServer.Value(one, "data"))));
			// Aspect names are listed once each, so two Geometry indexes still give just two
			// names.
			Assert.Equal(new[] { "Properties", "Geometry" }, Strings(Call(library, "GetObjectDataAspects", familyByTypeName + "<strDataNamespace>" + TypeNs + "</strDataNamespace>"), "GetObjectDataAspectsResult"));
			// Index 0 came from AddFamily and index 1 from AddFamilyAspect.
			Assert.Equal(new[] { "0", "1" }, Strings(Call(library, "GetObjectDataIndexes", familyByTypeName + "<strDataNamespace>" + TypeNs + "</strDataNamespace><strDataAspect>Geometry</strDataAspect>"), "GetObjectDataIndexesResult"));
			string geometry1 = family + "<strDataNamespace>" + TypeNs + "</strDataNamespace><strAspect>Geometry</strAspect><strIndex>1</strIndex>";
			// A missing object answers the empty guid as its version, as the deleted nut shows
			// below, so any other value means the aspect is there.
			Assert.NotEqual(Guid.Empty.ToString(), ContentServer.Value(Call(library, "GetObjectDataVersion", geometry1), "GetObjectDataVersionResult"));
			// An aspect of that name and index is there already.
			Assert.Equal("137", FaultOf(library, "AddFamilyAspect", "<internalName>" + bolt + "</internalName><revisionId>" + boltRevision + "</revisionId><aspect>Geometry</aspect><index>1</index><format>bin</format><data>AA==</data>"));

			// Update: the aspects are replaced and there is a new revision; the old one is refused.
			XmlDocument updated = Call(library, "UpdateFamily", "<lang>de-DE</lang><id>" + bolt + "</id><revisionId>" + boltRevision + "</revisionId><aspects>" +
				Aspect("Properties", null, "text/xml") + "</aspects><aspectBlobs>" + Blob(Properties("Schraube", "Bolts", "30")) + "</aspectBlobs>");
			// The new revision from the update is the one later calls must name.
			string newRevision = ((XmlElement)updated.SelectSingleNode("//*[local-name()='UpdateFamilyResult']")).GetAttribute("RevisionId");
			Assert.NotEqual(boltRevision, newRevision);
			// The update sent only a Properties aspect, so both Geometry aspects are gone and one
			// name is left.
			Assert.Single(Strings(Call(library, "GetObjectDataAspects", familyByTypeName + "<strDataNamespace>" + TypeNs + "</strDataNamespace>"), "GetObjectDataAspectsResult"));
			Assert.Equal("137", FaultOf(library, "UpdateFamily", "<lang>en-US</lang><id>" + bolt + "</id><revisionId>" + boltRevision + "</revisionId><aspects>" + Aspect("Geometry", null, "bin") + "</aspects>"));
			// A Properties aspect that is not XML.
			Assert.Equal("193", FaultOf(library, "UpdateFamily", "<lang>en-US</lang><id>" + bolt + "</id><revisionId>" + newRevision + "</revisionId><aspects>" + Aspect("Properties", null, "text/xml") + "</aspects><aspectBlobs>" + Blob("not xml") + "</aspectBlobs>"));

			// Deleting data and objects; a second delete finds nothing.
			string nutProperties = "<idObject>" + nut + "</idObject><strTypeNamespace>" + TypeNs + "</strTypeNamespace><strType>Family</strType><strDataNamespace>" + TypeNs + "</strDataNamespace><strAspect>Geometry</strAspect><strIndex>0</strIndex>";
			// Deletes the nut's Geometry aspect at index 0, the one AddFamily made; the same call
			// a second time finds nothing.
			Call(library, "DeleteObjectData", nutProperties);
			Assert.Equal("160", FaultOf(library, "DeleteObjectData", nutProperties));
			// DeleteObject takes only the object's id, without any type namespace.
			Call(library, "DeleteObject", "<idObject>" + nut + "</idObject>");
			// After the delete, the version lookup answers the empty guid rather than a fault.
			Assert.Equal(Guid.Empty.ToString(), ContentServer.Value(Call(library, "GetObjectVersion", "<idObject>" + nut + "</idObject><strTypeNamespace>" + TypeNs + "</strTypeNamespace><strType>Family</strType>"), "GetObjectVersionResult"));
			Assert.Equal("160", FaultOf(library, "DeleteObject", "<idObject>" + nut + "</idObject>"));
			// Aspect reads on the deleted family fail with the same bad-id code as the second
			// delete.
			Assert.Equal("160", FaultOf(library, "GetAllFamilyAspects", "<familyId>" + nut + "</familyId>"));
		}

		[Fact]
		public void Search_finds_families_by_their_properties_and_categories()
		{
			long id;
			string library = NewLibrary("search", out id);
			// The domain must exist before categories can be added to it.
			Call(library, "AddCategoryDomain", "<domainName>Parts</domainName><hidden>false</hidden>");
			// Fasteners is a top-level category (parent Guid.Empty) with Bolts and Nuts beneath
			// it. The bolt and nut therefore sit below Fasteners, and the washer sits directly in
			// it.
			Call(library, "AddCategory", "<domainName>Parts</domainName><wsCat Name=\"Fasteners\"><SubCategories><Category Name=\"Bolts\" /><Category Name=\"Nuts\" /></SubCategories></wsCat><parentCatName>" + Guid.Empty + "</parentCatName>");
			Guid bolt = Guid.NewGuid(), nut = Guid.NewGuid(), washer = Guid.NewGuid();
			AddFamily(library, bolt, "Hex bolt", "Bolts", "10", "20");
			AddFamily(library, nut, "Hex nut", "Nuts", "5");
			AddFamily(library, washer, "Washer", "Fasteners", "2");

			// Members longer than 8 with their lengths returned.
			XmlDocument found = Call(library, "Search2", "<query maxResults=\"10\"><constraint property=\"Length\" type=\"member\" operator=\"GT\"><value>8</value></constraint><return property=\"Length\" propertyAlias=\"L\" /></query><recurse>false</recurse>");
			// Only the bolt has a member longer than 8 (10 and 20); the nut's 5 and the washer's 2
			// do not qualify.
			XmlNodeList families = found.SelectNodes("//*[local-name()='Family']");
			Assert.Equal(1, families.Count);
			Assert.Equal(bolt.ToString(), ((XmlElement)families[0]).GetAttribute("FamilyId"));
			// Both of the bolt's members match, so its Family element carries two Property
			// elements under the alias L.
			Assert.Equal(2, families[0].SelectNodes("*[local-name()='Property'][@name='L']").Count);

			// A category: only its own families, or with recurse those of its subcategories too.
			string fasteners = "<query maxResults=\"0\"><constraint property=\"Category\"><value>Fasteners</value></constraint><return property=\"Name\" /></query>";
			// Without recurse, only the washer, filed directly under Fasteners, is found. With
			// recurse, the bolt and nut from Bolts and Nuts are found as well, three in all.
			Assert.Equal(1, Call(library, "Search2", fasteners + "<recurse>false</recurse>").SelectNodes("//*[local-name()='Family']").Count);
			Assert.Equal(3, Call(library, "Search2", fasteners + "<recurse>true</recurse>").SelectNodes("//*[local-name()='Family']").Count);
			// maxResults 2 caps the three families at two, while the 0 used elsewhere returns all
			// of them.
			Assert.Equal(2, Call(library, "Search2", "<query maxResults=\"2\"><constraint property=\"Name\" operator=\"LIKE\"><value>%</value></constraint><return property=\"Name\" /></query><recurse>false</recurse>").SelectNodes("//*[local-name()='Family']").Count);
			// No return field: the families alone.
			Assert.Equal(2, Call(library, "Search2", "<query maxResults=\"0\"><constraint property=\"Category\" operator=\"IN\"><value>Bolts</value><value>Nuts</value></constraint></query><recurse>false</recurse>").SelectNodes("//*[local-name()='Family']").Count);

			// The same as XML: a ContentQuery element.
			XmlDocument xml = Call(library, "Search", "<searchXML><ContentQuery maxResults=\"0\" recurse=\"true\" xmlns=\"\"><constraint property=\"Category\" operator=\"IN\"><value>Bolts</value><value>Nuts</value></constraint></ContentQuery></searchXML>");
			// Here recurse is an attribute of ContentQuery. Bolts and Nuts have no subcategories,
			// so the count stays two either way.
			Assert.Equal(2, xml.SelectNodes("//*[local-name()='Family']").Count);
			// maxResults must be a number; a search without a query is refused.
			Assert.Equal("137", FaultOf(library, "Search", "<searchXML><ContentQuery maxResults=\"many\" xmlns=\"\" /></searchXML>"));
			// Search needs a ContentQuery root element; any other root is refused.
			Assert.Equal("137", FaultOf(library, "Search", "<searchXML><Other xmlns=\"\" /></searchXML>"));
		}

		[Fact]
		public void Category_domains_categories_icons_and_parameters()
		{
			long id;
			string library = NewLibrary("categories", out id);
			// For the library's first domain, AddCategoryDomain answers 1.
			Assert.Equal("1", ContentServer.Value(Call(library, "AddCategoryDomain", "<domainName>Parts</domainName><hidden>false</hidden>"), "AddCategoryDomainResult"));
			Call(library, "AddCategoryDomain", "<domainName>Internal</domainName><hidden>true</hidden>");
			// A domain name can be used only once within a library.
			Assert.Equal("137", FaultOf(library, "AddCategoryDomain", "<domainName>Parts</domainName><hidden>false</hidden>"));
			XmlNodeList domains = Call(library, "GetCategoryDomains").SelectNodes("//*[local-name()='Domain']");
			Assert.Equal(2, domains.Count);
			// Domains come back in the order they were added, so the second is the hidden Internal
			// one.
			Assert.Equal("true", ((XmlElement)domains[1]).GetAttribute("Hidden"));

			Guid fasteners = Guid.NewGuid(), bolts = Guid.NewGuid(), diameter = Guid.NewGuid();
			// The version is read before the adds so that the change after them can be checked.
			string version0 = ContentServer.Value(Call(library, "GetCategoriesVersion", "<strDomain>Parts</strDomain>"), "GetCategoriesVersionResult");
			// Fasteners carries a German display name and a Diameter parameter, which holds a Unit
			// attribute and a nested Tolerance parameter.
			Call(library, "AddCategory", "<domainName>Parts</domainName><wsCat InternalName=\"" + fasteners + "\" Name=\"Fasteners\"><DisplayNames><LocalizedName LanguageId=\"de\" Name=\"Befestiger\" /></DisplayNames>" +
				"<Parameters><CategoryParameter InternalName=\"" + diameter + "\" DisplayName=\"Diameter\" UnitType=\"mm\"><Attributes><CategoryAttribute Name=\"Unit\" Value=\"mm\" /></Attributes>" +
				"<CategoryParameter DisplayName=\"Tolerance\" /></CategoryParameter></Parameters></wsCat><parentCatName>" + Guid.Empty + "</parentCatName>");
			// AddCategories places both under Fasteners through ParentInternalName; Pins gets no
			// internal name from the request.
			Call(library, "AddCategories", "<domainName>Parts</domainName><wsCats><Category InternalName=\"" + bolts + "\" ParentInternalName=\"" + fasteners + "\" Name=\"Bolts\" /><Category Name=\"Pins\" ParentInternalName=\"" + fasteners + "\" /></wsCats>");
			Assert.NotEqual(version0, ContentServer.Value(Call(library, "GetCategoriesVersion", "<strDomain>Parts</strDomain>"), "GetCategoriesVersionResult"));
			// A name already in the domain, a parent that is not there.
			Assert.Equal("137", FaultOf(library, "AddCategory", "<domainName>Parts</domainName><wsCat Name=\"Bolts\" /><parentCatName>" + Guid.Empty + "</parentCatName>"));
			Assert.Equal("160", FaultOf(library, "AddCategory", "<domainName>Parts</domainName><wsCat Name=\"Rivets\" /><parentCatName>" + Guid.NewGuid() + "</parentCatName>"));

			// A de-AT request receives the name stored for de.
			XmlElement category = (XmlElement)Call(library, "GetCategory", "<domainName>Parts</domainName><categoryName>Fasteners</categoryName><strLanguage>de-AT</strLanguage><getParams>true</getParams><getSubcats>true</getSubcats><getAttributes>true</getAttributes>")
				.SelectSingleNode("//*[local-name()='GetCategoryResult']");
			Assert.Equal("Befestiger", category.GetAttribute("DisplayName"));
			// Bolts and Pins are the two subcategories.
			Assert.Equal(2, category.SelectNodes("*[local-name()='SubCategories']/*").Count);
			XmlElement parameter = (XmlElement)category.SelectSingleNode("*[local-name()='Parameters']/*");
			Assert.Equal("Diameter", parameter.GetAttribute("DisplayName"));
			// The parameter's display name is given an id of its own.
			Assert.NotEqual("", parameter.GetAttribute("DisplayNameId"));
			// The nested Tolerance parameter comes back inside Diameter.
			Assert.Equal(1, parameter.SelectNodes("*[local-name()='CategoryParameter']").Count);
			// Rivets was refused above, so no such category exists and no result element comes
			// back.
			Assert.Null(ContentServer.Value(Call(library, "GetCategory", "<domainName>Parts</domainName><categoryName>Rivets</categoryName><strLanguage>en</strLanguage><getParams>false</getParams><getSubcats>false</getSubcats><getAttributes>false</getAttributes>"), "GetCategoryResult"));
			// Only Fasteners is listed: the Parts domain holds three categories, and only
			// Fasteners has no parent.
			Assert.Single(Call(library, "GetCategories", "<strDomain>Parts</strDomain><strLanguage>en</strLanguage>").SelectNodes("//*[local-name()='GetCategoriesResult']/*"));

			// Icons (base64), names and attributes; an icon that is not base64 is refused.
			Call(library, "UpdateCategory", "<domainName>Parts</domainName><internalName>" + bolts + "</internalName><displayNames><LocalizedName LanguageId=\"en\" Name=\"Bolts and screws\" /></displayNames><icon>AQID</icon><attributes><CategoryAttribute Name=\"Standard\" Value=\"ISO\" /></attributes>");
			// An update may carry only an icon; the names and attributes of Fasteners are not
			// sent.
			Call(library, "UpdateCategory", "<domainName>Parts</domainName><internalName>" + fasteners + "</internalName><icon>BAU=</icon>");
			Assert.Equal("137", FaultOf(library, "UpdateCategory", "<domainName>Parts</domainName><internalName>" + bolts + "</internalName><icon>not an icon!</icon>"));
			// The third guid names no category, so only the two icons that were set come back.
			XmlNodeList icons = Call(library, "FindCategoryIcons", "<categoryIds><guid>" + bolts + "</guid><guid>" + fasteners + "</guid><guid>" + Guid.NewGuid() + "</guid></categoryIds>").SelectNodes("//*[local-name()='CategoryIcon']");
			Assert.Equal(2, icons.Count);
			// Reading Bolts back shows the English name and the attribute set by the first update.
			XmlElement boltsCategory = (XmlElement)Call(library, "GetCategory", "<domainName>Parts</domainName><categoryName>Bolts</categoryName><strLanguage>en</strLanguage><getParams>false</getParams><getSubcats>false</getSubcats><getAttributes>true</getAttributes>").SelectSingleNode("//*[local-name()='GetCategoryResult']");
			Assert.Equal("Bolts and screws", boltsCategory.GetAttribute("DisplayName"));
			Assert.Equal("ISO", ((XmlElement)boltsCategory.SelectSingleNode("*[local-name()='Attributes']/*")).GetAttribute("Value"));

			// Parameters: one inheriting the parent's, one naming no parent parameter; delete.
			Guid length = Guid.NewGuid();
			// Length names the parent's Diameter as its base parameter.
			Call(library, "AddCategoryParameter", "<domainName>Parts</domainName><internalName>" + bolts + "</internalName><param InternalName=\"" + length + "\" DisplayName=\"Length\" BaseParamName=\"" + diameter + "\" />");
			Assert.Equal("160", FaultOf(library, "AddCategoryParameter", "<domainName>Parts</domainName><internalName>" + bolts + "</internalName><param DisplayName=\"Pitch\" BaseParamName=\"" + Guid.NewGuid() + "\" />"));
			// The internal name of Length is already taken in Bolts, so adding it again gives 137.
			Assert.Equal("137", FaultOf(library, "AddCategoryParameter", "<domainName>Parts</domainName><internalName>" + bolts + "</internalName><param InternalName=\"" + length + "\" DisplayName=\"Again\" />"));
			Call(library, "DeleteCategoryParameter", "<domainName>Parts</domainName><internalName>" + bolts + "</internalName><paramInternalName>" + length + "</paramInternalName>");
			// A parameter that was deleted cannot be deleted again: bad id.
			Assert.Equal("160", FaultOf(library, "DeleteCategoryParameter", "<domainName>Parts</domainName><internalName>" + bolts + "</internalName><paramInternalName>" + length + "</paramInternalName>"));

			// Deleting a category takes its subcategories.
			Call(library, "DeleteCategory", "<domainName>Parts</domainName><categoryName>Fasteners</categoryName>");
			Assert.Null(ContentServer.Value(Call(library, "GetCategory", "<domainName>Parts</domainName><categoryName>Bolts</categoryName><strLanguage>en</strLanguage><getParams>false</getParams><getSubcats>false</getSubcats><getAttributes>false</getAttributes>"), "GetCategoryResult"));
			// A second delete of Fasteners finds nothing. An unknown domain gives 137, while an
			// unknown category gives 160.
			Assert.Equal("160", FaultOf(library, "DeleteCategory", "<domainName>Parts</domainName><categoryName>Fasteners</categoryName>"));
			Assert.Equal("137", FaultOf(library, "GetCategories", "<strDomain>Nowhere</strDomain><strLanguage>en</strLanguage>"));
		}

		[Fact]
		public void Tables_of_contents_and_updates_of_derived_families()
		{
			long sourceId, targetId;
			string source = NewLibrary("source", out sourceId);
			string target = NewLibrary("target", out targetId);
			// Both libraries get the same Parts, Fasteners and Bolts tree, which the merge at the
			// end folds into one.
			foreach (string library in new[] { source, target })
			{
				Call(library, "AddCategoryDomain", "<domainName>Parts</domainName><hidden>false</hidden>");
				Call(library, "AddCategory", "<domainName>Parts</domainName><wsCat Name=\"Fasteners\"><SubCategories><Category Name=\"Bolts\" /></SubCategories></wsCat><parentCatName>" + Guid.Empty + "</parentCatName>");
			}
			Guid bolt = Guid.NewGuid(), nut = Guid.NewGuid();
			// The version is taken before any family exists, to compare after the adds.
			string version0 = ContentServer.Value(Call(source, "GetTableOfContentsVersion"), "GetTableOfContentsVersionResult");
			string boltRevision = AddFamily(source, bolt, "Bolt", "Bolts");
			AddFamily(source, nut, "Nut", "Fasteners");
			Assert.NotEqual(version0, ContentServer.Value(Call(source, "GetTableOfContentsVersion"), "GetTableOfContentsVersionResult"));

			// TableOfContents nests domains and categories by Name. Fasteners counts the nut filed
			// in it and the bolt in its Bolts subcategory, making 2.
			XmlNode toc = Call(source, "GetTableOfContents", "<lang>en</lang>").SelectSingleNode("//*[local-name()='TableOfContents']");
			XmlElement fastenersEntry = (XmlElement)toc.SelectSingleNode("*[@Name='Parts']/*[@Name='Fasteners']");
			Assert.Equal("2", fastenersEntry.GetAttribute("FamilyCount"));
			// GetTableOfContents2 lists the families themselves under their categories.
			XmlElement toc2 = (XmlElement)Call(source, "GetTableOfContents2", "<lang>en</lang>").SelectSingleNode("//*[local-name()='GetTableOfContents2Result']");
			Assert.Equal(bolt.ToString(), ((XmlElement)toc2.SelectSingleNode("//*[@Name='Bolts']/*[local-name()='Family']")).GetAttribute("FamilyId"));

			// A family derived from the source; not dirty until the source changes.
			Call(target, "AddDerivedFamily", "<libraryId>" + sourceId + "</libraryId><familyId>" + bolt + "</familyId>");
			// The derived copy matches its source, so nothing needs updating yet.
			Assert.Equal("false", ContentServer.Value(Call(target, "NeedsUpdate"), "NeedsUpdateResult"));
			// An unknown source library id gives 165; an unknown family in a known library gives
			// 160.
			Assert.Equal("165", FaultOf(target, "AddDerivedFamily", "<libraryId>999999</libraryId><familyId>" + nut + "</familyId>"));
			Assert.Equal("160", FaultOf(target, "AddDerivedFamily", "<libraryId>" + sourceId + "</libraryId><familyId>" + Guid.NewGuid() + "</familyId>"));

			// Updating the source family at its current revision marks the target's derived copy
			// as dirty.
			Call(source, "UpdateFamily", "<lang>en</lang><id>" + bolt + "</id><revisionId>" + boltRevision + "</revisionId><aspects>" + Aspect("Properties", null, "text/xml") + "</aspects><aspectBlobs>" + Blob(Properties("Long bolt", "Bolts")) + "</aspectBlobs>");
			Assert.Equal("true", ContentServer.Value(Call(target, "NeedsUpdate"), "NeedsUpdateResult"));
			XmlNodeList dirty = Call(target, "GetAllDirtyFamilies").SelectNodes("//*[local-name()='Family']");
			Assert.Equal(1, dirty.Count);
			Assert.Equal(bolt.ToString(), ((XmlElement)dirty[0]).GetAttribute("FamilyId"));
			// CompleteUpdate brings the target's copy up to date: it is no longer dirty and
			// carries the source's new name.
			Call(target, "CompleteUpdate");
			Assert.Equal("false", ContentServer.Value(Call(target, "NeedsUpdate"), "NeedsUpdateResult"));
			Assert.Equal("Long bolt", ((XmlElement)Call(target, "Search2", AnyFamily).SelectSingleNode("//*[local-name()='Family']")).GetAttribute("Name"));

			// Both libraries merged: one Parts domain, the families of both.
			XmlElement merged = (XmlElement)Call(null, "GetMergedTableOfContents", "<lang>en</lang><libraryIds><long>" + sourceId + "</long><long>" + targetId + "</long></libraryIds>").SelectSingleNode("//*[local-name()='GetMergedTableOfContentsResult']");
			Assert.Single(merged.SelectNodes("*[@Name='Parts']"));
			// Fasteners counts the source's two families and the target's derived bolt: 3.
			Assert.Equal("3", ((XmlElement)merged.SelectSingleNode("*[@Name='Parts']/*[@Name='Fasteners']")).GetAttribute("FamilyCount"));
			// An unknown id in the list fails the whole merge with 165.
			Assert.Equal("165", FaultOf(null, "GetMergedTableOfContents", "<lang>en</lang><libraryIds><long>999999</long></libraryIds>"));
		}

		/// <summary>
		/// Returns the inner texts of the result element's children in document order; when the
		/// result element is absent, the array is empty.
		/// </summary>
		static string[] Strings(XmlDocument answer, string result)
		{
			XmlNodeList nodes = answer.SelectNodes("//*[local-name()='" + result + "']/*");
			string[] values = new string[nodes.Count];
			for (int i = 0; i < values.Length; i++)
				values[i] = nodes[i].InnerText;
			return values;
		}
	}
}
