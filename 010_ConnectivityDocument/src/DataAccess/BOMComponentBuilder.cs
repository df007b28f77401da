using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using Connectivity.Document.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;


namespace Connectivity.Document.DataAccess
{
    /// <summary>
    /// Data access layer builder class that creates BOMComponent object out of database reader.
    /// </summary>
    public class BOMComponentBuilder : Builder
    {
        public BOMComponentBuilder() : base() { }
        /// <summary>
        /// Builds Component object out of SqlDataReader
        /// </summary>
        /// <param name="dr">passed SqlDataReader</param>
        /// <param name="i">by reference passed index of the first column to read; advanced past the read columns</param>
        /// <returns>Component object</returns>
        public override object Build(System.Data.Common.DbDataReader dr, ref int i)
        {
            // Reads nine consecutive columns in fixed order starting at i; the query's column
            // order must match exactly, and i ends nine past its start.
            long Indx = dr.GetInt64(i++);
            // GetSqlString on a database null gives SqlString.Null, whose ToString returns "Null"
            // rather than null or an empty string.
            string Ref = dr.GetSqlString(i++).ToString();
            // Enum names are matched ignoring case; text naming no member, or a null column, makes
            // Enum.Parse throw.
            BOMComponent.XRefTypeEnum XrefType = (BOMComponent.XRefTypeEnum)Enum.Parse(typeof(BOMComponent.XRefTypeEnum), dr.GetSqlString(i++).ToString(), true);
            long fileid = dr.GetInt64(i++);
            string fileName = dr.GetSqlString(i++).ToString();
            BOMComponent.ComponentTypeEnum objType = (BOMComponent.ComponentTypeEnum)Enum.Parse(typeof(BOMComponent.ComponentTypeEnum), dr.GetSqlString(i++).ToString(), true);
            string stateName= dr.GetSqlString(i++).ToString();
            // GetDouble requires a float column; a null quantity throws instead of giving zero.
            double qty = dr.GetDouble(i++);
            BOMComponent.BOMStructureEnum structDisplay = (BOMComponent.BOMStructureEnum)Enum.Parse(typeof(BOMComponent.BOMStructureEnum), dr.GetSqlString(i++).ToString(), true);

            return new BOMComponent(Indx, Ref, XrefType, fileid, fileName, objType, stateName, qty, structDisplay);
          }
    }
}
