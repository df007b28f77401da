/*
 * Turns result-row columns into property values. Build reads a leading config-property id, then
 * repeated groups of entity id, SQL type name and value. It decodes each value through
 * ExtractValue, which moves the shared column index past as many columns as that type uses. A
 * group that has more columns after it is added to the builder's array, and the final group
 * becomes the returned instance. GetObjectIds and MakeCloaked then work on that array by position.
 */
using System.Data.SqlClient;
using System.Data.Common;
using System.Data.SqlTypes;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
    public class PropertyInstanceBuilder : EntityBuilder
    {
        /// <summary>
        /// Returns null when i is past the last column or that column is null. For example, with 7
        /// columns the id is at 0; entity 1, type 2 and value 3 are added; entity 4, type 5 and
        /// value 6 leave i at 7, so they are returned instead of added. With only the id column,
        /// the result has entity 0, an empty type and a null value.
        /// </summary>
        public override object Build(DbDataReader dr, ref int i)
        {
            if ((dr.FieldCount <= i) || dr.IsDBNull(i))
                return null;

            long iConfigProp = dr.GetInt64(i++);
            long entId = 0;
            string dataType = string.Empty;
            object propVal = null;

            while (i < dr.FieldCount)
            {
                // entId may sometimes be SqlInt32, not SqlInt64, so
                // we convert before assigning
                entId = dr.GetSqlValue(i).GetType() == typeof(SqlInt32)
                    ? (int)dr.GetSqlInt32(i++)
                    : (long)dr.GetSqlInt64(i++);

                dataType = dr.GetSqlString(i++).ToString();
                propVal = PropertyInstanceBuilder.ExtractValue(dr, ref i, dataType);
                // Groups whose value is null are not added, but their columns are still consumed.
                if (null != propVal && i < dr.FieldCount)
                {
                    this.AddToArray(new PropertyInstance(iConfigProp, entId, propVal, dataType));
                }
            }
            return new PropertyInstance(iConfigProp, entId, propVal, dataType);
        }

        /// <summary>
        /// Matches the type name ignoring case. Most types read one column and move col past it
        /// whether or not it is null. An unlisted type returns null without moving col.
        /// </summary>
        protected static object ExtractValue(DbDataReader dr, ref int col, string dataType)
        {
            object ret = null;
            switch (dataType.ToLower())
            {
                case "tinyint":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetByte(col - 1);
                    break;
                case "smallint":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetInt16(col - 1);
                    break;
                case "int":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetInt32(col - 1);
                    break;
                case "bigint":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetInt64(col - 1);
                    break;
                case "real":
                    if (!dr.IsDBNull(col++))
                        ret = (float)dr.GetSqlSingle(col - 1);
                    break;
                case "float":   // C# seems to report SQL float as this
                case "float(53)":
                    if (!dr.IsDBNull(col++))
                    {
                        // Converts through the value's string form and parses that as a double.
                        string a = dr.GetValue(col - 1).ToString();
                        ret = System.Double.Parse(a);
                    }
                    break;
                case "datetime":
                    if (!dr.IsDBNull(col++))
                        //pull out val and convert it to local times
                        ret = dr.GetDateTime(col - 1).ToLocalTime();
                    break;
                case "nvarchar":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetString(col - 1);
                    break;
                case "bit":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetBoolean(col - 1);
                    break;
                // The value is returned as a string, not a Guid.
                case "uniqueidentifier":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetGuid(col - 1).ToString();
                    break;
                case "ntext":
                    if (!dr.IsDBNull(col++))
                        ret = dr.GetString(col - 1);
                    // Skip the two fields for ZipLength and isZipped because 
                    // for 303 types they are null
                    // We can skip them by two.
                    col += 2;
                    break;
                // Uses three columns either way. The += 1 moves col before the null test, so the
                // bytes come from the column after the starting one and the compression flag comes
                // from the next. A null image skips those last two.
                case "image":
                    if (!dr.IsDBNull(col += 1))
                    {
                        byte[] buf = null;
                        // Get the length of the image
                        long testLength = dr.GetBytes(col, 0, buf, 0, 0);
                        buf = new byte[testLength];
                        dr.GetBytes(col++, 0, buf, 0, (int)testLength);
                        // if the bit is true, uncompress the bytes
                        if (dr.GetBoolean(col++))
                            buf = ZipUtils.DecompressBytes(buf);
                        ret = buf;
                    }
                    else
                    {
                        col += 2;
                    }
                    break;
                default:
                    break;
            }
            return ret;
        }

        public override long[] GetObjectIds(int index)
        {
            // Yields a one-element array holding the entity id of the instance stored at index.
            return new long[] { (this.Array[index] as PropertyInstance).EntityId };
        }

        /// <summary>
        /// Sets the slot to null, as ICloakedBuilder describes for objects already in the cache.
        /// </summary>
        public override void MakeCloaked(int index) { this.Array[index] = null; }
    }
}
