/*
 * Builds a tree of domains, categories and families, merges several such trees, and turns one into
 * XML. Build first groups the families by the value of their category property. It then walks the
 * visible domains and, for each category, collects the families whose value equals the category's
 * Name, recursing through its subcategories. Merge folds tables together level by level and hashes
 * their versions into one Guid. ToXml serializes a table through XmlSerializer and reloads it as a
 * DOM.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

using Connectivity.Content.DataAccess;
using Connectivity.Content.Objects;

namespace Connectivity.Content.Services
{
	/// <summary>
	/// Builds a library's table of contents: each visible domain, its category tree (display names
	/// in the language asked for) and, under each category, the families whose "Category" property
	/// names it; FamilyCount counts a category's families and those of its subcategories.
	/// </summary>
	internal static class ContentToc
	{
		public static TableOfContents Build(string lang, long libraryId)
		{
			TableOfContents toc = new TableOfContents();
			toc.Version = ContentStore.GetTableOfContentsVersion();
			toc.Language = lang;

			// The key is the raw category property value, compared ordinally, so it matches a
			// category's Name only exactly, case included.
			Dictionary<string, List<TocFamily>> filed = new Dictionary<string, List<TocFamily>>(StringComparer.Ordinal);
			Dictionary<Guid, ContentStore.ObjectRow> families = new Dictionary<Guid, ContentStore.ObjectRow>();
			// Keyed by ObjectId, so a repeated id keeps the last row; property rows whose family
			// is not in this map are dropped below.
			foreach (ContentStore.ObjectRow family in ContentStore.GetObjects(Guid.Empty, ContentService.FamilyTypeName, false))
				families[family.ObjectId] = family;
			foreach (ContentStore.PropertyRow property in ContentStore.GetAllFamilyProperties())
			{
				ContentStore.ObjectRow family;
				// Skips rows that are not family properties, that are not the category property,
				// or whose value is null.
				if (property.Kind != "family" || property.Name != ContentService.CategoryProperty || property.Value == null ||
					!families.TryGetValue(property.FamilyId, out family))
				{
					continue;
				}
				List<TocFamily> list;
				if (!filed.TryGetValue(property.Value, out list))
					filed[property.Value] = list = new List<TocFamily>();
				TocFamily entry = new TocFamily();
				entry.LibraryId = libraryId;
				entry.FamilyId = family.ObjectId;
				entry.RevisionId = family.VersionId;
				entry.Name = family.Name;
				list.Add(entry);
			}

			// Read once and reused for every domain and every level of the recursion.
			List<ContentStore.CategoryRow> categories = ContentStore.GetCategories(-1);
			foreach (ContentStore.DomainRow domain in ContentStore.GetDomains())
			{
				if (domain.Hidden)
					continue;
				TocEntry entry = new TocEntry();
				entry.Kind = "Domain";
				entry.Name = domain.Name;
				entry.DisplayName = domain.Name;
				foreach (ContentStore.CategoryRow category in categories)
				{
					// A category whose ParentId is negative is top-level in its domain; deeper
					// ones are reached through CategoryEntry.
					if (category.DomainId == domain.Id && category.ParentId < 0)
						entry.Children.Add(CategoryEntry(category, categories, filed, lang));
				}
				// Each child's count already includes its subcategories, so summing the top level
				// is enough.
				foreach (TocEntry child in entry.Children)
					entry.FamilyCount += child.FamilyCount;
				toc.Entries.Add(entry);
			}
			return toc;
		}

		private static TocEntry CategoryEntry(ContentStore.CategoryRow category, List<ContentStore.CategoryRow> categories, Dictionary<string, List<TocFamily>> filed, string lang)
		{
			TocEntry entry = new TocEntry();
			entry.Kind = "Category";
			entry.Name = category.Name;
			entry.DisplayName = category.Names.GetName(lang, category.Name);
			entry.InternalName = category.InternalName;
			List<TocFamily> families;
			// Matching is by Name, so two categories with the same Name list the same families; a
			// category with none gets an empty list and a count of 0.
			if (filed.TryGetValue(category.Name, out families))
				entry.Families.AddRange(families);
			entry.FamilyCount = entry.Families.Count;
			// Every call scans the whole category list for children. For example, a category with
			// 2 families and one child with 3 ends with FamilyCount 2 + 3 = 5.
			foreach (ContentStore.CategoryRow child in categories)
			{
				if (child.ParentId == category.Id)
				{
					TocEntry childEntry = CategoryEntry(child, categories, filed, lang);
					entry.Children.Add(childEntry);
					entry.FamilyCount += childEntry.FamilyCount;
				}
			}
			return entry;
		}

		/// <summary>
		/// One table of several: entries of the same kind and name at the same place are one; the
		/// version is made from the versions merged.
		/// </summary>
		public static TableOfContents Merge(string lang, List<TableOfContents> tocs)
		{
			TableOfContents merged = new TableOfContents();
			merged.Language = lang;
			StringBuilder versions = new StringBuilder();
			foreach (TableOfContents toc in tocs)
			{
				// Versions are concatenated in list order, so the same tables in another order
				// give a different hash.
				versions.Append(toc.Version.ToString());
				MergeEntries(merged.Entries, toc.Entries);
			}
			using (MD5 md5 = MD5.Create())
			{
				// An MD5 digest is 16 bytes, exactly the length the Guid constructor takes.
				merged.Version = new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(versions.ToString())));
			}
			return merged;
		}

		private static void MergeEntries(List<TocEntry> into, List<TocEntry> entries)
		{
			foreach (TocEntry entry in entries)
			{
				// Entries match only on Kind and Name. DisplayName and InternalName come from the
				// first table that has the entry, and families are appended without removing
				// duplicates.
				TocEntry same = into.Find(delegate(TocEntry e) { return e.Kind == entry.Kind && e.Name == entry.Name; });
				if (same == null)
				{
					same = new TocEntry();
					same.Kind = entry.Kind;
					same.Name = entry.Name;
					same.DisplayName = entry.DisplayName;
					same.InternalName = entry.InternalName;
					into.Add(same);
				}
				same.Families.AddRange(entry.Families);
				// Counts are summed, so the merged count equals the total of the counts merged.
				same.FamilyCount += entry.FamilyCount;
				MergeEntries(same.Children, entry.Children);
			}
		}

		public static XmlNode ToXml(TableOfContents toc)
		{
			XmlDocument doc = new XmlDocument();
			using (StringWriter writer = new StringWriter())
			{
				new XmlSerializer(typeof(TableOfContents)).Serialize(writer, toc);
				// Serializes to text and parses it back. The returned element belongs to this new
				// XmlDocument, so another document must import it before inserting it.
				doc.LoadXml(writer.ToString());
			}
			return doc.DocumentElement;
		}
	}
}
