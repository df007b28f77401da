/*
 * Turns one row of a data reader into a BOMScheme. It reads six columns from index i onward and
 * advances i past them. For example, entering with i = 4 leaves i = 10.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for BOMSchemeBuilder.
	/// </summary>
	internal class BOMSchemeBuilder : Builder
	{
		#region Constructors
		public BOMSchemeBuilder()	{ }
		#endregion

		#region overrides
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long schId = dr.GetInt64(i++);
			// This parse is case-sensitive, unlike the one in BOMInstanceBuilder, so the stored
			// text must match a member name exactly.
			BOMScheme.SchemeTypeEnum schType = (BOMScheme.SchemeTypeEnum) System.Enum.Parse(typeof (BOMScheme.SchemeTypeEnum), dr.GetSqlString(i++).ToString());
			long bomStrId = dr.GetInt64(i++);
			// These flags are stored as bytes: 0 gives false and any other value gives true.
			bool published = Convert.ToBoolean(dr.GetByte(i++));
			bool singleLevel = Convert.ToBoolean(dr.GetByte(i++));
			bool viewable = Convert.ToBoolean(dr.GetByte(i++));
			
			return new BOMScheme(schId, schType, bomStrId, published, singleLevel, viewable);
		}
		#endregion
	}
}
