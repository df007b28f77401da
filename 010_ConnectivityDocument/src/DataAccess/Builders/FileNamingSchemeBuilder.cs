/*
 * Maps one row, starting at column i, to a FileNamingScheme. The columns are read in a fixed
 * order: an id, four text columns, a 64-bit code page, a sort order and a hidden flag. The shared
 * ref index ends just past the eighth column.
 */
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess.Builders
{
	internal class FileNamingSchemeBuilder : Builder
	{
		public FileNamingSchemeBuilder()
		{
		}

		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long filenamingSchemeId =	dr.GetInt64(i++);
			// A NULL text column becomes an empty string. The separate i++ after each of these
			// four reads runs in both cases, so the index moves exactly one column whether the
			// value is NULL or not.
			string schemeName =			dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString(); i++;
			string comment =			dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString(); i++;
			string extension =			dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString(); i++;
			string searchExpr =			dr.IsDBNull(i) ? string.Empty : dr.GetSqlString(i).ToString(); i++;
			long codePage =				dr.GetInt64(i++);
			int sortOrder =				dr.GetInt32(i++);
			bool bHidden =				dr.GetSqlBoolean(i++).IsTrue;
						
			return new FileNamingScheme(filenamingSchemeId, schemeName, comment, 
						extension, searchExpr, codePage, sortOrder, bHidden);
		}
	}
}
