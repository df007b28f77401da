/*
 * Reads five consecutive columns starting at i into one PropertyConstraint, advancing i past each
 * so the next builder on the row starts right after them.
 */
using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
    public class PropertyConstraintBuilder : Builder
    {
        public override object Build(DbDataReader dr, ref int i)
        {
            long groupId = dr.GetInt64(i++);
            long propertyDefId = dr.GetInt64(i++);
            long propertyDefId2 = dr.GetInt64(i++);
            // The type id is read as a 64-bit value and narrowed to int before it is cast to
            // PropertyConstraintType.
            long propertyTypeID = dr.GetInt64(i++);

            // A NULL data column becomes an empty string; i is advanced on its own line so it
            // moves even when GetString is skipped.
            string data = dr.IsDBNull(i) ? string.Empty : dr.GetString(i);
            i++;

            PropertyConstraint propertyConstraint = new 
                PropertyConstraint(groupId, propertyDefId, propertyDefId2, (PropertyConstraintType) ((int) propertyTypeID), data);

            return propertyConstraint;
        }
    }
}
