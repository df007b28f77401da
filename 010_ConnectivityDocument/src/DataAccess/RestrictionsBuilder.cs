/*
 * Turns one data-reader row into a DocumentRestriction: the first column is the restriction code,
 * the second the offending master id, and every later column becomes a message parameter.
 */
using System;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;

namespace Connectivity.Document.DataAccess
{
    public class RestrictionsBuilder : Builder
    {
        public RestrictionsBuilder() : base()
        {
        }

        /// <summary>
        /// Advances i past each column it reads. It takes FieldCount - 2 extra values, so a
        /// 5-column row read from i = 0 gives 3 parameters. DateTime values are converted to local
        /// time, and database nulls stay as DBNull.
        /// </summary>
        public override object Build(System.Data.Common.DbDataReader dr, ref int i)
        {
            DocumentRestrictionCodes code = (DocumentRestrictionCodes)dr.GetValue(i++);
            long offendingMasterId = dr.GetInt64(i++);

            object[] param = new object[dr.FieldCount - 2];

            for (int idx = 0; idx < dr.FieldCount - 2; idx++)
            {
                param[idx] = dr.GetValue(i++);
                if (param[idx].GetType().Equals(typeof(DateTime)))
                {
                    param[idx] = ((DateTime)param[idx]).ToLocalTime();
                }
            }

            return new DocumentRestriction(code, offendingMasterId, param);
        }
    }
}
