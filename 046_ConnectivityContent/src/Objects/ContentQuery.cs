using System;
using System.Xml.Serialization;

namespace Connectivity.Content.Objects
{
	/// <summary>
	/// Which properties a query field names: the family's own, its members', or (Unspecified) the
	/// family's when it has one of that name, else its members'.
	/// </summary>
	public enum QueryFieldType
	{
		Unspecified,
		[XmlEnum("family")] Family,
		[XmlEnum("member")] Member
	}

	public enum QueryOperator
	{
		[XmlEnum("EQ")] Equals = 0,
		[XmlEnum("LIKE")] Like = 1,
		[XmlEnum("LT")] LessThan = 2,
		[XmlEnum("LE")] LessThanOrEqual = 3,
		[XmlEnum("GT")] GreaterThan = 4,
		[XmlEnum("GE")] GreaterThanOrEqual = 5,
		[XmlEnum("IN")] IsOneOf = 6
	}

	/// <summary>
	/// A content query (Search2, and the XML of Search: a ContentQuery element, attribute recurse).
	/// maxResults is text: empty or "0" is no limit.
	/// </summary>
	[Serializable]
	[XmlRoot("ContentQuery")]
	public class ContentQuery
	{
		[XmlElement("constraint")]
		public QueryConstraint[] constraintFields;
		[XmlElement("return")]
		public QueryReturn[] returnFields;
		[XmlAttribute("maxResults")]
		public string maxResults;
		[XmlAttribute("lang")]
		public string lang;
	}

	[Serializable]
	public class QueryField
	{
		[XmlAttribute]
		public QueryFieldType type;
		[XmlIgnore]
		public bool typeSpecified;
		[XmlAttribute("property")]
		public string property;
		[XmlAttribute("propertyAlias")]
		public string propertyAlias;
		[XmlAttribute("propertyIndex")]
		public string propertyIndex;
		[XmlIgnore]
		public string QueryAlias;
		[XmlIgnore]
		public int ParamId;

		/// <summary>
		/// The name the field's values are returned under.
		/// </summary>
		[XmlIgnore]
		public string ResultName
		{
			get { return propertyAlias != null && propertyAlias.Length > 0 ? propertyAlias : property; }
		}
	}

	[Serializable]
	public class QueryConstraint : QueryField
	{
		[XmlAttribute("value")]
		public string Value_Deprecated;
		[XmlAttribute("valueReference")]
		public string valueReference;
		[XmlAttribute("operator")]
		public QueryOperator @operator;
		[XmlIgnore]
		public bool operatorSpecified;
		[XmlAttribute("tag")]
		public string Tag;
		[XmlElement("value")]
		public string[] Values;
		[XmlAttribute("tolerance")]
		public double tolerance;
	}

	[Serializable]
	public class QueryReturn : QueryField
	{
		[XmlAttribute("referencedAs")]
		public string referencedAs;
		[XmlAttribute("returnAs")]
		public string ReturnedAs;
	}
}
