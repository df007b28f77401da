/*
 * Turns arrays into XML or comma lists, maps SQL Server type names to CLR values, and wraps
 * strings for use in text SQL. IsSupportedSQLType and ConvertSQLType match on the same lowercased
 * names, so a type added to one should be checked against the other.
 */
using System;
using System.Data;
using System.Text;
using System.Xml;
using Exceptions = Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using ICSharpCode.SharpZipLib.Zip;

namespace Connectivity.Core.Util
{
    public class DataUtils
    {
        /// <summary>
        /// Each element becomes an Id element under a root Ids, with its ToString text in the id
        /// attribute: {3, 7} gives &lt;Ids&gt;&lt;Id id="3" /&gt;&lt;Id id="7" /&gt;&lt;/Ids&gt;,
        /// and an empty array gives &lt;Ids /&gt;.
        /// </summary>
        public static string ArrayToXml<T>(T[] a)
        {
            XmlDocument ret = new XmlDocument();
            XmlElement ids = ret.CreateElement("", "Ids", "");
            ret.AppendChild(ids);
            XmlElement xid = null;
            for (int i = 0; i < a.Length; i++)
            {
                xid = ret.CreateElement("", "Id", "");
                xid.SetAttribute("id", "", a[i].ToString());
                ids.AppendChild(xid);
            }
            return ret.OuterXml;
        }

        /// <summary>
        /// A comma goes before every item except the first, so {3, 7} gives "3,7" and an empty
        /// array gives an empty string.
        /// </summary>
        public static string ArrayToCommaDelimitedString<T>(T[] a)
        {
            StringBuilder ret = new StringBuilder();
            for (int i = 0; i < a.Length; i++)
            {
                if (i > 0) ret.Append(",");
                ret.Append(a[i].ToString());
            }
            return ret.ToString();
        }

        /// <summary>
        /// Lets you know if a Sql Type is supported
        /// (i.e. can be converted in ConvertSQLType
        /// </summary>
        /// <param name="sqlDataType"></param>
        /// <returns></returns>
        public static bool IsSupportedSQLType(String sqlDataType)
        {
            switch (sqlDataType.ToLower())
            {
                case "tinyint":
                case "smallint":
                case "int":
                case "bigint":
                case "real":
                case "float":
                case "float(53)":
                case "datetime":
                case "nvarchar":
                case "bit":
                case "uniqueidentifier":
                // ntext and image count as supported, but ConvertSQLType has no case for them, so
                // their values come back unchanged.
                case "ntext":
                case "image":
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Converts value from the specified Sql type into a CLR object.
        /// </summary>
        public static object ConvertSQLType(object val, String sqlDataType)
        {
            switch (sqlDataType.ToLower())
            {
                case "tinyint":
                    return Convert.ToByte(val);
                case "smallint":
                    return Convert.ToInt16(val);
                case "int":
                    return Convert.ToInt32(val);
                case "bigint":
                    return Convert.ToInt64(val);
                case "real":
                    return Convert.ToSingle(val);
                case "float":
                case "float(53)":
                    return Convert.ToDouble(val);
                case "datetime":
                    // ToLocalTime treats a value whose Kind is Unspecified as UTC and shifts it by
                    // the local offset.
                    return Convert.ToDateTime(val).ToLocalTime();
                case "nvarchar":
                    // A database null becomes an empty string here, not null.
                    return Convert.IsDBNull(val) ? System.String.Empty : Convert.ToString(val);
                case "bit":
                    return Convert.ToBoolean(val);
                case "uniqueidentifier":
                    return Convert.ToString(val);
            }

            return val;
        }


        /// <summary>
        /// Returns quoted version of str, used to protect against SQL injection.
        /// </summary>
        public static string QuoteString(string str)
        {
            // Doubling each single quote keeps it inside the literal, so it's becomes 'it''s'.
            return ("'" + str.Replace("'", "''") + "'");
        }

        public static string QuoteName(string str)
        {
            // Doubling each closing bracket keeps the text one identifier, so a]b becomes [a]]b].
            return ("[" + str.Replace("]", "]]") + "]");
        }
    }
}
