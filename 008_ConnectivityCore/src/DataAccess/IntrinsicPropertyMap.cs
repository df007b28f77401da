/*
 * Stores and reads links between a property definition, a query knowledge entry and a column name
 * through two stored procedures. AddIntrinsicPropertyMap writes one link.
 * GetAllIntrinsicPropertyMaps reads every link into a table keyed by property definition id and
 * builds a PropertyMapData from each row.
 */
using System.Collections;
using System.Data;
using System.Data.SqlClient;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess 
{
	public class IntrinsicPropertyMap 
	{
		private const string ADD_INTRINSICPROPERTYMAP_SP = "AddIntrinsicPropertyMap";
		private const string GET_INTRINSICPROPERTYMAP_SP = "GetIntrinsicPropertyMap";

		public static void AddIntrinsicPropertyMap(
            long propertyDefinitionId,
			long queryKnowledgeId,
			string propertyColumn)
        {
            SqlParameter[] prams =
                SqlParameterCache.GetSpParameterSet(ADD_INTRINSICPROPERTYMAP_SP);
            // Values are set by position, so this order must match the parameter order the cache
            // returns for the procedure.
            prams[0].Value = propertyDefinitionId;
            prams[1].Value = queryKnowledgeId;
            prams[2].Value = propertyColumn;

            SqlAccess.ExecuteNonQuery(
                CommandType.StoredProcedure, 
                ADD_INTRINSICPROPERTYMAP_SP, prams);
        }

		public static Hashtable GetAllIntrinsicPropertyMaps()
		{			
			DataSet ds =
				SqlAccess.ExecuteDataset(
				CommandType.StoredProcedure, GET_INTRINSICPROPERTYMAP_SP);
			Hashtable knowledge = new Hashtable();
			// Hashtable.Add throws on a repeated key, so two rows with the same PropertyDefID make
			// the whole load fail.
			foreach (DataRow row in ds.Tables[0].Rows)
				knowledge.Add((long)row["PropertyDefID"], NewPropertyMapData(row));
			return knowledge;
		}

        /// <summary>
        /// NewPropertyMapData
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
		private static PropertyMapData NewPropertyMapData(DataRow row) 
		{
			// Each id column is unboxed as a long before any enum cast, so these columns must come
			// back as 64-bit integers, and a database null in any column throws.
			return new PropertyMapData(
					(long)row["PropertyDefID"],
					(EntityClass)(long)row["EntityClassId"], 
					(PropertyDefSource)(long)row["SourceId"],
					(string)row["DataType"],
					(long)row["QueryKnowledgeId"],
					(string)row["PropertyColumn"]);			
		}					
	}
}
