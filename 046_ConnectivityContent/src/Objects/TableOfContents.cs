using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Connectivity.Content.Objects
{
	/// <summary>
	/// The table of contents of one library, or of several merged: its version, its language and
	/// the visible domains, each with its category tree and the families filed under each category.
	/// </summary>
	[Serializable]
	[XmlRoot("TableOfContents")]
	public class TableOfContents
	{
		[XmlAttribute("Version")]
		public Guid Version;
		[XmlAttribute("lang")]
		public string Language;
		[XmlElement("Entry")]
		public List<TocEntry> Entries = new List<TocEntry>();
	}

	/// <summary>
	/// A domain (Kind "Domain") or a category (Kind "Category") of a table of contents.
	/// </summary>
	[Serializable]
	public class TocEntry
	{
		[XmlAttribute("Kind")]
		public string Kind;
		[XmlAttribute("Name")]
		public string Name;
		[XmlAttribute("DisplayName")]
		public string DisplayName;
		[XmlAttribute("InternalName")]
		public Guid InternalName;
		/// <summary>
		/// Families of this category and of all its subcategories.
		/// </summary>
		[XmlAttribute("FamilyCount")]
		public int FamilyCount;
		[XmlElement("Family")]
		public List<TocFamily> Families = new List<TocFamily>();
		[XmlElement("Entry")]
		public List<TocEntry> Children = new List<TocEntry>();
	}

	[Serializable]
	public class TocFamily
	{
		[XmlAttribute("LibraryId")]
		public long LibraryId;
		[XmlAttribute("FamilyId")]
		public Guid FamilyId;
		[XmlAttribute("RevisionId")]
		public Guid RevisionId;
		[XmlAttribute("Name")]
		public string Name;
	}
}
