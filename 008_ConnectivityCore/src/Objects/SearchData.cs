/*
 * Describes one search criterion as a column name, a lowercase data type name and a
 * SearchCondition, with value equality over all three.
 */
using System;
using System.Data;
using Connectivity.Core.Util;

namespace Connectivity.Core.Objects
{
	public class SearchData
	{
		public string Column;
		public string DataType;
		public SearchCondition SearchCondition;
		public string SearchSQLTemplate;
		public SearchData(SearchCondition cond) : this(string.Empty,string.Empty,cond){}
		/// <summary>
		/// Stores the enum name in lowercase, so SqlDbType.NVarChar becomes "nvarchar".
		/// </summary>
		public SearchData(string column,SqlDbType datatype,SearchCondition cond)
			: this(column,datatype.ToString().ToLower(),cond){}
		public SearchData(string column,string datatype,SearchCondition cond)
		{
			this.Column = column;
			this.DataType = datatype;
			this.SearchCondition = cond;
		}

		public override bool Equals(object obj)
		{
			SearchData searchData = obj as SearchData;

			if (searchData == null)
			{
				return false;
			}
			else
			{
				return searchData.Column == Column && 
					   searchData.DataType == DataType && 
					   searchData.SearchCondition.Equals(SearchCondition);
			}
		}
		/// <summary>
		/// Hashes Column only, which stays consistent with Equals because equal objects share
		/// Column.
		/// </summary>
		public override int GetHashCode()
		{
			return Column.GetHashCode();
		}
	}
}
