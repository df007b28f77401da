namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Specifies the type of query field represented by this
	/// object.
	/// </summary>
	public enum QueryFieldType
	{
		/// <summary>
		/// If Unspecified is used, the QueryService will attempt
		/// to automatically determine what type of field is
		/// being referenced.
		/// </summary>
		Unspecified,

		/// <summary>
		/// If Family is used, the query service will attempt to
		/// retrieve a Family attribute, even if there is a Member
		/// attribute with the same name.
		/// </summary>
		[System.Xml.Serialization.XmlEnum("family")]
		Family,

		/// <summary>
		/// If member is used, the query service will attempt to
		/// retrieve a Member attribute, even if there is a Family
		/// attribute with the same name.
		/// </summary>
		[System.Xml.Serialization.XmlEnum("member")]
		Member
	}

	/// <summary>
	/// Defines a field in a query.  A field could be a constraint or a return field.
	/// </summary>
	/// <remarks>
	/// Complex query fields can be aliased.  Note that an alias cannot have the same name as the
	/// given property name.
	/// </remarks>
	[System.Xml.Serialization.XmlInclude(typeof(QueryReturn))]
	[System.Xml.Serialization.XmlInclude(typeof(QueryConstraint))]
	public class QueryField {

		/// <summary>
		/// The type of the query field, see QueryFieldType
		/// </summary>
		[System.Xml.Serialization.XmlAttribute]
		public QueryFieldType type;

		/// <summary>
		/// If set to true, the type is specified and should be used.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public bool typeSpecified = false;

		/// <summary>
		/// The name of the query property being queried.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("property")]
		public string property;

		/// <summary>
		/// The alias to use for the given property.  If this value is non-null and
		/// non-empty, any objects returned will use the alias specified for
		/// the property name on the returned object.
		/// </summary>
		/// <remarks>
		/// A queryAlias must be unique within the constraints and return fields
		/// specified.
		/// </remarks>
		[System.Xml.Serialization.XmlAttribute("propertyAlias")]
		public string propertyAlias;
		
		/// <summary>
		/// If this value is non-null and valid, this constraint or return
		/// field will be applied to the property with the given index.  Currently,
		/// this is only valid for family or member fields, since these are
		/// arrays of data.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("propertyIndex")]
		public string propertyIndex;

		/// <summary>
		/// Contains the generated alias for this field as it was registered
		/// in a ComplexQuery.  This field is used by the service to registed
		/// the alias with the constraint, so it can properly make use of
		/// it.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public string QueryAlias = null;

		/// <summary>
		/// Like QueryAlias, this is excluded from XML, so a client can never set it. It carries
		/// only a value assigned in process, which ToServiceObjectHelper copies across.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public int ParamId;

		/// <summary>
		/// Converts a QueryField to a Content.Objects.QueryField.
		/// </summary>
		/// <param name="svcField">The Content.Objects.QueryField 
		/// to copy the data into.</param>
		/// <param name="field">
		/// The QueryField to convert.  The data is copied out of
		/// this object into the svcField object.
		/// </param>
		public static void ToServiceObjectHelper(Connectivity.Content.Objects.QueryField svcField, QueryField field)
		{
			// Only Family and Member map directly. Unspecified, and any undefined integer cast to
			// QueryFieldType, become Unspecified on the engine side.
			switch(field.type)
			{
				case QueryFieldType.Family:
					svcField.type = Connectivity.Content.Objects.QueryFieldType.Family;
					break;
				case QueryFieldType.Member:
					svcField.type = Connectivity.Content.Objects.QueryFieldType.Member;
					break;
				default:
					svcField.type = Connectivity.Content.Objects.QueryFieldType.Unspecified;
					break;
			}
			// typeSpecified follows the XmlSerializer "Specified" convention and stays false when
			// the type attribute is absent. Passing it on keeps an explicit type distinguishable
			// from the default Unspecified value.
			svcField.typeSpecified = field.typeSpecified;
			svcField.property = field.property;
			svcField.propertyAlias = field.propertyAlias;
			svcField.propertyIndex = field.propertyIndex;
			// QueryAlias and ParamId never come from XML. They are copied so that values set in
			// process reach the engine object.
			svcField.QueryAlias = field.QueryAlias;
			svcField.ParamId = field.ParamId;
		}
	}

	/// <summary>
	/// The operator to use when attempting to make the constraint
	/// </summary>
	public enum QueryOperator
	{
		/// <summary>
		/// The constraint is simply an "=" comparison
		/// </summary>
		[System.Xml.Serialization.XmlEnum("EQ")]Equals = 0,
		
		/// <summary>
		/// The constraint is a LIKE constraint, only valid on text
		/// fields.
		/// </summary>
		[System.Xml.Serialization.XmlEnum("LIKE")]Like = 1,
		
		/// <summary>
		/// The constraint is a "&lt;" constraint
		/// </summary>
		[System.Xml.Serialization.XmlEnum("LT")]LessThan = 2,
		
		/// <summary>
		/// The constraint is a "&lt;=" constraint
		/// </summary>
		[System.Xml.Serialization.XmlEnum("LE")]LessThanOrEqual = 3,
		
		/// <summary>
		/// The constraint is a "&gt;" constraint
		/// </summary>
		[System.Xml.Serialization.XmlEnum("GT")]GreaterThan = 4,
		
		/// <summary>
		/// The constraint is a "&gt;=" constraint
		/// </summary>
		[System.Xml.Serialization.XmlEnum("GE")]GreaterThanOrEqual = 5,

		[System.Xml.Serialization.XmlEnum("IN")]IsOneOf = 6
	}

	/// <summary>
	/// Contains a constraint to use in a ContentQuery.
	/// </summary>
	public class QueryConstraint : QueryField
	{
		/// <summary>
		/// The value of the constraint
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("value")]
		public string Value_Deprecated;

		/// <summary>
		/// A reference to a value in the session rather than a value
		/// embedded inline in the filter.  To get this working, you must
		/// have register the referenced value with SessionManager.AddDefinition.
		/// </summary>
		/// <remarks>
		/// If this is set to a non-empty value, the value will be ignored,
		/// and the value registered in the session will be used.
		/// Similarly, if the value is not found within the session, the
		/// value will be used.
		/// 
		/// This is nessesary because URLs don't work for filters
		/// containing deep references.
		/// </remarks>
		[System.Xml.Serialization.XmlAttribute("valueReference")]
		public string valueReference;

		/// <summary>
		/// The operator to use when comparing the value and the field
		/// being compared (property).
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("operator")]
		public QueryOperator @operator;

		/// <summary>
		/// Indicated whether or not the operator has been set explicitly
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public bool operatorSpecified = false;

		/// <summary>
		/// A tag that can be used to track a constraint when using data from
		/// the ComplexQueryResults object.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("tag")]
		public string Tag;

		/// <summary>
		/// Computed from valueReference, this is true only when valueReference is non-null and
		/// non-empty, so an empty valueReference attribute counts as no reference. When it is true,
		/// the session value takes the place of the inline value.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore()]
		public bool IsValueReference
		{
			get {
				return valueReference != null && valueReference.Length > 0;
			}
		}

		/// <summary>
		/// Values to return.
		/// </summary>
		[System.Xml.Serialization.XmlElement("value")]
		public string[] Values;

		/// <summary>
		/// Tolerance to use for value (+/-) when given as double.
		/// </summary> 
		[System.Xml.Serialization.XmlAttribute("tolerance")]
		public double tolerance = 0;
		
		/// <summary>
		/// Converts a Objects.QueryConstraint to a 
		/// Content.Objects.QueryConstraint.
		/// </summary>
		/// <param name="constraint">
		/// The Objects.QueryConstraint to convert.
		/// </param>
		/// <returns>
		/// A Content.Objects.QueryConstraint object based on the input
		/// Objects.QueryConstraint.
		/// </returns>
		public static Connectivity.Content.Objects.QueryConstraint ToServiceObject(QueryConstraint constraint)
		{
			// The base fields go through the shared helper first, and then the constraint fields
			// are copied. A null constraint throws NullReferenceException inside the helper.
			Connectivity.Content.Objects.QueryConstraint
				ret = new Connectivity.Content.Objects.QueryConstraint();
			QueryField.ToServiceObjectHelper(ret, constraint);
			ret.Value_Deprecated = constraint.Value_Deprecated;
			ret.valueReference = constraint.valueReference;
			// Each operator maps by name, not by number. There is no default branch, so an
			// operator outside the enum leaves ret.@operator at whatever the engine constructor
			// set.
			switch(constraint.@operator)
			{
				case QueryOperator.Equals:
					ret.@operator = Connectivity.Content.Objects.QueryOperator.Equals;
					break;
				case QueryOperator.GreaterThan:
					ret.@operator = Connectivity.Content.Objects.QueryOperator.GreaterThan;
					break;
				case QueryOperator.GreaterThanOrEqual:
					ret.@operator = Connectivity.Content.Objects.QueryOperator.GreaterThanOrEqual;
					break;
				case QueryOperator.IsOneOf:
					ret.@operator = Connectivity.Content.Objects.QueryOperator.IsOneOf;
					break;
				case QueryOperator.LessThan:
					ret.@operator = Connectivity.Content.Objects.QueryOperator.LessThan;
					break;
				case QueryOperator.LessThanOrEqual:
					ret.@operator = Connectivity.Content.Objects.QueryOperator.LessThanOrEqual;
					break;
				case QueryOperator.Like:
					ret.@operator = Connectivity.Content.Objects.QueryOperator.Like;
					break;
			}
			// Equals is 0 and is also the default value. Without this flag the engine could not
			// tell an omitted operator attribute from an explicit EQ.
			ret.operatorSpecified = constraint.operatorSpecified;
			ret.Tag = constraint.Tag;
			ret.Values = constraint.Values;
			ret.tolerance = constraint.tolerance;
			return ret;
		}
	}

	/// <summary>
	/// Class to specify a field to return in addition to other results.
	/// </summary>
	public class QueryReturn : QueryField
	{
		/// <summary>
		/// This value is no longer used.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("referencedAs")]
		public string referencedAs;

		/// <summary>
		/// A tag that can be used to track a return object when using data from
		/// the ComplexQueryResults object.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("returnAs")]
		public string ReturnedAs;

		/// <summary>
		/// Converts a QueryReturn to a Content.Objects.QueryReturn. The base fields go through the
		/// shared helper, and then referencedAs and ReturnedAs are copied. A null argument throws
		/// in the helper.
		/// </summary>
		public static Connectivity.Content.Objects.QueryReturn ToServiceObject(QueryReturn ret)
		{
			Connectivity.Content.Objects.QueryReturn
				svcRet = new Connectivity.Content.Objects.QueryReturn();
			QueryField.ToServiceObjectHelper(svcRet, ret);
			svcRet.referencedAs = ret.referencedAs;
			svcRet.ReturnedAs = ret.ReturnedAs;
			return svcRet;
		}
	}
}
