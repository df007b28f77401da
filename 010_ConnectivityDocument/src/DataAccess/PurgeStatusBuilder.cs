/*
 * Reads a count and then a full File from the same row, delegating the file columns to FileBuilder
 * with the shared index.
 */
using System.Data;
using System.Data.SqlTypes;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
	public class PurgeStatusBuilder : Builder
	{
		public PurgeStatusBuilder(){}

		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			int count = dr.GetInt32(i++);
			
			FileBuilder fileBuilder = new FileBuilder();
			// FileBuilder continues at the index left after the count, so the file's columns must
			// follow the count directly in the row.
			Connectivity.Document.Objects.File file = (Connectivity.Document.Objects.File) fileBuilder.Build(dr, ref i);

			return new PurgeStatus(count, file);
		}
	}
}
