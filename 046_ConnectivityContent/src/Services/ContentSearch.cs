/*
 * Evaluates a ContentQuery against every family in the store and builds an XML answer. Run
 * validates the query, reads all family property rows once and groups them by family, then tests
 * each family against all constraints (a logical AND). Each family that passes gets an element
 * listing the values of the return fields. Candidates picks the property rows a field refers to,
 * and both the constraint test and the return output use it. Matches can widen a category
 * constraint through AddSubcategories, then tries every candidate row against every value through
 * Compare.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Xml;

using Connectivity.Core.Exceptions;
using Connectivity.Content.DataAccess;
using Connectivity.Content.Objects;

namespace Connectivity.Content.Services
{
	/// <summary>
	/// Runs a content query over the library's families and their properties. The answer:
	/// &lt;SearchResults count="n" lang=".."&gt;&lt;Family FamilyId RevisionId Name&gt;&lt;Property
	/// name value [index]/&gt;...&lt;/Family&gt;...&lt;/SearchResults&gt;, a Property per value of
	/// each return field (named by its alias when it has one).
	/// </summary>
	internal static class ContentSearch
	{
		/// <summary>
		/// The categories list is used only when recurse is true, to expand category constraints.
		/// The method returns the root element, whose OwnerDocument is the new document.
		/// </summary>
		public static XmlNode Run(ContentQuery query, bool recurse, List<ContentStore.CategoryRow> categories)
		{
			// A null or blank maxResults leaves 0, meaning no limit. A negative number also parses
			// and likewise means no limit, because only values above 0 stop the loop. Text that
			// does not parse after trimming, such as "ten", throws.
			int maxResults = 0;
			if (query.maxResults != null && query.maxResults.Trim().Length > 0 &&
				!int.TryParse(query.maxResults.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out maxResults))
			{
				throw new CoreException(CoreErrCodes.IllegalInputParam, "maxResults");
			}
			// Missing arrays become empty. With no constraints every family matches.
			QueryConstraint[] constraints = query.constraintFields == null ? new QueryConstraint[0] : query.constraintFields;
			QueryReturn[] returns = query.returnFields == null ? new QueryReturn[0] : query.returnFields;
			foreach (QueryConstraint constraint in constraints)
			{
				// A null constraint or one without a property name rejects the whole query before
				// any data is read.
				if (constraint == null || constraint.property == null || constraint.property.Length == 0)
					throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// All property rows are loaded in one call and bucketed by FamilyId, so each family's
			// lookup is a dictionary hit instead of a store query.
			Dictionary<Guid, List<ContentStore.PropertyRow>> properties = new Dictionary<Guid, List<ContentStore.PropertyRow>>();
			foreach (ContentStore.PropertyRow row in ContentStore.GetAllFamilyProperties())
			{
				List<ContentStore.PropertyRow> list;
				if (!properties.TryGetValue(row.FamilyId, out list))
					properties[row.FamilyId] = list = new List<ContentStore.PropertyRow>();
				list.Add(row);
			}

			XmlDocument doc = new XmlDocument();
			XmlElement results = doc.CreateElement("SearchResults");
			doc.AppendChild(results);
			if (query.lang != null)
				results.SetAttribute("lang", query.lang);
			int count = 0;
			foreach (ContentStore.ObjectRow family in ContentStore.GetObjects(Guid.Empty, ContentService.FamilyTypeName, false))
			{
				// The check runs before the next family is tested, so count only ever counts
				// emitted families. With maxResults 5, the loop stops as soon as five families
				// have been added.
				if (maxResults > 0 && count >= maxResults)
					break;
				List<ContentStore.PropertyRow> familyProperties;
				// A family with no property rows gets an empty list, so it fails any constraint,
				// since Matches finds no candidates.
				if (!properties.TryGetValue(family.ObjectId, out familyProperties))
					familyProperties = new List<ContentStore.PropertyRow>();
				bool matches = true;
				foreach (QueryConstraint constraint in constraints)
				{
					if (!Matches(constraint, familyProperties, recurse, categories))
					{
						matches = false;
						break;
					}
				}
				if (!matches)
					continue;

				XmlElement element = doc.CreateElement("Family");
				element.SetAttribute("FamilyId", family.ObjectId.ToString());
				element.SetAttribute("RevisionId", family.VersionId.ToString());
				if (family.Name != null)
					element.SetAttribute("Name", family.Name);
				foreach (QueryReturn field in returns)
				{
					// Unlike constraints, a return field with no property name is skipped
					// silently.
					if (field == null || field.property == null)
						continue;
					// A field can yield several rows, for example one per index, and each becomes
					// its own Property element.
					foreach (ContentStore.PropertyRow property in Candidates(field, familyProperties))
					{
						XmlElement value = doc.CreateElement("Property");
						value.SetAttribute("name", field.ResultName);
						if (field.ReturnedAs != null)
							value.SetAttribute("returnAs", field.ReturnedAs);
						if (property.Index != null && property.Index.Length > 0)
							value.SetAttribute("index", property.Index);
						value.SetAttribute("value", property.Value);
						element.AppendChild(value);
					}
				}
				results.AppendChild(element);
				count++;
			}
			// Set after the loop, so the attribute reflects the final number of emitted families.
			results.SetAttribute("count", count.ToString(CultureInfo.InvariantCulture));
			return results;
		}

		/// <summary>
		/// The family's properties a field names: of its kind (Unspecified: the family's if it has
		/// one of the name, else the members'), at the field's index if it names one.
		/// </summary>
		private static List<ContentStore.PropertyRow> Candidates(QueryField field, List<ContentStore.PropertyRow> properties)
		{
			// Rows whose Kind is "member" go to one bucket and every other Kind goes to the family
			// bucket.
			List<ContentStore.PropertyRow> family = new List<ContentStore.PropertyRow>();
			List<ContentStore.PropertyRow> member = new List<ContentStore.PropertyRow>();
			foreach (ContentStore.PropertyRow property in properties)
			{
				// Property names match without regard to case.
				if (String.Compare(property.Name, field.property, true, CultureInfo.InvariantCulture) != 0)
					continue;
				// The index, when the field gives one, must match exactly, including case.
				if (field.propertyIndex != null && field.propertyIndex.Length > 0 && property.Index != field.propertyIndex)
					continue;
				(property.Kind == "member" ? member : family).Add(property);
			}
			switch (field.type)
			{
				case QueryFieldType.Family:
					return family;
				case QueryFieldType.Member:
					return member;
				default:
					// Unspecified prefers the family's own rows and falls back to members' rows
					// only when there are none.
					return family.Count > 0 ? family : member;
			}
		}

		private static bool Matches(QueryConstraint constraint, List<ContentStore.PropertyRow> properties, bool recurse, List<ContentStore.CategoryRow> categories)
		{
			// The Values array wins over Value_Deprecated, and the latter is read only when the
			// array is null.
			List<string> values = new List<string>();
			if (constraint.Values != null)
				values.AddRange(constraint.Values);
			else if (constraint.Value_Deprecated != null)
				values.Add(constraint.Value_Deprecated);
			QueryOperator op = constraint.@operator;
			// Every operator except IN uses only the first value, so extra values are dropped.
			if (op != QueryOperator.IsOneOf && values.Count > 1)
				values.RemoveRange(1, values.Count - 1);

			// A category constraint with recurse also takes the category's subcategories.
			if (recurse && String.Compare(constraint.property, ContentService.CategoryProperty, true, CultureInfo.InvariantCulture) == 0 &&
				(op == QueryOperator.Equals || op == QueryOperator.IsOneOf))
			{
				// Equals is turned into IN so that the category and all of its descendants each
				// count as a match. For example, "Fasteners" with child "Bolts" and grandchild
				// "Hex" becomes [Fasteners, Bolts, Hex].
				op = QueryOperator.IsOneOf;
				// The loop walks a snapshot, because AddSubcategories appends to values while it
				// runs.
				foreach (string value in values.ToArray())
					AddSubcategories(value, categories, values);
			}

			// A constraint passes if any candidate row equals or satisfies any value.
			foreach (ContentStore.PropertyRow property in Candidates(constraint, properties))
			{
				foreach (string value in values)
				{
					if (Compare(property.Value, op, value, constraint.tolerance))
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// A name can match categories in several domains, but children are taken only from the
		/// same domain as their parent. The names.Contains test stops a name from being added or
		/// expanded twice, so the recursion ends.
		/// </summary>
		private static void AddSubcategories(string name, List<ContentStore.CategoryRow> categories, List<string> names)
		{
			foreach (ContentStore.CategoryRow category in categories)
			{
				if (category.Name != name)
					continue;
				foreach (ContentStore.CategoryRow child in categories)
				{
					if (child.ParentId == category.Id && child.DomainId == category.DomainId && !names.Contains(child.Name))
					{
						names.Add(child.Name);
						AddSubcategories(child.Name, categories, names);
					}
				}
			}
		}

		/// <summary>
		/// Numbers compare as numbers (Equals within the tolerance), other text without regard to
		/// case; LIKE takes % or * for any text and _ or ? for one character.
		/// </summary>
		private static bool Compare(string actual, QueryOperator op, string wanted, double tolerance)
		{
			// A missing value on either side never matches, whatever the operator.
			if (actual == null || wanted == null)
				return false;
			if (op == QueryOperator.Like)
			{
				// Regex.Escape turns * and ? into \* and \? but leaves % and _ alone, hence the
				// mixed replacements. For example, "M?0%" becomes ^M.0.*$.
				string pattern = "^" + Regex.Escape(wanted).Replace("%", ".*").Replace("\\*", ".*").Replace("_", ".").Replace("\\?", ".") + "$";
				return Regex.IsMatch(actual, pattern, RegexOptions.IgnoreCase | RegexOptions.Singleline);
			}
			// w needs an initial value because the && can skip its TryParse.
			double a, w = 0;
			int order;
			// Numeric comparison applies only when both sides parse as invariant-culture numbers.
			// Otherwise, "10mm" against "9mm" compares as text and sorts before it.
			bool numbers = double.TryParse(actual, NumberStyles.Float, CultureInfo.InvariantCulture, out a) &&
				double.TryParse(wanted, NumberStyles.Float, CultureInfo.InvariantCulture, out w);
			if (numbers)
			{
				// With the default tolerance of 0 this is exact equality. With 0.05, "10.02"
				// equals "10".
				if (op == QueryOperator.Equals || op == QueryOperator.IsOneOf)
					return Math.Abs(a - w) <= Math.Abs(tolerance);
				order = a.CompareTo(w);
			}
			else
			{
				order = String.Compare(actual, wanted, true, CultureInfo.InvariantCulture);
			}
			switch (op)
			{
				case QueryOperator.LessThan: return order < 0;
				case QueryOperator.LessThanOrEqual: return order <= 0;
				case QueryOperator.GreaterThan: return order > 0;
				case QueryOperator.GreaterThanOrEqual: return order >= 0;
				// Equals and IN on text land here and match when the two strings are equal
				// ignoring case.
				default: return order == 0;
			}
		}
	}
}
