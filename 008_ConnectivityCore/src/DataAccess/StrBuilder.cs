/*
 * Reads one nullable string column, returning null for a database null, and always advances the
 * column index by one. MakeCloaked clears the matching array slot.
 */
using System;
using System.Data.Common;
using System.Data.SqlTypes;

namespace Connectivity.Core.DataAccess
{
    public class StrBuilder : Builder, ICloakedBuilder
    {
        public StrBuilder() { }

        public override object Build(System.Data.Common.DbDataReader dr, ref int i)
        {
            object ret = (dr.IsDBNull(i))? null : dr.GetSqlString(i).ToString();
            ++i;
            return ret;
        }

        public void MakeCloaked(int index) { Array[index] = null; }
    }
}
