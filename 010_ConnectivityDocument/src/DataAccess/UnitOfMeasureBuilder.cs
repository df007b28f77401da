/*
 * Maps six consecutive reader columns, starting at cursor i, into a UnitOfMeasure: id, name,
 * description, ratio, file category id and active flag.
 */
using System.Data;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	public class UnitOfMeasureBuilder : Builder
	{
		public UnitOfMeasureBuilder()
		{
		}

		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long id = dr.GetInt64(i++);
			string name = dr.GetSqlString(i++).ToString();
			string description = dr.GetSqlString(i++).ToString();
			// The ratio is stored as a double and narrowed to float here, so any precision beyond
			// float's is dropped.
			float ratio = (float)dr.GetDouble(i++);
			long fileCatId = dr.GetInt64(i++);
			bool active = dr.GetBoolean(i++);
			return new UnitOfMeasure(id, name, description, ratio, fileCatId, active);
		}
	}
}
