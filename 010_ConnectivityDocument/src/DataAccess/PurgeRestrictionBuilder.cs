/*
 * Turns one row of a data reader into a PurgeRestriction. It reads six columns from index i onward
 * and advances i past them.
 */
using System.Data;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for PurgeRestrictionBuilder.
	/// </summary>
	public class PurgeRestrictionBuilder : Builder
	{
		#region Constructors
		public PurgeRestrictionBuilder(){}
		#endregion

		#region overrides
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			// The first and fourth columns are both read as int and passed separately to the
			// constructor.
			int errCodeAsInt = dr.GetInt32(i++);

			long parentFileIterationId = dr.GetInt64(i++);
			long childFileIterationId = dr.GetInt64(i++);
			int errCode = dr.GetInt32(i++);
			// NULL file names become string.Empty, so consumers get a non-null string from these
			// two columns.
			string childFileName = !dr.IsDBNull(i) ? dr.GetSqlString(i).ToString() : string.Empty; 
			i++;
			string parentFileName = !dr.IsDBNull(i) ? dr.GetSqlString(i).ToString() : string.Empty; 
			i++;

			return new PurgeRestriction(errCodeAsInt, parentFileIterationId, childFileIterationId, errCode, childFileName, parentFileName);
		}
		#endregion
	}
}
