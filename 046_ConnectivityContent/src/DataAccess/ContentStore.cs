/*
 * Maps the content rows of the library database to and from stored procedures through SqlAccess.
 * Guids travel as strings and localized names and attributes as small XML documents. Reads turn
 * DBNull into null, Guid.Empty or -1, and writes turn those markers back into NULL, so the row
 * classes never hold DBNull. The table-of-contents version and the time of the last change are
 * kept as knowledge options and renewed together by ContentChanged.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Globalization;
using System.Xml;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Content.Objects;

namespace Connectivity.Content.DataAccess
{
	/// <summary>
	/// The content tables of the library database of the active transaction (ContentSprocs.sql).
	/// </summary>
	internal static class ContentStore
	{
		/// <summary>
		/// Keys under which KnowledgeMasters keeps the version GUID and the change time.
		/// </summary>
		internal const string TOC_VERSION_OPTION = "ContentTableOfContentsVersion";
		internal const string LAST_UPDATED_OPTION = "ContentLastUpdated";

		#region Rows

		internal class ObjectRow
		{
			public Guid ObjectId;
			public string TypeNamespace;
			public string TypeName;
			public Guid VersionId;
			public string Lang;
			public string Name;
			/// <summary>
			/// -1 means no source library: AddObject sends NULL for it and GetObjects reads NULL
			/// back as -1.
			/// </summary>
			public long SourceLibraryId = -1;
			/// <summary>
			/// Guid.Empty means no source version and is sent as NULL.
			/// </summary>
			public Guid SourceVersionId;
		}

		internal class DataRow
		{
			public string Aspect;
			public string Index;
			public string Format;
			public Guid VersionId;
			public byte[] Data;
		}

		internal class PropertyRow
		{
			public Guid FamilyId;
			public string Kind;
			public string Name;
			public string Index;
			public string Value;
		}

		internal class DomainRow
		{
			public long Id;
			public string Name;
			public bool Hidden;
			public Guid VersionId;
		}

		internal class CategoryRow
		{
			public long Id;
			public long DomainId;
			public Guid InternalName;
			public string Name;
			/// <summary>
			/// -1 marks a top-level category, the same way -1 does for ParentId in ParameterRow.
			/// </summary>
			public long ParentId = -1;
			public LocalizedNameDictionary Names;
			public StringDictionary Attributes;
			public byte[] Icon;
		}

		internal class ParameterRow
		{
			public long Id;
			public long ParentId = -1;
			public CategoryParameter Parameter;
		}

		#endregion

		#region Objects and their data

		public static void AddObject(ObjectRow row)
		{
			// The columns are read back by GetObjects by position 0..7, so the procedure's result
			// set must keep that order.
			Execute("ContentAddObject", P("@ObjectId", Str(row.ObjectId)), P("@TypeNamespace", row.TypeNamespace), P("@TypeName", row.TypeName),
				P("@VersionId", Str(row.VersionId)), P("@Lang", row.Lang), P("@Name", row.Name),
				P("@SourceLibraryId", row.SourceLibraryId < 0 ? null : (object)row.SourceLibraryId),
				P("@SourceVersionId", row.SourceVersionId == Guid.Empty ? null : Str(row.SourceVersionId)));
		}

		public static void UpdateObject(Guid objectId, Guid versionId, string lang, string name, Guid sourceVersionId)
		{
			Execute("ContentUpdateObject", P("@ObjectId", Str(objectId)), P("@VersionId", Str(versionId)), P("@Lang", lang), P("@Name", name),
				P("@SourceVersionId", sourceVersionId == Guid.Empty ? null : Str(sourceVersionId)));
		}

		public static ObjectRow GetObject(Guid objectId)
		{
			// No type filter and derivedOnly false; when several rows come back, only the first is
			// taken.
			List<ObjectRow> rows = GetObjects(objectId, null, false);
			return rows.Count == 0 ? null : rows[0];
		}

		public static List<ObjectRow> GetObjects(Guid objectId, string typeName, bool derivedOnly)
		{
			List<ObjectRow> rows = new List<ObjectRow>();
			// An empty objectId is sent as NULL rather than as the all-zero GUID string.
			using (DbDataReader reader = Read("ContentGetObjects", P("@ObjectId", objectId == Guid.Empty ? null : Str(objectId)),
				P("@TypeName", typeName), P("@DerivedOnly", derivedOnly)))
			{
				while (reader.Read())
				{
					ObjectRow row = new ObjectRow();
					row.ObjectId = ReadGuid(reader, 0);
					row.TypeNamespace = ReadString(reader, 1);
					row.TypeName = ReadString(reader, 2);
					row.VersionId = ReadGuid(reader, 3);
					row.Lang = ReadString(reader, 4);
					row.Name = ReadString(reader, 5);
					// Convert.ToInt64 accepts any integer column type the procedure returns.
					row.SourceLibraryId = reader.IsDBNull(6) ? -1 : Convert.ToInt64(reader.GetValue(6));
					row.SourceVersionId = ReadGuid(reader, 7);
					rows.Add(row);
				}
			}
			return rows;
		}

		public static void DeleteObject(Guid objectId)
		{
			Execute("ContentDeleteObject", P("@ObjectId", Str(objectId)));
		}

		public static void SetData(Guid objectId, string dataNamespace, string aspect, string index, string format, Guid versionId, byte[] data)
		{
			// A null index is stored as an empty string; GetData turns an empty index back into
			// null, so null and "" are the same after a round trip.
			Execute("ContentSetObjectData", P("@ObjectId", Str(objectId)), P("@DataNamespace", dataNamespace), P("@Aspect", aspect),
				P("@AspectIndex", index == null ? string.Empty : index), P("@Format", format), P("@VersionId", Str(versionId)), P("@Data", data));
		}

		/// <summary>
		/// The data of an object; a null namespace, aspect or index matches all. An empty index is
		/// read back as null.
		/// </summary>
		public static List<DataRow> GetData(Guid objectId, string dataNamespace, string aspect, string index)
		{
			List<DataRow> rows = new List<DataRow>();
			using (DbDataReader reader = Read("ContentGetObjectData", P("@ObjectId", Str(objectId)), P("@DataNamespace", dataNamespace),
				P("@Aspect", aspect), P("@AspectIndex", index)))
			{
				while (reader.Read())
				{
					DataRow row = new DataRow();
					row.Aspect = ReadString(reader, 0);
					row.Index = ReadString(reader, 1);
					// For example, data stored with index null is read back with Index "" and then
					// set to null here.
					if (row.Index == string.Empty)
						row.Index = null;
					row.Format = ReadString(reader, 2);
					row.VersionId = ReadGuid(reader, 3);
					row.Data = reader.IsDBNull(4) ? null : (byte[])reader.GetValue(4);
					rows.Add(row);
				}
			}
			return rows;
		}

		public static void DeleteData(Guid objectId, string dataNamespace, string aspect, string index)
		{
			Execute("ContentDeleteObjectData", P("@ObjectId", Str(objectId)), P("@DataNamespace", dataNamespace), P("@Aspect", aspect), P("@AspectIndex", index));
		}

		public static void SetFamilyProperties(Guid familyId, List<PropertyRow> properties)
		{
			// All properties of the family are removed first and then added one by one, so an
			// empty list leaves the family with none. The FamilyId field of each PropertyRow is
			// not used; familyId is.
			Execute("ContentDeleteFamilyProperties", P("@FamilyId", Str(familyId)));
			foreach (PropertyRow property in properties)
			{
				Execute("ContentAddFamilyProperty", P("@FamilyId", Str(familyId)), P("@Kind", property.Kind), P("@Name", property.Name),
					P("@PropIndex", property.Index), P("@Value", property.Value));
			}
		}

		public static List<PropertyRow> GetAllFamilyProperties()
		{
			List<PropertyRow> rows = new List<PropertyRow>();
			using (DbDataReader reader = Read("ContentGetFamilyProperties"))
			{
				while (reader.Read())
				{
					PropertyRow row = new PropertyRow();
					row.FamilyId = ReadGuid(reader, 0);
					row.Kind = ReadString(reader, 1);
					row.Name = ReadString(reader, 2);
					row.Index = ReadString(reader, 3);
					row.Value = ReadString(reader, 4);
					rows.Add(row);
				}
			}
			return rows;
		}

		public static void Clear()
		{
			Execute("ContentClear");
		}

		#endregion

		#region Domains, categories, parameters

		public static long AddDomain(string name, bool hidden)
		{
			// The output parameter is BigInt and its value is only set once Execute has run.
			SqlParameter id = Out("@DomainId");
			// Each new domain gets a fresh random version GUID.
			Execute("ContentAddDomain", P("@Name", name), P("@Hidden", hidden), P("@VersionId", Str(Guid.NewGuid())), id);
			return Convert.ToInt64(id.Value);
		}

		public static List<DomainRow> GetDomains()
		{
			List<DomainRow> rows = new List<DomainRow>();
			using (DbDataReader reader = Read("ContentGetDomains"))
			{
				while (reader.Read())
				{
					DomainRow row = new DomainRow();
					row.Id = Convert.ToInt64(reader.GetValue(0));
					row.Name = ReadString(reader, 1);
					row.Hidden = Convert.ToBoolean(reader.GetValue(2));
					row.VersionId = ReadGuid(reader, 3);
					rows.Add(row);
				}
			}
			return rows;
		}

		public static void SetDomainVersion(long domainId, Guid versionId)
		{
			Execute("ContentSetDomainVersion", P("@DomainId", domainId), P("@VersionId", Str(versionId)));
		}

		public static long AddCategory(long domainId, Guid internalName, string name, long parentId, LocalizedNameDictionary names, StringDictionary attributes, byte[] icon)
		{
			SqlParameter id = Out("@CategoryId");
			// A negative parentId goes as NULL for a top-level category; null names or attributes
			// go as NULL because the XML helpers return null for them.
			Execute("ContentAddCategory", P("@DomainId", domainId), P("@InternalName", Str(internalName)), P("@Name", name),
				P("@ParentId", parentId < 0 ? null : (object)parentId), P("@Names", NamesToXml(names)), P("@Attributes", AttributesToXml(attributes)),
				P("@Icon", icon), id);
			return Convert.ToInt64(id.Value);
		}

		/// <summary>
		/// The categories of a domain (domainId &lt; 0: of all domains), in the order they were added.
		/// </summary>
		public static List<CategoryRow> GetCategories(long domainId)
		{
			List<CategoryRow> rows = new List<CategoryRow>();
			// A negative domainId is sent as NULL for all domains.
			using (DbDataReader reader = Read("ContentGetCategories", P("@DomainId", domainId < 0 ? null : (object)domainId)))
			{
				while (reader.Read())
				{
					CategoryRow row = new CategoryRow();
					row.Id = Convert.ToInt64(reader.GetValue(0));
					row.DomainId = Convert.ToInt64(reader.GetValue(1));
					row.InternalName = ReadGuid(reader, 2);
					row.Name = ReadString(reader, 3);
					row.ParentId = reader.IsDBNull(4) ? -1 : Convert.ToInt64(reader.GetValue(4));
					// The XML helpers give empty dictionaries for NULL columns, so Names and
					// Attributes are never null in a read row.
					row.Names = NamesFromXml(ReadString(reader, 5));
					row.Attributes = AttributesFromXml(ReadString(reader, 6));
					row.Icon = reader.IsDBNull(7) ? null : (byte[])reader.GetValue(7);
					rows.Add(row);
				}
			}
			return rows;
		}

		/// <summary>
		/// Null names, attributes or icon leave those as they are.
		/// </summary>
		public static void UpdateCategory(long categoryId, LocalizedNameDictionary names, StringDictionary attributes, byte[] icon)
		{
			Execute("ContentUpdateCategory", P("@CategoryId", categoryId), P("@Names", names == null ? null : NamesToXml(names)),
				P("@Attributes", attributes == null ? null : AttributesToXml(attributes)), P("@Icon", icon));
		}

		public static void DeleteCategory(long categoryId)
		{
			Execute("ContentDeleteCategory", P("@CategoryId", categoryId));
		}

		public static long AddParameter(long categoryId, long parentId, CategoryParameter parameter)
		{
			SqlParameter id = Out("@ParameterId");
			// The parameter's Type is stored as @UnitType, and an empty BaseParamName goes as
			// NULL.
			Execute("ContentAddCategoryParameter", P("@CategoryId", categoryId), P("@ParentParameterId", parentId < 0 ? null : (object)parentId),
				P("@InternalName", Str(parameter.InternalName)), P("@DisplayName", parameter.DisplayName), P("@DisplayNameId", Str(parameter.DisplayNameId)),
				P("@UnitType", parameter.Type), P("@NoIndex", parameter.NoIndex), P("@IsOptional", parameter.IsOptional), P("@IsModifier", parameter.IsModifier),
				P("@IsLocalizable", parameter.IsLocalizable), P("@IsDefinitionOnly", parameter.IsDefinitionOnly),
				P("@BaseParamName", parameter.BaseParamName == Guid.Empty ? null : Str(parameter.BaseParamName)),
				P("@Names", NamesToXml(parameter.DisplayNames)), P("@Attributes", AttributesToXml(parameter.Attributes)), id);
			return Convert.ToInt64(id.Value);
		}

		public static List<ParameterRow> GetParameters(long categoryId)
		{
			List<ParameterRow> rows = new List<ParameterRow>();
			using (DbDataReader reader = Read("ContentGetCategoryParameters", P("@CategoryId", categoryId)))
			{
				while (reader.Read())
				{
					ParameterRow row = new ParameterRow();
					row.Id = Convert.ToInt64(reader.GetValue(0));
					row.ParentId = reader.IsDBNull(1) ? -1 : Convert.ToInt64(reader.GetValue(1));
					CategoryParameter parameter = new CategoryParameter();
					// The row id and the parameter's own Id are the same database id.
					parameter.Id = row.Id;
					parameter.InternalName = ReadGuid(reader, 2);
					parameter.DisplayName = ReadString(reader, 3);
					parameter.DisplayNameId = ReadGuid(reader, 4);
					parameter.Type = ReadString(reader, 5);
					parameter.NoIndex = Convert.ToBoolean(reader.GetValue(6));
					parameter.IsOptional = Convert.ToBoolean(reader.GetValue(7));
					parameter.IsModifier = Convert.ToBoolean(reader.GetValue(8));
					parameter.IsLocalizable = Convert.ToBoolean(reader.GetValue(9));
					parameter.IsDefinitionOnly = Convert.ToBoolean(reader.GetValue(10));
					// A NULL base name comes back as Guid.Empty, matching the NULL that
					// AddParameter writes for it.
					parameter.BaseParamName = ReadGuid(reader, 11);
					parameter.DisplayNames = NamesFromXml(ReadString(reader, 12));
					parameter.Attributes = AttributesFromXml(ReadString(reader, 13));
					row.Parameter = parameter;
					rows.Add(row);
				}
			}
			return rows;
		}

		public static void DeleteParameter(long parameterId)
		{
			Execute("ContentDeleteCategoryParameter", P("@ParameterId", parameterId));
		}

		#endregion

		#region Versions

		/// <summary>
		/// The library's content changed: a new table-of-contents version, and the time of it.
		/// </summary>
		public static void ContentChanged()
		{
			// A new random GUID each time, so every change gives a version that differs from all
			// earlier ones. The time is UTC in the round-trip "o" format with the invariant
			// culture, so it reads the same on any machine.
			KnowledgeMasters.SetKnowledgeOption(TOC_VERSION_OPTION, Guid.NewGuid().ToString());
			KnowledgeMasters.SetKnowledgeOption(LAST_UPDATED_OPTION, DateTime.UtcNow.ToString("o", CultureInfo.InvariantCulture));
		}

		public static Guid GetTableOfContentsVersion()
		{
			string version = KnowledgeMasters.GetKnowledgeOption(TOC_VERSION_OPTION);
			// A missing option gives Guid.Empty; text that is not a GUID makes the constructor
			// throw FormatException.
			return version == null ? Guid.Empty : new Guid(version);
		}

		#endregion

		#region Helpers

		/// <summary>
		/// For example, the entry "en" → "Bolt" becomes &lt;Names&gt;&lt;Name
		/// lang="en"&gt;Bolt&lt;/Name&gt;&lt;/Names&gt;; a null dictionary gives null, which P
		/// sends as NULL.
		/// </summary>
		internal static string NamesToXml(LocalizedNameDictionary names)
		{
			if (names == null)
				return null;
			XmlDocument doc = new XmlDocument();
			XmlElement root = doc.CreateElement("Names");
			doc.AppendChild(root);
			// Keys and values are cast to string, so entries of any other type throw
			// InvalidCastException.
			foreach (DictionaryEntry entry in names)
			{
				XmlElement name = doc.CreateElement("Name");
				name.SetAttribute("lang", (string)entry.Key);
				name.InnerText = (string)entry.Value;
				root.AppendChild(name);
			}
			return doc.OuterXml;
		}

		internal static LocalizedNameDictionary NamesFromXml(string xml)
		{
			LocalizedNameDictionary names = new LocalizedNameDictionary();
			if (xml == null || xml.Length == 0)
				return names;
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(xml);
			// Only direct Name children of the root element are read; any other elements are
			// ignored.
			foreach (XmlElement name in doc.DocumentElement.SelectNodes("Name"))
				names.Add(name.GetAttribute("lang"), name.InnerText);
			return names;
		}

		internal static string AttributesToXml(StringDictionary attributes)
		{
			if (attributes == null)
				return null;
			XmlDocument doc = new XmlDocument();
			XmlElement root = doc.CreateElement("Attributes");
			doc.AppendChild(root);
			// StringDictionary keeps its keys in lower case, so an attribute added as "Color" is
			// written and read back as "color".
			foreach (DictionaryEntry entry in attributes)
			{
				XmlElement attribute = doc.CreateElement("Attribute");
				attribute.SetAttribute("name", (string)entry.Key);
				attribute.InnerText = (string)entry.Value;
				root.AppendChild(attribute);
			}
			return doc.OuterXml;
		}

		internal static StringDictionary AttributesFromXml(string xml)
		{
			StringDictionary attributes = new StringDictionary();
			if (xml == null || xml.Length == 0)
				return attributes;
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(xml);
			foreach (XmlElement attribute in doc.DocumentElement.SelectNodes("Attribute"))
				attributes.Add(attribute.GetAttribute("name"), attribute.InnerText);
			return attributes;
		}

		private static string Str(Guid id)
		{
			// The default "D" format: 36 lowercase hex characters with hyphens.
			return id.ToString();
		}

		private static Guid ReadGuid(DbDataReader reader, int i)
		{
			if (reader.IsDBNull(i))
				return Guid.Empty;
			object value = reader.GetValue(i);
			// Works both for uniqueidentifier columns, which arrive as Guid, and for text columns,
			// which are parsed.
			return value is Guid ? (Guid)value : new Guid(value.ToString());
		}

		private static string ReadString(DbDataReader reader, int i)
		{
			// The invariant culture keeps numbers and dates formatted the same whatever the
			// thread's culture is.
			return reader.IsDBNull(i) ? null : Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture);
		}

		private static SqlParameter P(string name, object value)
		{
			SqlParameter parameter = new SqlParameter();
			parameter.ParameterName = name;
			// ADO.NET treats a parameter whose Value is null as not supplied, so null is turned
			// into DBNull.Value to send SQL NULL.
			parameter.Value = value == null ? DBNull.Value : value;
			return parameter;
		}

		private static SqlParameter Out(string name)
		{
			// BigInt matches the Convert.ToInt64 the callers apply to the returned value.
			SqlParameter parameter = new SqlParameter(name, SqlDbType.BigInt);
			parameter.Direction = ParameterDirection.Output;
			return parameter;
		}

		private static void Execute(string procedure, params SqlParameter[] parameters)
		{
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, procedure, parameters);
		}

		private static DbDataReader Read(string procedure, params SqlParameter[] parameters)
		{
			// The caller owns the reader and must dispose it, as each caller here does with using.
			return SqlAccess.ExecuteReader(CommandType.StoredProcedure, procedure, parameters);
		}

		#endregion
	}
}
