/*
 * Turns one data-reader row into a LockRestriction by reading an integer folder id and then a name
 * from consecutive columns, starting at cursor i.
 */
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
	public class LockRestrictionBuilder : Builder
	{
		#region ////////////////////////// Constructors //////////////////////////

		public LockRestrictionBuilder()
		{
		}

		#endregion

		#region ////////////////////////// Public Methods //////////////////////////

		/// <summary>
		/// Advances the shared column cursor i by two, leaving it on the next unread column for the
		/// caller.
		/// </summary>
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			int folderId = dr.GetInt32(i++);
			string name = dr.GetSqlString(i++).ToString();
			return new LockRestriction(folderId, name);
		}

		#endregion 
	}
}
