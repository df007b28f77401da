/*
 * Reads one BOM property from six consecutive reader columns, starting at the shared index i and
 * leaving i just past them, then wraps them in a BOMProperty.
 */
using System;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.DataAccess
{
	/// <summary>
	/// Summary description for BOMPropertyBuilder.
	/// </summary>
	public class BOMPropertyBuilder : Builder
	{
		public BOMPropertyBuilder():base()
		{
		}

		public override object Build(
			System.Data.Common.DbDataReader dr, 
			ref int i)
		{
			long entityId = dr.GetInt64(i++);
			string name = dr.GetValue(i++).ToString().ToUpper();
            string displayName = dr.GetSqlString(i++).ToString();
            string val = dr.GetSqlString(i++).ToString();
			string valId = dr.GetSqlString(i++).ToString();

			// The type column is matched to an enum name without regard to case, so text that
			// names no member makes Enum.Parse throw.
			BOMProperty.PropertyTypeEnum propertyType = (BOMProperty.PropertyTypeEnum)Enum.Parse(typeof(BOMProperty.PropertyTypeEnum), dr.GetString(i++), true);
			return new BOMProperty(entityId, name, displayName, val, valId, propertyType);
		}
	}
}
