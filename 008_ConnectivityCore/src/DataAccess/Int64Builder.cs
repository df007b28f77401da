namespace Connectivity.Core.DataAccess
{
    using System;
    using System.Data.SqlClient;
    using System.Data.Common;

    /// <summary>
    /// Builds an Int64 value from the current column of a data reader.
    /// </summary>
    public class Int64Builder : Builder
    {
        public Int64Builder()
        {
        }

        /// <summary>
        /// i is advanced past the consumed column so builders can be chained across one row. A
        /// DBNull column throws.
        /// </summary>
        public override object Build(DbDataReader dr, ref int i) 
        {
            return dr.GetInt64(i++);
        }
    }
}
