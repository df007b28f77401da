/*
 * Serves a knowledge library's content through service calls. Each public method checks its input,
 * reads or writes rows through ContentStore, and calls ContentStore.ContentChanged after every
 * write. Category edits also give their domain a new version id first, through CategoriesChanged.
 * A family is stored as one object row plus one data row per aspect, and the properties parsed
 * from a "Properties" aspect are stored beside them. Every family write replaces the object's
 * VersionId with a new Guid, and later writes must present the current one. Derived families keep
 * their source library and revision, and the update calls reopen the source library in its own
 * transaction to find stale copies and refresh them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Content.DataAccess;
using Connectivity.Content.Objects;

namespace Connectivity.Content.Services
{
	/// <summary>
	/// The content of a knowledge library: library information, families and their aspects,
	/// search, category domains with their categories and parameters, the table of contents, and
	/// families derived from other libraries. Each call works on the library database the caller's
	/// knowledge library header names (GetMergedTableOfContents: on the libraries it is given).
	/// A family is an object of type FamilyTypeNamespace/FamilyTypeName whose aspects are data of
	/// FamilyDataNamespace; its aspect "Properties" (XML: Property elements with name, value and
	/// optionally type="member" and index) holds the properties searched in and filed by: "Name",
	/// and "Category" (the name of a category of any domain).
	/// </summary>
	[Service]
	public class ContentService : ContextBoundObject
	{
		/// <summary>
		/// FindObject compares both this namespace and the type name with ordinal string equality,
		/// so GetFamily only sees objects stored under exactly this pair.
		/// </summary>
		public const string FamilyTypeNamespace = "urn:Connectivity.Content";
		public const string FamilyTypeName = "Family";
		public const string FamilyDataNamespace = "urn:Connectivity.Content";
		public const string PropertiesAspect = "Properties";
		public const string NameProperty = "Name";
		public const string CategoryProperty = "Category";

		/// <summary>
		/// Every parsed property gets one of these two kinds. A Property element whose type
		/// attribute is exactly "member" becomes MEMBER_KIND, and any other value or no attribute
		/// becomes FAMILY_KIND. FamilyName only looks at family-kind properties.
		/// </summary>
		private const string FAMILY_KIND = "family";
		private const string MEMBER_KIND = "member";
		/// <summary>
		/// These are the knowledge options that hold the library info. UpdateLibraryInfo writes
		/// them through SetOption, and ReadLibraryInfo reads them back.
		/// </summary>
		private const string NAME_OPTION = "ContentLibraryName";
		private const string DESCRIPTION_OPTION = "ContentLibraryDescription";
		private const string PUBLISHER_OPTION = "ContentLibraryPublisher";
		private const string VERSION_OPTION = "ContentLibraryVersion";
		/// <summary>
		/// Holds the library's id as Guid text. LibraryGuid parses it, and a missing option gives
		/// Guid.Empty.
		/// </summary>
		private const string LIBRARY_ID_OPTION = "_LibraryId";

		public ContentService()
		{
		}

		#region Library

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public Guid GetLibraryId()
		{
			return LibraryGuid();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public LibraryInfo GetLibraryInfo()
		{
			return ReadLibraryInfo();
		}

		/// <summary>
		/// Sets the display name, description, publisher and version given (null leaves one as it
		/// is); the library's id can't change.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.LibraryInfoUpdate)]
		public LibraryInfo UpdateLibraryInfo(LibraryInfo info)
		{
			if (info == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			// An empty LibraryId means the caller doesn't care about the id. Any other value must
			// equal the stored id, so this call can't be used to change it.
			if (info.LibraryId != Guid.Empty && info.LibraryId != LibraryGuid())
				throw new CoreException(CoreErrCodes.IllegalInputParam, "LibraryId");

			// SetOption skips null values, so a field left null keeps its stored text. An empty
			// string, however, is written as it is.
			SetOption(NAME_OPTION, info.DisplayName);
			SetOption(DESCRIPTION_OPTION, info.Description);
			SetOption(PUBLISHER_OPTION, info.Publisher);
			SetOption(VERSION_OPTION, info.Version);
			// The info is read back from the options rather than echoing the argument, so the
			// result also carries the unchanged fields and LastUpdated.
			return ReadLibraryInfo();
		}

		/// <summary>
		/// Removes all content of the library: families, domains, categories.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentClear)]
		public void Clear()
		{
			// As with every write in this class, the change is signalled through ContentChanged
			// after the store has been modified.
			ContentStore.Clear();
			ContentStore.ContentChanged();
		}

		#endregion

		#region Families

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentPublish)]
		public Family AddFamily(string lang, Guid id, FamilyAspect[] aspects)
		{
			// The caller chooses the family id. An empty Guid is refused, and so is an id already
			// used by any object of any type.
			if (id == Guid.Empty)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			// Aspects are validated before any lookup or write, so a bad list leaves the library
			// untouched.
			CheckAspects(aspects);
			if (ContentStore.GetObject(id) != null)
				throw new CoreException(CoreErrCodes.IllegalInputParam, id.ToString());

			ContentStore.ObjectRow row = new ContentStore.ObjectRow();
			row.ObjectId = id;
			row.TypeNamespace = FamilyTypeNamespace;
			row.TypeName = FamilyTypeName;
			// Every new object gets a fresh revision id, which callers must pass back to
			// UpdateFamily and AddFamilyAspect.
			row.VersionId = Guid.NewGuid();
			row.Lang = lang;
			// The name column comes from the family-kind "Name" property of a Properties aspect,
			// or is null when there is none. Properties XML that can't be parsed throws here,
			// before the object row is added.
			row.Name = FamilyName(aspects);
			ContentStore.AddObject(row);
			// The aspects are written after the object row, so their data and properties belong to
			// an id that now exists.
			WriteAspects(id, aspects);

			ContentStore.ContentChanged();
			return new Family(id, row.VersionId);
		}

		/// <summary>
		/// Copies a family of another library into this one; it remembers where it came from and at
		/// which revision (see GetAllDirtyFamilies).
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentPublish)]
		public Family AddDerivedFamily(long libraryId, Guid familyId)
		{
			// FindLibrary throws for an unknown library id. The caller's own library is refused as
			// a source, compared by database name ignoring case, because the copy keeps the
			// source's id and would clash with it.
			KnowledgeLibrary source = FindLibrary(libraryId);
			if (String.Compare(source.DatabaseName, SystemPrincipal.CurrentPrincipal.KnowledgeLibrary, true, CultureInfo.InvariantCulture) == 0)
				throw new CoreException(CoreErrCodes.IllegalInputParam, libraryId.ToString(CultureInfo.InvariantCulture));
			// The copy keeps the source family's id, so that id must be free here.
			// FindDirtyFamilies later looks up the same id in the source library.
			if (ContentStore.GetObject(familyId) != null)
				throw new CoreException(CoreErrCodes.IllegalInputParam, familyId.ToString());

			ContentStore.ObjectRow sourceFamily;
			// The source row and its aspect data are read inside a transaction on the source
			// library, and sourceFamily is null when the id isn't there. The source row's type
			// isn't checked, so any object with that id is copied.
			FamilyAspect[] aspects = ReadSourceFamily(source, familyId, out sourceFamily);
			if (sourceFamily == null)
				throw new CoreException(CoreErrCodes.BadId, familyId.ToString());

			ContentStore.ObjectRow row = new ContentStore.ObjectRow();
			row.ObjectId = familyId;
			row.TypeNamespace = sourceFamily.TypeNamespace;
			row.TypeName = sourceFamily.TypeName;
			row.VersionId = Guid.NewGuid();
			row.Lang = sourceFamily.Lang;
			row.Name = sourceFamily.Name;
			// These two fields record where the copy came from and at which revision.
			// FindDirtyFamilies compares SourceVersionId with the source's current VersionId.
			row.SourceLibraryId = libraryId;
			row.SourceVersionId = sourceFamily.VersionId;
			ContentStore.AddObject(row);
			// Properties are parsed again from the copied data, so a source Properties aspect that
			// isn't well-formed XML makes the copy fail.
			WriteAspects(familyId, aspects);

			ContentStore.ContentChanged();
			return new Family(familyId, row.VersionId);
		}

		/// <summary>
		/// Replaces the aspects of the family's current revision (revisionId) and makes a new
		/// revision; a revision that is not the current one is refused.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentPublish)]
		public Family UpdateFamily(string lang, Guid id, Guid revisionId, FamilyAspect[] aspects)
		{
			// The new aspects are checked and the revision matched before anything is deleted, so
			// a refused call leaves the family as it was.
			CheckAspects(aspects);
			ContentStore.ObjectRow family = CurrentFamily(id, revisionId);

			// The family's stored data is cleared with no namespace, aspect or index filter, and
			// then the new aspects are written, so an aspect missing from the new list does not
			// survive.
			ContentStore.DeleteData(id, null, null, null);
			WriteAspects(id, aspects);
			Guid revision = Guid.NewGuid();
			// A new revision id replaces the one the caller passed, so a second update with the
			// old id is refused by CurrentFamily. Guid.Empty fills the slot that CompleteUpdate
			// fills with the source's VersionId.
			ContentStore.UpdateObject(id, revision, lang, FamilyName(aspects), Guid.Empty);

			ContentStore.ContentChanged();
			return new Family(id, revision);
		}

		/// <summary>
		/// Adds an aspect to the family's current revision (revisionId); an aspect of that name and
		/// index that is already there is refused.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentPublish)]
		public void AddFamilyAspect(Guid internalName, Guid revisionId, string aspect, string index, string format, byte[] data)
		{
			// An aspect needs a name. The index may be null, and it is then looked up as an empty
			// string.
			if (aspect == null || aspect.Length == 0)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			// This only checks that the family exists at that revision. Unlike UpdateFamily, this
			// call does not renew the object's VersionId afterwards.
			CurrentFamily(internalName, revisionId);
			// For example, with aspect "Geometry" and a null index, an existing ("Geometry", "")
			// row makes this throw, while the same aspect with index "2" is still allowed.
			if (ContentStore.GetData(internalName, FamilyDataNamespace, aspect, index == null ? string.Empty : index).Count != 0)
				throw new CoreException(CoreErrCodes.IllegalInputParam, aspect);

			FamilyAspect added = new FamilyAspect(aspect, index, format, data);
			// For a Properties aspect, the properties parsed from the new data are stored before
			// the data itself, so malformed XML throws before anything is written.
			// SetFamilyProperties is given only this aspect's properties.
			if (aspect == PropertiesAspect)
			{
				ContentStore.SetFamilyProperties(internalName, ReadProperties(added));
			}
			// Each data row gets its own new version Guid, which GetObjectDataVersion reports.
			ContentStore.SetData(internalName, FamilyDataNamespace, aspect, index, format, Guid.NewGuid(), data);
			ContentStore.ContentChanged();
		}

		/// <summary>
		/// The version of an object of the given type; Guid.Empty when there is no such object.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public Guid GetObjectVersion(Guid idObject, string strTypeNamespace, string strType)
		{
			// Both the type and the id must match. An object of another type under that id gives
			// Guid.Empty.
			ContentStore.ObjectRow row = FindObject(idObject, strTypeNamespace, strType);
			return row == null ? Guid.Empty : row.VersionId;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public FamilyAspect GetFamilyAspect(Guid familyId, string aspectName, string index)
		{
			// Used only for its check: it throws BadId when the id is not a family.
			GetFamily(familyId);
			// A null index means the aspect stored with an empty index. When several rows match,
			// only the first is returned.
			List<ContentStore.DataRow> rows = ContentStore.GetData(familyId, FamilyDataNamespace, aspectName, index == null ? string.Empty : index);
			if (rows.Count == 0)
				throw new CoreException(CoreErrCodes.BadId, aspectName);
			return new FamilyAspect(rows[0].Aspect, rows[0].Index, rows[0].Format, rows[0].Data);
		}

		/// <summary>
		/// The version of one data item of an object; Guid.Empty when there is none.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public Guid GetObjectDataVersion(Guid idObject, string strTypeNamespace, string strType, string strDataNamespace, string strAspect, string strIndex)
		{
			if (FindObject(idObject, strTypeNamespace, strType) == null)
				return Guid.Empty;
			// The same null-to-empty index rule applies here. The data namespace is the caller's
			// and need not be FamilyDataNamespace.
			List<ContentStore.DataRow> rows = ContentStore.GetData(idObject, strDataNamespace, strAspect, strIndex == null ? string.Empty : strIndex);
			return rows.Count == 0 ? Guid.Empty : rows[0].VersionId;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public string[] GetObjectDataAspects(Guid idObject, string strTypeNamespace, string strTypeName, string strDataNamespace)
		{
			List<string> aspects = new List<string>();
			if (FindObject(idObject, strTypeNamespace, strTypeName) != null)
			{
				// There is one row per aspect and index pair, so an aspect stored under several
				// indexes is listed once, in the order it was first seen.
				foreach (ContentStore.DataRow row in ContentStore.GetData(idObject, strDataNamespace, null, null))
				{
					if (!aspects.Contains(row.Aspect))
						aspects.Add(row.Aspect);
				}
			}
			return aspects.ToArray();
		}

		/// <summary>
		/// The indexes of an aspect of an object ("" for the aspect without an index).
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public string[] GetObjectDataIndexes(Guid idObject, string strTypeNamespace, string strTypeName, string strDataNamespace, string strDataAspect)
		{
			List<string> indexes = new List<string>();
			if (FindObject(idObject, strTypeNamespace, strTypeName) != null)
			{
				// A null index filter takes the rows of every index. A stored null index is
				// reported as an empty string, matching how the lookups treat a null index.
				foreach (ContentStore.DataRow row in ContentStore.GetData(idObject, strDataNamespace, strDataAspect, null))
					indexes.Add(row.Index == null ? string.Empty : row.Index);
			}
			return indexes.ToArray();
		}

		/// <summary>
		/// Every aspect of the family with its data, in the order they were added.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public ArrayList GetAllFamilyAspects(Guid familyId)
		{
			// An unknown or non-family id throws BadId rather than giving an empty list.
			GetFamily(familyId);
			ArrayList aspects = new ArrayList();
			foreach (ContentStore.DataRow row in ContentStore.GetData(familyId, FamilyDataNamespace, null, null))
				aspects.Add(new FamilyAspect(row.Aspect, row.Index, row.Format, row.Data));
			return aspects;
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentPublish)]
		public void DeleteObject(Guid idObject)
		{
			// This only checks that an object with this id exists, of any type.
			if (ContentStore.GetObject(idObject) == null)
				throw new CoreException(CoreErrCodes.BadId, idObject.ToString());
			ContentStore.DeleteObject(idObject);
			ContentStore.ContentChanged();
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentPublish)]
		public void DeleteObjectData(Guid idObject, string strTypeNamespace, string strType, string strDataNamespace, string strAspect, string strIndex)
		{
			if (FindObject(idObject, strTypeNamespace, strType) == null)
				throw new CoreException(CoreErrCodes.BadId, idObject.ToString());
			// A null index addresses the aspect stored without an index, as in the other data
			// calls. A missing row is BadId rather than a silent no-op.
			string index = strIndex == null ? string.Empty : strIndex;
			if (ContentStore.GetData(idObject, strDataNamespace, strAspect, index).Count == 0)
				throw new CoreException(CoreErrCodes.BadId, strAspect);
			ContentStore.DeleteData(idObject, strDataNamespace, strAspect, index);
			// Removing the Properties data of the family namespace also clears the stored
			// properties, so search no longer finds the family by them.
			if (strAspect == PropertiesAspect && strDataNamespace == FamilyDataNamespace)
				ContentStore.SetFamilyProperties(idObject, new List<ContentStore.PropertyRow>());
			ContentStore.ContentChanged();
		}

		#endregion

		#region Search

		/// <summary>
		/// Search2 with the query given as XML: a ContentQuery element (as Search2's query is
		/// serialized), attribute recurse="true" to look in child categories.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public XmlNode Search(XmlNode searchXML)
		{
			// Accepts a document, a ContentQuery element, or any element that contains one at any
			// depth. Anything else is IllegalInputParam.
			XmlElement element = QueryElement(searchXML);
			if (element == null)
				throw new CoreException(CoreErrCodes.IllegalInputParam, "searchXML");
			ContentQuery query;
			try
			{
				// The root name is fixed, but its namespace is taken from the element, so a
				// ContentQuery in any namespace deserializes.
				XmlRootAttribute root = new XmlRootAttribute("ContentQuery");
				root.Namespace = element.NamespaceURI;
				query = (ContentQuery)new XmlSerializer(typeof(ContentQuery), root).Deserialize(new XmlNodeReader(element));
			}
			catch (InvalidOperationException e)
			{
				// XmlSerializer reports bad input as InvalidOperationException. It is wrapped so
				// that callers see IllegalInputParam, with the original as the inner exception.
				throw new CoreException(CoreErrCodes.IllegalInputParam, new string[] { "searchXML" }, e);
			}
			// Only the exact values "true" and "1" turn recursion on. "True", "yes" or a missing
			// attribute, for which GetAttribute gives "", leave it off.
			bool recurse = element.GetAttribute("recurse") == "true" || element.GetAttribute("recurse") == "1";
			// The categories of every domain are passed so that the search can resolve Category
			// names and, with recurse, their subcategories.
			return ContentSearch.Run(query, recurse, LibraryCategories());
		}

		/// <summary>
		/// The families that meet every constraint of the query, with the return fields' values.
		/// A constraint on "Category" with recurse also takes the category's subcategories.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public XmlNode Search2(ContentQuery query, bool recurse)
		{
			if (query == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			return ContentSearch.Run(query, recurse, LibraryCategories());
		}

		#endregion

		#region Categories

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public Domain[] GetCategoryDomains()
		{
			List<Domain> domains = new List<Domain>();
			foreach (ContentStore.DomainRow row in ContentStore.GetDomains())
				domains.Add(new Domain(row.Id, row.Name, row.Hidden));
			return domains.ToArray();
		}

		/// <summary>
		/// The icons of the categories given (by internal name); categories without an icon, or not
		/// found, are left out.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public ArrayList FindCategoryIcons(Guid[] categoryIds)
		{
			// Icons are matched by internal name across every domain, and ids that aren't found
			// are skipped rather than reported.
			if (categoryIds == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			// The loop runs over categories and adds each at most once, so a duplicate id in the
			// request doesn't duplicate a result.
			List<Guid> wanted = new List<Guid>(categoryIds);
			ArrayList icons = new ArrayList();
			foreach (ContentStore.CategoryRow row in ContentStore.GetCategories(-1))
			{
				if (row.Icon != null && wanted.Contains(row.InternalName))
					icons.Add(new CategoryIcon(row.Id, row.InternalName, row.Icon));
			}
			return icons;
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentCategoryAdd)]
		public long AddCategoryDomain(string domainName, bool hidden)
		{
			// A name that is blank or only whitespace is refused. A name already used by a domain,
			// matched exactly and case-sensitively, is also refused.
			if (domainName == null || domainName.Trim().Length == 0)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			if (FindDomain(domainName) != null)
				throw new CoreException(CoreErrCodes.IllegalInputParam, domainName);
			long id = ContentStore.AddDomain(domainName, hidden);
			ContentStore.ContentChanged();
			return id;
		}

		/// <summary>
		/// Adds a category (with its parameters and subcategories) under the category whose internal
		/// name is parentCatName (Guid.Empty: at the top of the domain).
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentCategoryAdd)]
		public void AddCategory(string domainName, Category svcCat, Guid parentCatName)
		{
			// GetDomain throws IllegalInputParam for an unknown domain. The domain's categories
			// are loaded once, and InsertCategory appends the rows it adds, so the name checks for
			// nested subcategories see the siblings added before them.
			ContentStore.DomainRow domain = GetDomain(domainName);
			List<ContentStore.CategoryRow> categories = ContentStore.GetCategories(domain.Id);
			// -1 marks a top-level category. A parent that is given must be a category of this
			// domain, or BadId is thrown.
			long parentId = -1;
			if (parentCatName != Guid.Empty)
				parentId = GetCategory(categories, parentCatName).Id;
			InsertCategory(domain, categories, svcCat, parentId);
			CategoriesChanged(domain);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentCategoryAdd)]
		public void AddCategories(string domainName, CategoryList svcCats)
		{
			if (svcCats == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			ContentStore.DomainRow domain = GetDomain(domainName);
			foreach (Category category in svcCats)
			{
				// The list is reloaded for each entry, so a later entry can name as its parent a
				// category added by an earlier entry of the same call.
				List<ContentStore.CategoryRow> categories = ContentStore.GetCategories(domain.Id);
				long parentId = -1;
				// A null entry gets no parent lookup and is then refused by InsertCategory, after
				// the earlier entries have already been inserted.
				if (category != null && category.ParentInternalName != Guid.Empty)
					parentId = GetCategory(categories, category.ParentInternalName).Id;
				InsertCategory(domain, categories, category, parentId);
			}
			// The domain version changes once for the whole batch, after all inserts.
			CategoriesChanged(domain);
		}

		/// <summary>
		/// Changes whenever a category of the domain is added, changed or deleted.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public Guid GetCategoriesVersion(string strDomain)
		{
			return GetDomain(strDomain).VersionId;
		}

		/// <summary>
		/// The category of that name in the domain (null when there is none), its display name in
		/// the language, and as asked its parameters, subcategories (with theirs) and attributes.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public Category GetCategory(string domainName, string categoryName, string strLanguage, bool getParams, bool getSubcats, bool getAttributes)
		{
			ContentStore.DomainRow domain = GetDomain(domainName);
			List<ContentStore.CategoryRow> categories = ContentStore.GetCategories(domain.Id);
			foreach (ContentStore.CategoryRow row in categories)
			{
				// Name is matched exactly and only within this domain, and the first match wins.
				if (row.Name == categoryName)
					return BuildCategory(categories, row, strLanguage, getParams, getSubcats, getAttributes);
			}
			return null;
		}

		/// <summary>
		/// The domain's category tree: its top categories with their subcategories, parameters and
		/// attributes, display names in the language.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public CategoryList GetCategories(string strDomain, string strLanguage)
		{
			ContentStore.DomainRow domain = GetDomain(strDomain);
			List<ContentStore.CategoryRow> categories = ContentStore.GetCategories(domain.Id);
			CategoryList list = new CategoryList();
			foreach (ContentStore.CategoryRow row in categories)
			{
				// Top categories have a negative parent id. BuildCategory then recurses through
				// the same list to find their children.
				if (row.ParentId < 0)
					list.Add(BuildCategory(categories, row, strLanguage, true, true, true));
			}
			return list;
		}

		/// <summary>
		/// Deletes the category of that name with its subcategories and parameters.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentCategoryDelete)]
		public void DeleteCategory(string domainName, string categoryName)
		{
			ContentStore.DomainRow domain = GetDomain(domainName);
			List<ContentStore.CategoryRow> categories = ContentStore.GetCategories(domain.Id);
			// The category is found by its name within the domain, not by its internal name.
			ContentStore.CategoryRow category = categories.Find(delegate(ContentStore.CategoryRow row) { return row.Name == categoryName; });
			if (category == null)
				throw new CoreException(CoreErrCodes.BadId, categoryName);
			// Children are deleted before their parent, depth-first.
			DeleteCategoryTree(categories, category);
			CategoriesChanged(domain);
		}

		/// <summary>
		/// Sets the display names (null: unchanged), the icon (base64 text; null or empty: unchanged)
		/// and the attributes (null: unchanged) of a category.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentCategoryUpdate)]
		public void UpdateCategory(string domainName, Guid internalName, LocalizedNameDictionary names, string icon, StringDictionary attribs)
		{
			ContentStore.DomainRow domain = GetDomain(domainName);
			ContentStore.CategoryRow category = GetCategory(ContentStore.GetCategories(domain.Id), internalName);
			byte[] iconBytes = null;
			if (icon != null && icon.Length > 0)
			{
				try
				{
					// A base64 decoding error becomes IllegalInputParam naming "icon", raised
					// before anything is written.
					iconBytes = Convert.FromBase64String(icon);
				}
				catch (FormatException e)
				{
					throw new CoreException(CoreErrCodes.IllegalInputParam, new string[] { "icon" }, e);
				}
			}
			// One store call applies the names, attributes and icon, and then the domain version
			// changes as it does for any category edit.
			ContentStore.UpdateCategory(category.Id, names, attribs, iconBytes);
			CategoriesChanged(domain);
		}

		/// <summary>
		/// Adds a parameter (with its subparameters) to a category. A parameter that inherits
		/// (BaseParamName) must name a parameter of one of the category's parents.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentCategoryUpdate)]
		public void AddCategoryParameter(string domainName, Guid internalName, CategoryParameter param)
		{
			if (param == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			ContentStore.DomainRow domain = GetDomain(domainName);
			List<ContentStore.CategoryRow> categories = ContentStore.GetCategories(domain.Id);
			ContentStore.CategoryRow category = GetCategory(categories, internalName);
			// A parameter whose internal name is already on this category is refused. An empty
			// internal name skips the check because InsertParameters assigns a new Guid. Only this
			// category's own parameters are compared.
			if (param.InternalName != Guid.Empty &&
				ContentStore.GetParameters(category.Id).Exists(delegate(ContentStore.ParameterRow row) { return row.Parameter.InternalName == param.InternalName; }))
			{
				throw new CoreException(CoreErrCodes.IllegalInputParam, param.InternalName.ToString());
			}
			// -1 makes the parameter top-level within the category, and its subparameters are
			// inserted recursively under its new id.
			InsertParameters(categories, category, -1, param);
			CategoriesChanged(domain);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentCategoryUpdate)]
		public void DeleteCategoryParameter(string domainName, Guid internalName, Guid paramInternalName)
		{
			ContentStore.DomainRow domain = GetDomain(domainName);
			ContentStore.CategoryRow category = GetCategory(ContentStore.GetCategories(domain.Id), internalName);
			List<ContentStore.ParameterRow> parameters = ContentStore.GetParameters(category.Id);
			// The search covers all of this category's parameter rows, nested ones included, so a
			// subparameter can also be deleted by its internal name.
			ContentStore.ParameterRow parameter = parameters.Find(delegate(ContentStore.ParameterRow row) { return row.Parameter.InternalName == paramInternalName; });
			if (parameter == null)
				throw new CoreException(CoreErrCodes.BadId, paramInternalName.ToString());
			// Descendants are removed first and the parameter itself last.
			DeleteParameterTree(parameters, parameter.Id);
			CategoriesChanged(domain);
		}

		#endregion

		#region Table of contents and updates

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public Guid GetTableOfContentsVersion()
		{
			return ContentStore.GetTableOfContentsVersion();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public XmlNode GetTableOfContents(string lang)
		{
			// The current library's system id is found by name in a system-database transaction
			// and handed to ContentToc.Build; it is -1 when the name isn't registered.
			return ContentToc.ToXml(ContentToc.Build(lang, CurrentLibraryId()));
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public TableOfContents GetTableOfContents2(string lang)
		{
			return ContentToc.Build(lang, CurrentLibraryId());
		}

		/// <summary>
		/// The tables of contents of the libraries given, merged: domains and categories of the same
		/// name are one entry holding the families of all of them.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, Permission.SystemPermission.ContentRead)]
		public TableOfContents GetMergedTableOfContents(string lang, long[] libraryIds)
		{
			// Every id must be a known library, or KnowledgeLibraryDoesNotExist is thrown and
			// nothing is returned.
			if (libraryIds == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			List<TableOfContents> tocs = new List<TableOfContents>();
			foreach (long libraryId in libraryIds)
			{
				KnowledgeLibrary library = KnowledgeLibraries.GetKnowledgeLibraryById(libraryId);
				if (library == null)
					throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist, libraryId.ToString(CultureInfo.InvariantCulture));
				// Each table is built inside a transaction on its own library so that ContentToc
				// reads that library's content. The scope closes before the next library is
				// opened.
				using (Transaction trans = new Transaction(TransactionReqs.RequiresNone, library))
				{
					tocs.Add(ContentToc.Build(lang, library.Id));
				}
			}
			// Tables are merged in the order of libraryIds, and an empty array gives Merge an
			// empty list.
			return ContentToc.Merge(lang, tocs);
		}

		/// <summary>
		/// True when a family derived from another library is behind that library's family.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public bool NeedsUpdate()
		{
			// Every derived family is scanned and each source library opened, so the cost grows
			// with their number even though only a bool is returned.
			return FindDirtyFamilies().Count > 0;
		}

		/// <summary>
		/// The derived families whose source family has a newer revision (DerivedFamily: this
		/// library's revision, the source library and the source revision copied).
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentRead)]
		public ArrayList GetAllDirtyFamilies()
		{
			ArrayList dirty = new ArrayList();
			foreach (ContentStore.ObjectRow row in FindDirtyFamilies())
				dirty.Add(new DerivedFamily(row.ObjectId, row.VersionId, row.SourceLibraryId, row.SourceVersionId));
			return dirty;
		}

		/// <summary>
		/// Brings every dirty derived family up to its source: the source's aspects, a new revision.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresLibrary, Permission.SystemPermission.ContentPublish)]
		public void CompleteUpdate()
		{
			// The dirty list is computed once, before any family is rewritten.
			foreach (ContentStore.ObjectRow row in FindDirtyFamilies())
			{
				ContentStore.ObjectRow sourceFamily;
				// FindLibrary throws if the source library has disappeared since the scan. The
				// family is read from the source under its own id.
				FamilyAspect[] aspects = ReadSourceFamily(FindLibrary(row.SourceLibraryId), row.ObjectId, out sourceFamily);
				// Old data is cleared and the source's aspects are written with their properties
				// parsed again, as in UpdateFamily.
				ContentStore.DeleteData(row.ObjectId, null, null, null);
				WriteAspects(row.ObjectId, aspects);
				// The source's current VersionId is recorded, so FindDirtyFamilies stops listing
				// this family until the source changes again.
				ContentStore.UpdateObject(row.ObjectId, Guid.NewGuid(), sourceFamily.Lang, sourceFamily.Name, sourceFamily.VersionId);
			}
			ContentStore.ContentChanged();
		}

		#endregion

		#region Helpers

		private static Guid LibraryGuid()
		{
			// new Guid throws FormatException when the stored option is not Guid text.
			string id = KnowledgeMasters.GetKnowledgeOption(LIBRARY_ID_OPTION);
			return id == null ? Guid.Empty : new Guid(id);
		}

		private static LibraryInfo ReadLibraryInfo()
		{
			LibraryInfo info = new LibraryInfo();
			info.LibraryId = LibraryGuid();
			info.DisplayName = KnowledgeMasters.GetKnowledgeOption(NAME_OPTION);
			// Without a stored display name, the library's database name from the principal is
			// shown instead.
			if (info.DisplayName == null)
				info.DisplayName = SystemPrincipal.CurrentPrincipal.KnowledgeLibrary;
			info.Description = KnowledgeMasters.GetKnowledgeOption(DESCRIPTION_OPTION);
			info.Publisher = KnowledgeMasters.GetKnowledgeOption(PUBLISHER_OPTION);
			info.Version = KnowledgeMasters.GetKnowledgeOption(VERSION_OPTION);
			// LastUpdated keeps its default when the option is absent. RoundtripKind keeps the
			// stored kind when parsing; for example, a trailing "Z" stays UTC.
			string updated = KnowledgeMasters.GetKnowledgeOption(ContentStore.LAST_UPDATED_OPTION);
			if (updated != null)
				info.LastUpdated = DateTime.Parse(updated, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
			return info;
		}

		private static void SetOption(string name, string value)
		{
			if (value != null)
				KnowledgeMasters.SetKnowledgeOption(name, value);
		}

		/// <summary>
		/// The id of this library in the system database.
		/// </summary>
		private static long CurrentLibraryId()
		{
			// The name is looked up in the system database, and the result is -1 when it isn't
			// registered there.
			string name = SystemPrincipal.CurrentPrincipal.KnowledgeLibrary;
			using (Transaction trans = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
			{
				KnowledgeLibrary library = KnowledgeLibraries.GetKnowledgeLibraryByName(name);
				return library == null ? -1 : library.Id;
			}
		}

		private static KnowledgeLibrary FindLibrary(long libraryId)
		{
			KnowledgeLibrary library;
			// The read happens inside a system-database transaction, and the null check and throw
			// come after that scope has closed.
			using (Transaction trans = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
			{
				library = KnowledgeLibraries.GetKnowledgeLibraryById(libraryId);
			}
			if (library == null)
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist, libraryId.ToString(CultureInfo.InvariantCulture));
			return library;
		}

		/// <summary>
		/// A family of another library and its aspects (family null when it is not there).
		/// </summary>
		private static FamilyAspect[] ReadSourceFamily(KnowledgeLibrary source, Guid familyId, out ContentStore.ObjectRow family)
		{
			List<FamilyAspect> aspects = new List<FamilyAspect>();
			// The row and aspects are read while the source library's transaction is open, and the
			// caller uses them after it closes.
			using (Transaction trans = new Transaction(TransactionReqs.RequiresNone, source))
			{
				family = ContentStore.GetObject(familyId);
				if (family != null)
				{
					// Only FamilyDataNamespace data is copied. Data in other namespaces on the
					// source object is not.
					foreach (ContentStore.DataRow row in ContentStore.GetData(familyId, FamilyDataNamespace, null, null))
						aspects.Add(new FamilyAspect(row.Aspect, row.Index, row.Format, row.Data));
				}
			}
			return aspects.ToArray();
		}

		/// <summary>
		/// The derived families whose source family's revision is not the one they were copied at
		/// (a source library or family that is gone leaves them as they are).
		/// </summary>
		private static List<ContentStore.ObjectRow> FindDirtyFamilies()
		{
			List<ContentStore.ObjectRow> dirty = new List<ContentStore.ObjectRow>();
			// Each row returned is treated as a derived family: its SourceLibraryId and
			// SourceVersionId are read below.
			foreach (ContentStore.ObjectRow row in ContentStore.GetObjects(Guid.Empty, null, true))
			{
				KnowledgeLibrary source;
				// Each source library is looked up in its own system-database transaction, and its
				// family is then read in a transaction on that library.
				using (Transaction trans = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
				{
					source = KnowledgeLibraries.GetKnowledgeLibraryById(row.SourceLibraryId);
				}
				// A source library that no longer exists is skipped, so its copies are never
				// reported as dirty.
				if (source == null)
					continue;
				ContentStore.ObjectRow sourceFamily;
				using (Transaction trans = new Transaction(TransactionReqs.RequiresNone, source))
				{
					sourceFamily = ContentStore.GetObject(row.ObjectId);
				}
				// Example: a family copied at source revision A whose source was later updated to
				// B is dirty because B differs from A. A deleted source family gives null and is
				// skipped.
				if (sourceFamily != null && sourceFamily.VersionId != row.SourceVersionId)
					dirty.Add(row);
			}
			return dirty;
		}

		private static ContentStore.ObjectRow FindObject(Guid id, string typeNamespace, string typeName)
		{
			ContentStore.ObjectRow row = ContentStore.GetObject(id);
			// Namespace and type name are compared by ordinal equality, so a null argument only
			// matches a row whose field is also null.
			if (row == null || row.TypeNamespace != typeNamespace || row.TypeName != typeName)
				return null;
			return row;
		}

		private static ContentStore.ObjectRow GetFamily(Guid familyId)
		{
			ContentStore.ObjectRow row = FindObject(familyId, FamilyTypeNamespace, FamilyTypeName);
			if (row == null)
				throw new CoreException(CoreErrCodes.BadId, familyId.ToString());
			return row;
		}

		/// <summary>
		/// The family, which must be at the revision given.
		/// </summary>
		private static ContentStore.ObjectRow CurrentFamily(Guid familyId, Guid revisionId)
		{
			ContentStore.ObjectRow row = GetFamily(familyId);
			// The caller's revision must be the stored one; a stale id is refused with
			// IllegalInputParam naming it.
			if (row.VersionId != revisionId)
				throw new CoreException(CoreErrCodes.IllegalInputParam, revisionId.ToString());
			return row;
		}

		private static void CheckAspects(FamilyAspect[] aspects)
		{
			if (aspects == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			// A null entry, or an aspect with a null or empty name, is IllegalNullParam. Duplicate
			// names are not checked here.
			foreach (FamilyAspect aspect in aspects)
			{
				if (aspect == null || aspect.AspectName == null || aspect.AspectName.Length == 0)
					throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
		}

		private static void WriteAspects(Guid familyId, FamilyAspect[] aspects)
		{
			// Properties from every Properties aspect, whatever its index, are collected first, so
			// an XML error throws before any data row is written.
			List<ContentStore.PropertyRow> properties = new List<ContentStore.PropertyRow>();
			foreach (FamilyAspect aspect in aspects)
			{
				if (aspect.AspectName == PropertiesAspect)
					properties.AddRange(ReadProperties(aspect));
			}
			// Each aspect is stored with a fresh data version Guid.
			foreach (FamilyAspect aspect in aspects)
				ContentStore.SetData(familyId, FamilyDataNamespace, aspect.AspectName, aspect.Index, aspect.Format, Guid.NewGuid(), aspect.Data);
			// The family's properties are set to exactly this collected list, which is empty when
			// no Properties aspect was given.
			ContentStore.SetFamilyProperties(familyId, properties);
		}

		/// <summary>
		/// The properties of a "Properties" aspect; data that is not such XML is refused.
		/// </summary>
		private static List<ContentStore.PropertyRow> ReadProperties(FamilyAspect aspect)
		{
			List<ContentStore.PropertyRow> properties = new List<ContentStore.PropertyRow>();
			// Missing or empty data means no properties, not an error.
			if (aspect.Data == null || aspect.Data.Length == 0)
				return properties;
			XmlDocument doc = new XmlDocument();
			try
			{
				// The stream is disposed after loading. A parse error becomes
				// ContentfileWrongFormatted naming the aspect.
				using (MemoryStream stream = new MemoryStream(aspect.Data))
					doc.Load(stream);
			}
			catch (XmlException e)
			{
				throw new CoreException(CoreErrCodes.ContentfileWrongFormatted, new string[] { aspect.AspectName }, e);
			}
			// The XPath //Property finds Property elements at any depth, in document order, but
			// only elements that are in no namespace.
			foreach (XmlElement element in doc.DocumentElement.SelectNodes("//Property"))
			{
				string name = element.GetAttribute("name");
				// GetAttribute returns "" for a missing attribute. A Property without a name is
				// therefore refused, while a missing value or index becomes "".
				if (name.Length == 0)
					throw new CoreException(CoreErrCodes.ContentfileWrongFormatted, aspect.AspectName);
				ContentStore.PropertyRow property = new ContentStore.PropertyRow();
				property.Name = name;
				// Example: type="member" gives member, while type="Member" or no type gives
				// family, because the comparison is exact.
				property.Kind = element.GetAttribute("type") == MEMBER_KIND ? MEMBER_KIND : FAMILY_KIND;
				property.Index = element.GetAttribute("index");
				property.Value = element.GetAttribute("value");
				properties.Add(property);
			}
			return properties;
		}

		/// <summary>
		/// The first family-kind Name property found, searching the Properties aspects in order,
		/// wins, and null comes back when there is none. Each Properties aspect is parsed again
		/// here, so invalid XML throws.
		/// </summary>
		private static string FamilyName(FamilyAspect[] aspects)
		{
			foreach (FamilyAspect aspect in aspects)
			{
				if (aspect.AspectName != PropertiesAspect)
					continue;
				foreach (ContentStore.PropertyRow property in ReadProperties(aspect))
				{
					if (property.Kind == FAMILY_KIND && property.Name == NameProperty)
						return property.Value;
				}
			}
			return null;
		}

		private static XmlElement QueryElement(XmlNode node)
		{
			if (node == null)
				return null;
			// A document is reduced to its root element, and other node kinds, such as text, give
			// null.
			if (node is XmlDocument)
				node = ((XmlDocument)node).DocumentElement;
			XmlElement element = node as XmlElement;
			if (element == null)
				return null;
			if (element.LocalName == "ContentQuery")
				return element;
			// GetElementsByTagName("*") walks all descendants in document order, so the first
			// ContentQuery at any depth is used. Matching is by local name, whatever the
			// namespace.
			foreach (XmlNode child in element.GetElementsByTagName("*"))
			{
				if (child.LocalName == "ContentQuery")
					return (XmlElement)child;
			}
			return null;
		}

		/// <summary>
		/// All categories of the library (every domain).
		/// </summary>
		private static List<ContentStore.CategoryRow> LibraryCategories()
		{
			return ContentStore.GetCategories(-1);
		}

		private static ContentStore.DomainRow FindDomain(string name)
		{
			foreach (ContentStore.DomainRow row in ContentStore.GetDomains())
			{
				// Names are compared exactly and case-sensitively, and the first domain with that
				// name is returned.
				if (row.Name == name)
					return row;
			}
			return null;
		}

		private static ContentStore.DomainRow GetDomain(string name)
		{
			ContentStore.DomainRow domain = FindDomain(name);
			// An unknown domain name is reported as IllegalInputParam, not BadId.
			if (domain == null)
				throw new CoreException(CoreErrCodes.IllegalInputParam, name);
			return domain;
		}

		private static ContentStore.CategoryRow GetCategory(List<ContentStore.CategoryRow> categories, Guid internalName)
		{
			// Internal names are matched only within the list given, which the callers load for
			// one domain.
			ContentStore.CategoryRow category = categories.Find(delegate(ContentStore.CategoryRow row) { return row.InternalName == internalName; });
			if (category == null)
				throw new CoreException(CoreErrCodes.BadId, internalName.ToString());
			return category;
		}

		private static void CategoriesChanged(ContentStore.DomainRow domain)
		{
			// A new random version on every change lets clients compare GetCategoriesVersion
			// results to tell that the domain changed.
			ContentStore.SetDomainVersion(domain.Id, Guid.NewGuid());
			ContentStore.ContentChanged();
		}

		/// <summary>
		/// Adds the category, its parameters and its subcategories; its name must be new in the
		/// domain. categories (the domain's) gets the rows added.
		/// </summary>
		private static void InsertCategory(ContentStore.DomainRow domain, List<ContentStore.CategoryRow> categories, Category category, long parentId)
		{
			// A blank name is refused. The name must also be new among the domain's categories
			// already in the list, including any added earlier in this call.
			if (category == null || category.Name == null || category.Name.Trim().Length == 0)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			if (categories.Exists(delegate(ContentStore.CategoryRow row) { return row.Name == category.Name; }))
				throw new CoreException(CoreErrCodes.IllegalInputParam, category.Name);
			// An empty internal name gets a new Guid. A given one must be unused in every domain,
			// not just this one.
			Guid internalName = category.InternalName == Guid.Empty ? Guid.NewGuid() : category.InternalName;
			if (ContentStore.GetCategories(-1).Exists(delegate(ContentStore.CategoryRow row) { return row.InternalName == internalName; }))
				throw new CoreException(CoreErrCodes.IllegalInputParam, internalName.ToString());

			ContentStore.CategoryRow added = new ContentStore.CategoryRow();
			added.DomainId = domain.Id;
			added.InternalName = internalName;
			added.Name = category.Name;
			added.ParentId = parentId;
			added.Names = category.DisplayNames;
			added.Attributes = category.Attributes;
			added.Icon = category.Icon;
			// The row's Id comes from the store and is set before the row joins the list, so child
			// categories and IsInherited can find it by id.
			added.Id = ContentStore.AddCategory(domain.Id, internalName, category.Name, parentId, category.DisplayNames, category.Attributes, category.Icon);
			categories.Add(added);

			if (category.Parameters != null)
			{
				// Parameters are inserted before subcategories because IsInherited reads a
				// parent's parameters from the store, so a subcategory's inherited parameter can
				// refer to them.
				foreach (CategoryParameter parameter in category.Parameters)
					InsertParameters(categories, added, -1, parameter);
			}
			if (category.SubCategories != null)
			{
				foreach (Category subCategory in category.SubCategories)
					InsertCategory(domain, categories, subCategory, added.Id);
			}
		}

		private static void InsertParameters(List<ContentStore.CategoryRow> categories, ContentStore.CategoryRow category, long parentId, CategoryParameter parameter)
		{
			if (parameter == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			// Missing ids are filled in on the caller's own object, so after the call it holds the
			// Guids that were stored.
			if (parameter.InternalName == Guid.Empty)
				parameter.InternalName = Guid.NewGuid();
			if (parameter.DisplayNameId == Guid.Empty)
				parameter.DisplayNameId = Guid.NewGuid();
			// An inheriting parameter must name a parameter already stored on some ancestor
			// category, which IsInherited checks by walking up.
			if (parameter.BaseParamName != Guid.Empty && !IsInherited(categories, category, parameter.BaseParamName))
				throw new CoreException(CoreErrCodes.BadId, parameter.BaseParamName.ToString());

			// The new id becomes the parent id for the subparameters below.
			long id = ContentStore.AddParameter(category.Id, parentId, parameter);
			if (parameter.SubParameters != null)
			{
				foreach (CategoryParameter subParameter in parameter.SubParameters)
					InsertParameters(categories, category, id, subParameter);
			}
		}

		/// <summary>
		/// Whether a parent (or a parent's parent ...) of the category has a parameter of that
		/// internal name.
		/// </summary>
		private static bool IsInherited(List<ContentStore.CategoryRow> categories, ContentStore.CategoryRow category, Guid parameterName)
		{
			// The walk goes up by ParentId until it reaches a top category, whose parent id is
			// negative. The category's own parameters are not examined.
			long parentId = category.ParentId;
			while (parentId >= 0)
			{
				ContentStore.CategoryRow parent = categories.Find(delegate(ContentStore.CategoryRow row) { return row.Id == parentId; });
				// A parent id that isn't in the list ends the walk with false.
				if (parent == null)
					return false;
				if (ContentStore.GetParameters(parent.Id).Exists(delegate(ContentStore.ParameterRow row) { return row.Parameter.InternalName == parameterName; }))
					return true;
				parentId = parent.ParentId;
			}
			return false;
		}

		private static Category BuildCategory(List<ContentStore.CategoryRow> categories, ContentStore.CategoryRow row, string lang, bool getParams, bool getSubcats, bool getAttributes)
		{
			Category category = new Category();
			category.Id = row.Id;
			category.InternalName = row.InternalName;
			category.Name = row.Name;
			category.DisplayNames = row.Names;
			category.DisplayName = row.Names.GetName(lang, row.Name);
			category.Icon = row.Icon;
			if (getAttributes)
				category.Attributes = row.Attributes;
			// Only a category with a parent found in the list gets ParentInternalName; top
			// categories keep the default.
			if (row.ParentId >= 0)
			{
				ContentStore.CategoryRow parent = categories.Find(delegate(ContentStore.CategoryRow c) { return c.Id == row.ParentId; });
				if (parent != null)
					category.ParentInternalName = parent.InternalName;
			}
			if (getParams)
				category.Parameters = BuildParameters(ContentStore.GetParameters(row.Id));
			// Children are found by scanning the whole list and are built with the same flags, so
			// the full subtree below is returned.
			if (getSubcats)
			{
				foreach (ContentStore.CategoryRow child in categories)
				{
					if (child.ParentId == row.Id)
						category.SubCategories.Add(BuildCategory(categories, child, lang, getParams, getSubcats, getAttributes));
				}
			}
			return category;
		}

		private static CategoryParameterList BuildParameters(List<ContentStore.ParameterRow> rows)
		{
			CategoryParameterList top = new CategoryParameterList();
			// The first pass maps every id to its parameter object, so a child can be attached
			// wherever it appears in rows.
			Dictionary<long, CategoryParameter> byId = new Dictionary<long, CategoryParameter>();
			foreach (ContentStore.ParameterRow row in rows)
				byId[row.Id] = row.Parameter;
			foreach (ContentStore.ParameterRow row in rows)
			{
				CategoryParameter parent;
				// A parameter whose parent id is negative or not among these rows becomes
				// top-level. Example: rows 5 (parent -1) and 7 (parent 5) give one top parameter 5
				// with subparameter 7.
				if (row.ParentId >= 0 && byId.TryGetValue(row.ParentId, out parent))
				{
					if (parent.SubParameters == null)
						parent.SubParameters = new CategoryParameterList();
					parent.SubParameters.Add(row.Parameter);
					// The back link is set on the same object that was added to the parent's list,
					// so the tree can be walked in both directions.
					row.Parameter.ParentCatParam = parent;
				}
				else
				{
					top.Add(row.Parameter);
				}
			}
			return top;
		}

		private static void DeleteCategoryTree(List<ContentStore.CategoryRow> categories, ContentStore.CategoryRow category)
		{
			// The recursion deletes the deepest categories first and the given one last. The list
			// in memory is only read, never changed.
			foreach (ContentStore.CategoryRow child in categories.FindAll(delegate(ContentStore.CategoryRow row) { return row.ParentId == category.Id; }))
				DeleteCategoryTree(categories, child);
			ContentStore.DeleteCategory(category.Id);
		}

		private static void DeleteParameterTree(List<ContentStore.ParameterRow> parameters, long parameterId)
		{
			// As with categories, subparameters are deleted before the parameter itself, found by
			// parent id in the same list.
			foreach (ContentStore.ParameterRow child in parameters.FindAll(delegate(ContentStore.ParameterRow row) { return row.ParentId == parameterId; }))
				DeleteParameterTree(parameters, child.Id);
			ContentStore.DeleteParameter(parameterId);
		}

		#endregion
	}
}
