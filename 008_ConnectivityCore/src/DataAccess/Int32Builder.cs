/*
 * Reads the Int32 column at position i and advances i by one for the next builder.
 */
using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Database;

namespace Connectivity.Core.DataAccess 
{
	public class Int32Builder : Builder
	{
		public Int32Builder()
		{
		}

		public override object Build( DbDataReader dr, ref int i)
		{
			return dr.GetInt32(i++);
		}
	}
}
