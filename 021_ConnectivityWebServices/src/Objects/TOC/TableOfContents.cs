/*
 * Builds an XML-serializable copy of a service table of contents. The TableOfContents constructor
 * copies the version and language and passes the entry list to TocEntry.ToArray, which constructs
 * a TocEntry for each entry. Each TocEntry copies its families into TocFamily objects and calls
 * ToArray again for its children, so the whole tree is copied depth first at construction. Scalar
 * fields become attributes, while families and child entries become repeated Family and Entry
 * elements inside their parent.
 */
using System;

namespace Connectivity.Web.Services.Objects.TOC
{
	/// <summary>
	/// XML form of an engine TableOfContents: its version, language and entries (domains, with
	/// their category trees and the families filed under each category).
	/// </summary>
	[System.Xml.Serialization.XmlType("TableOfContents")]
	public class TableOfContents
	{
		private Guid m_version;
		private string m_language;
		private TocEntry[] m_entries;

		public TableOfContents()
		{
		}

		public TableOfContents(Connectivity.Content.Objects.TableOfContents svcObj)
		{
			// Only the root checks for null. The TocEntry and TocFamily constructors read their
			// source directly, so a null entry or family throws NullReferenceException instead of
			// XmlSerializeException.
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.TableOfContents));
			m_version = svcObj.Version;
			m_language = svcObj.Language;
			// Entries must not be null because ToArray reads its Count. An empty list gives an
			// empty array.
			m_entries = TocEntry.ToArray(svcObj.Entries);
		}

		[System.Xml.Serialization.XmlAttribute("Version")]
		public Guid Version { get { return m_version; } set { m_version = value; } }

		/// <summary>
		/// In the XML the attribute is named lang, not Language.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("lang")]
		public string Language { get { return m_language; } set { m_language = value; } }

		[System.Xml.Serialization.XmlElement("Entry")]
		public TocEntry[] Entries { get { return m_entries; } set { m_entries = value; } }
	}

	/// <summary>
	/// A domain or category of a table of contents.
	/// </summary>
	[System.Xml.Serialization.XmlType("TocEntry")]
	public class TocEntry
	{
		private string m_kind;
		private string m_name;
		private string m_displayName;
		private Guid m_internalName;
		/// <summary>
		/// Copied as given and not computed from Families, so nothing here keeps the two equal.
		/// </summary>
		private int m_familyCount;
		private TocFamily[] m_families;
		private TocEntry[] m_children;

		public TocEntry()
		{
		}

		public TocEntry(Connectivity.Content.Objects.TocEntry svcObj)
		{
			m_kind = svcObj.Kind;
			m_name = svcObj.Name;
			m_displayName = svcObj.DisplayName;
			m_internalName = svcObj.InternalName;
			m_familyCount = svcObj.FamilyCount;
			// Families are indexed by position into an array sized from Count, so a null Families
			// list throws here.
			m_families = new TocFamily[svcObj.Families.Count];
			for (int i = 0; i < m_families.Length; i++)
				m_families[i] = new TocFamily(svcObj.Families[i]);
			// Children go through the same ToArray recursively, so even a leaf entry needs a
			// Children list that is not null, though it can be empty.
			m_children = ToArray(svcObj.Children);
		}

		/// <summary>
		/// Internal so that TableOfContents can reuse it for the top-level list. The output keeps
		/// the input order.
		/// </summary>
		internal static TocEntry[] ToArray(System.Collections.Generic.List<Connectivity.Content.Objects.TocEntry> svcObjs)
		{
			TocEntry[] entries = new TocEntry[svcObjs.Count];
			for (int i = 0; i < entries.Length; i++)
				entries[i] = new TocEntry(svcObjs[i]);
			return entries;
		}

		[System.Xml.Serialization.XmlAttribute("Kind")]
		public string Kind { get { return m_kind; } set { m_kind = value; } }

		[System.Xml.Serialization.XmlAttribute("Name")]
		public string Name { get { return m_name; } set { m_name = value; } }

		[System.Xml.Serialization.XmlAttribute("DisplayName")]
		public string DisplayName { get { return m_displayName; } set { m_displayName = value; } }

		[System.Xml.Serialization.XmlAttribute("InternalName")]
		public Guid InternalName { get { return m_internalName; } set { m_internalName = value; } }

		[System.Xml.Serialization.XmlAttribute("FamilyCount")]
		public int FamilyCount { get { return m_familyCount; } set { m_familyCount = value; } }

		[System.Xml.Serialization.XmlElement("Family")]
		public TocFamily[] Families { get { return m_families; } set { m_families = value; } }

		/// <summary>
		/// Both arrays are written as repeated elements directly inside the entry, with no wrapper
		/// element around them.
		/// </summary>
		[System.Xml.Serialization.XmlElement("Entry")]
		public TocEntry[] Children { get { return m_children; } set { m_children = value; } }
	}

	/// <summary>
	/// A family of a table of contents, with the library it is in.
	/// </summary>
	[System.Xml.Serialization.XmlType("TocFamily")]
	public class TocFamily
	{
		private long m_libraryId;
		private Guid m_familyId;
		private Guid m_revisionId;
		private string m_name;

		public TocFamily()
		{
		}

		/// <summary>
		/// Copies four values and keeps no reference to the service object.
		/// </summary>
		public TocFamily(Connectivity.Content.Objects.TocFamily svcObj)
		{
			m_libraryId = svcObj.LibraryId;
			m_familyId = svcObj.FamilyId;
			m_revisionId = svcObj.RevisionId;
			m_name = svcObj.Name;
		}

		[System.Xml.Serialization.XmlAttribute("LibraryId")]
		public long LibraryId { get { return m_libraryId; } set { m_libraryId = value; } }

		[System.Xml.Serialization.XmlAttribute("FamilyId")]
		public Guid FamilyId { get { return m_familyId; } set { m_familyId = value; } }

		[System.Xml.Serialization.XmlAttribute("RevisionId")]
		public Guid RevisionId { get { return m_revisionId; } set { m_revisionId = value; } }

		[System.Xml.Serialization.XmlAttribute("Name")]
		public string Name { get { return m_name; } set { m_name = value; } }
	}
}
