namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// This class defines the information used to make a complex query
	/// for content.
	/// </summary>
	[System.Xml.Serialization.XmlType("ContentQuery")]
	public class ContentQuery
	{
		/// <summary>
		/// An array of QueryConstraint objects defining the constraints
		/// for the query.
		/// </summary>
		[System.Xml.Serialization.XmlElement("constraint")]
		public QueryConstraint[] constraintFields;
		/// <summary>
		/// An array of QueryReturn objects defining additional objects to
		/// return for members of the result set.
		/// </summary>
		[System.Xml.Serialization.XmlElement("return")]
		public QueryReturn[] returnFields;
		/// <summary>
		/// The maximum number of results to return from the query.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("maxResults")]
		public int maxResults;
		/// <summary>
		/// The language in which to return the results, see LanguageCodes.
		///  If empty or null, the current language is used.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute(AttributeName="lang")]
		public string lang;

		/// <summary>
		/// Converts an Objects.ContentQuery to a 
		/// Content.Objects.ContentQuery.
		/// </summary>
		/// <param name="query">The ContentQuery to convert.</param>
		/// <returns>A Content.Objects.ContentQuery based on the ContentQuery
		/// object passed into the function.</returns>
		public static Connectivity.Content.Objects.ContentQuery ToServiceObject(ContentQuery query)
		{
			// A null constraintFields or returnFields is treated like an empty array.
			// An empty array gives an empty engine array.
			// Elements are converted in order, so each engine index matches its position in the
			// request.
			Connectivity.Content.Objects.ContentQuery ret
				= new Connectivity.Content.Objects.ContentQuery();
			System.Collections.Generic.List<Connectivity.Content.Objects.QueryConstraint> constraints = new System.Collections.Generic.List<Connectivity.Content.Objects.QueryConstraint>();
			if(query.constraintFields != null)
			foreach(QueryConstraint constraint in query.constraintFields)
			{
				Connectivity.Content.Objects.QueryConstraint svcConst =
					QueryConstraint.ToServiceObject(constraint);
				constraints.Add(svcConst);
			}
			ret.constraintFields = constraints.ToArray();

			System.Collections.Generic.List<Connectivity.Content.Objects.QueryReturn> returns = new System.Collections.Generic.List<Connectivity.Content.Objects.QueryReturn>();
			if(query.returnFields != null)
			foreach(QueryReturn ret_field in query.returnFields)
			{
				Connectivity.Content.Objects.QueryReturn svcRet = QueryReturn.ToServiceObject(ret_field);
				returns.Add(svcRet);
			}
			ret.returnFields = returns.ToArray();
			// The engine object holds maxResults as text, so 50 becomes "50". An omitted attribute
			// leaves the int at 0, which is sent as "0".
			ret.maxResults = query.maxResults.ToString();
			ret.lang = query.lang;
			return ret;
		}
	
	}
}
