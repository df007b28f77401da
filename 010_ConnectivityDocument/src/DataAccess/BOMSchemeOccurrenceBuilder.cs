/*
 * Turns one row of a data reader into a BOMSchemeOccurrence. It reads seven columns from index i
 * onward and advances i past them.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for BOMSchemeOccurrenceBuilder.
	/// </summary>
	internal class BOMSchemeOccurrenceBuilder : Builder
	{
		#region Constructors
		public BOMSchemeOccurrenceBuilder(){ }
		#endregion

		#region overrides
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long occId = dr.GetInt64(i++);
			long schId = dr.GetInt64(i++);
			// A NULL instance id becomes -1. The separate i++ advances past the column in both
			// cases.
			long instId = !dr.IsDBNull(i) ? dr.GetInt64(i) : -1; i++;			
			long refDesigId = dr.GetInt64(i++);
			int quantity = dr.GetInt32(i++);
			string uom = dr.GetSqlString(i++).ToString();
			int occSeqNumber = dr.GetInt32(i++);
			// The scheme id is read as a 64-bit value but narrowed here. Convert.ToInt32 throws
			// OverflowException when the value lies outside the int range.
			return new BOMSchemeOccurrence(occId, Convert.ToInt32(schId), instId, refDesigId, quantity, uom, occSeqNumber);
		}
		#endregion
	}
}
