/*
 * Turns one result row into a DeleteFolderRestriction by reading an int32 code, then a file name
 * and a path, from consecutive columns.
 */
using System.Data;
using System.Data.SqlTypes;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Document.Objects;
using Connectivity.Document.Services;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
	public class DeleteFolderRestrictionBuilder : Builder
	{
		public DeleteFolderRestrictionBuilder() {}
		/// <summary>
		/// The column order must match the query: int32 at i, then two strings; afterwards i has
		/// moved three columns on.
		/// </summary>
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			int code = dr.GetInt32(i++);
			string fileName = dr.GetSqlString(i++).ToString();
			string path = dr.GetSqlString(i++).ToString();
			return new DeleteFolderRestriction(code, fileName, path);
		}
	}
}
