using System;
using System.Collections;

namespace Connectivity.Explorer.Framework
{
	public enum ESearchCapabilities
	{
		ESEARCH_SEARCH_SUBDIR_ALWAYS,
		ESEARCH_SEARCH_SUBDIR_OPTIONAL
	}

	/// <summary>Searches objects of one type.</summary>
	public interface ISearchProvider
	{
		string Name { get; }
		string SearchTypeName { get; }
		bool HasCapability(ESearchCapabilities capability);
		ArrayList Search(SearchData data);
	}

	/// <summary>A search request.</summary>
	public class SearchData
	{
		public SearchParameters m_searchParameters;

		public SearchData(SearchParameters parameters)
		{
			m_searchParameters = parameters;
		}
	}

	/// <summary>What to search for and where.</summary>
	public class SearchParameters
	{
		private readonly ArrayList m_conditions = new ArrayList();
		private readonly ArrayList m_locations = new ArrayList();

		public bool LatestOnly { get; set; }
		public bool SearchFullContent { get; set; }
		public bool SearchSubfolders { get; set; }
		public PropertyProvider PropertyProvider { get; set; }

		public ArrayList Locations
		{
			get { return m_locations; }
		}

		public ArrayList Conditions
		{
			get { return m_conditions; }
		}

		/// <summary>The conditions the server evaluates (all of them).</summary>
		public ArrayList GetServerConditions()
		{
			return new ArrayList(m_conditions);
		}
	}

	/// <summary>One search condition: a property (or none for any property), an operator and a value.</summary>
	public class SearchCondition
	{
		public enum ConditionType : long
		{
			Contains = 1,
			DoesNotContain = 2,
			IsExactly = 3,
			IsEmpty = 4,
			IsNotEmpty = 5,
			GreaterThan = 6,
			GreaterThanOrEqual = 7,
			LessThan = 8,
			LessThanOrEqual = 9,
			NotEqual = 10
		}

		public SearchCondition()
		{
			Type = ConditionType.Contains;
		}

		public SearchCondition(string propertyKey, ConditionType type, string value)
		{
			PropertyKey = propertyKey;
			Type = type;
			Value = value;
		}

		public string PropertyKey { get; set; }
		public ConditionType Type { get; set; }
		public string Value { get; set; }

		public override string ToString()
		{
			return (string.IsNullOrEmpty(PropertyKey) ? "*" : PropertyKey) + " " + Type + " " + Value;
		}
	}

	/// <summary>A place to search: an object of the explorer (a folder or the vault).</summary>
	public class LocationContext
	{
		private readonly IExplorerObject m_object;

		public LocationContext(IExplorerObject obj)
		{
			m_object = obj;
		}

		public IExplorerObject GetExplorerObject(bool resolve)
		{
			return m_object;
		}
	}
}
