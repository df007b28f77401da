/*
 * Turns one database row into a DependencyRestriction by reading four consecutive columns,
 * starting at the caller's index.
 */
using System.Data;
using System.Data.SqlClient;

using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for DependencyRestrictionBuilder.
	/// </summary>
	public class DependencyRestrictionBuilder : Builder
	{
		#region Constructors

		public DependencyRestrictionBuilder ()  {}

		#endregion
		
		#region Methods

		public override object Build(System.Data.Common.DbDataReader dr, ref int i) {
			// The column order is Int32, Int64, string, string. This advances i by four, so the
			// caller can keep reading later columns of the same row.
			return new DependencyRestriction( dr.GetInt32(i++), dr.GetInt64(i++), dr.GetSqlString(i++).ToString(), dr.GetSqlString(i++).ToString() );
		}

		#endregion
	}
}
