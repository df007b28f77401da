/*
 * Turns one result-set row into a BOMComponentReferenceDesignator by reading four consecutive
 * columns, starting at column i: three 64-bit ids, then a 32-bit count.
 */
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	public class BOMComponentReferenceDesignatorBuilder : Builder
	{
		public BOMComponentReferenceDesignatorBuilder()
		{
		}

		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			// Because i is passed by reference and incremented after each read, the caller's index
			// ends just past the fourth column, ready for whatever reads that row next.
			long compRefDesignatorId = dr.GetInt64(i++);
			long compId = dr.GetInt64(i++);
			long referenceDesignatorId = dr.GetInt64(i++);
			int count = dr.GetInt32(i++);

			return new BOMComponentReferenceDesignator(
				compRefDesignatorId,
				compId,
				referenceDesignatorId,
				count);
		}
	}
}
