/*
 * Turns one row of a data reader into a BOMInstance. It reads six consecutive columns starting at
 * index i and leaves i just past them, so the caller can pass the same index on to the next
 * builder for the same row.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for BOMInstanceBuilder.
	/// </summary>
	internal class BOMInstanceBuilder : Builder
	{
		#region Constructors
		public BOMInstanceBuilder()	{}
		#endregion
		#region overrides
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long instId = dr.GetInt64(i++);
			long compId = dr.GetInt64(i++);
			long parentInstId = dr.GetInt64(i++);
			// The structure override is read as text and parsed into BOMStructureOverrideEnum
			// ignoring case. Text that names no member makes Enum.Parse throw.
			BOMInstance.BOMStructureOverrideEnum structureOverride = (BOMInstance.BOMStructureOverrideEnum)Enum.Parse(typeof(BOMInstance.BOMStructureOverrideEnum), dr.GetSqlString(i++).ToString(), true);
			int itemQty = dr.GetInt32(i++);
			// A NULL mass becomes -1. The increment sits on its own line so that i moves past the
			// column whether or not it was NULL.
			double itemMass = !dr.IsDBNull(i) ? dr.GetDouble(i) : -1;
			i++;

			return new BOMInstance(instId, compId, parentInstId, structureOverride, itemQty, itemMass);
		}
		#endregion
	}
}
