/*
 * Turns one result row into a BOMReferenceDesignatorAttribute by reading four columns in a fixed
 * order from the caller's index: three 64-bit ids, then a string value.
 */
using System.Data;
using System.Data.SqlTypes;

using Connectivity.Document.Objects;
using Connectivity.Core.DataAccess;

namespace Connectivity.Document.DataAccess
{
	public class BOMReferenceDesignatorAttributeBuilder : Builder
	{
		public BOMReferenceDesignatorAttributeBuilder(){}

		/// <summary>
		/// Each read advances i, so on return i points at the first column after this record.
		/// </summary>
		public override object Build(System.Data.Common.DbDataReader dr, ref int i)
		{
			long refDesAttrId = dr.GetInt64(i++);
            long refDesId = dr.GetInt64(i++);
			long attrId = dr.GetInt64(i++);
			string attrValue = dr.GetSqlString(i++).ToString();
			return new BOMReferenceDesignatorAttribute(refDesAttrId, refDesId, attrId, attrValue);
		}		
	}
}
