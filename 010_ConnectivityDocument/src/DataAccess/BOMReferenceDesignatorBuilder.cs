/*
 * Turns one result row into a BOMReferenceDesignator by reading an int64 id, then three string
 * columns (CAD structure id, designator text, batch id), in that order.
 */
using System.Data;
using System.Data.SqlTypes;

using Connectivity.Document.Objects;
using Connectivity.Core.DataAccess;

namespace Connectivity.Document.DataAccess
{
	public class BOMReferenceDesignatorBuilder : Builder
	{
		public BOMReferenceDesignatorBuilder(){}

		/// <summary>
		/// Each column is read at i and then i is increased, so the caller can continue with the
		/// next column after this record.
		/// </summary>
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long referenceDesignatorId = dr.GetInt64(i++);
            string cadStructureId = dr.GetSqlString(i++).ToString();
			string referenceDesignator = dr.GetSqlString(i++).ToString();
			string batchId = dr.GetSqlString(i++).ToString();
			return new BOMReferenceDesignator(referenceDesignatorId, cadStructureId, referenceDesignator, batchId);
		}
	}
}
