/*
 * Turns one database row into a RenameRestriction by reading three consecutive columns, starting
 * at the caller's index.
 */
using System.Data;
using System.Data.SqlClient;

using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for RenameRestrictionBuilder.
	/// </summary>
	public class RenameRestrictionBuilder : Builder
	{
		#region Constructors

		public RenameRestrictionBuilder ()  {}

		#endregion
		
		#region Methods

		public override object Build(System.Data.Common.DbDataReader dr, ref int i) {
			// The column order is Int32, Int64, then string. This leaves i three columns further
			// on for the caller's next read.
			return new RenameRestriction( dr.GetInt32(i++), dr.GetInt64(i++), dr.GetSqlString(i++).ToString() );
		}

		#endregion
	}
}
