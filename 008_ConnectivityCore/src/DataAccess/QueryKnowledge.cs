/*
 * Stores and reads query knowledge entries, each naming a join table and how it links back to an
 * earlier entry through a source id and column. Initialize seeds a chain of three entries, feeding
 * each new id into the next entry as its source. GetAllQueryKnowledge loads every entry into a
 * table of KnowledgeData keyed by id.
 */
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	public class QueryKnowledge 
	{
		private const string ADD_QUERYKNOWLEDGE_SP = "AddQueryKnowledge";
		private const string GETALL_QUERYKNOWLEDGE_SP = "GetAllQueryKnowledge";

		public static void Initialize()
		{			
			// Order matters: Entity is created first with no join data, Iteration points at
			// Entity's new id and Master at Iteration's. If a call returns 0, the next entry gets
			// 0 as its source.
			long entityKnowledge = AddQueryKnowledge("Entity", null, null, null);			
			long iterationKnowledge = AddQueryKnowledge("Iteration", "IterationID",
				(long?)entityKnowledge, "EntityId");
			AddQueryKnowledge("Master", "MasterId", (long?)iterationKnowledge, "MasterId");
		}

        /// <summary>
        /// AddQueryKnowledge
        /// </summary>
        /// <param name="joinTable"></param>
        /// <param name="joinColumn"></param>
        /// <param name="sourceTableId"></param>
        /// <param name="sourceColumn"></param>
        /// <returns></returns>
		public static long AddQueryKnowledge(string joinTable,
										     string joinColumn,
									         long? sourceTableId,
										     string sourceColumn)
		{			
            DbDataReader dataReader = null;
            long newId = 0;

            try
            {
                SqlParameter[] prams =
                    SqlParameterCache.GetSpParameterSet(ADD_QUERYKNOWLEDGE_SP);
                // Values are set by position, so this order must match the procedure's parameter
                // order, and sourceTableId may be null.
                prams[0].Value = joinTable;
                prams[1].Value = joinColumn;
                prams[2].Value = sourceTableId;
                prams[3].Value = sourceColumn;

                dataReader =
                    SqlAccess.ExecuteReader(
                            CommandType.StoredProcedure,
                            ADD_QUERYKNOWLEDGE_SP,
                            prams);

                // The new id is the first column of the first row, or 0 when no row comes back.
                // The reader is closed in finally even if reading throws.
                if (dataReader.Read())
                {
                    newId = dataReader.GetInt64(0);
                }
            }
            finally
            {
                if ((dataReader != null) && !dataReader.IsClosed)
                    dataReader.Close();
            }
            return newId;
		}                
		
		public static Hashtable GetAllQueryKnowledge()
        {            
			DataSet ds = SqlAccess.ExecuteDataset(
			            CommandType.StoredProcedure, GETALL_QUERYKNOWLEDGE_SP);
			Hashtable knowledge = new Hashtable();
			// A repeated QueryKnowledgeId makes Hashtable.Add throw, so duplicate rows fail the
			// whole load.
			foreach (DataRow row in ds.Tables[0].Rows)
				knowledge.Add((long)row["QueryKnowledgeId"], NewKnowledgeData(row));
			return knowledge;
		}

		private static KnowledgeData NewKnowledgeData(DataRow row) 
		{
			KnowledgeData retval = new KnowledgeData();
			// Identifier, JoinTable and JoinTableAlias are cast directly and throw on a database
			// null. The remaining columns are optional and keep KnowledgeData's own defaults when
			// null.
			retval.Identifier = (long)row["QueryKnowledgeId"];
			retval.JoinTable = (string)row["JoinTable"];
			retval.JoinTableAlias = (string)row["JoinTableAlias"];

			if (!row.IsNull("JoinColumn"))
				retval.JoinColumn = (string)row["JoinColumn"];

			if (!row.IsNull("SourceTableId"))
				retval.SourceTableId = (long)row["SourceTableId"];

			if (!row.IsNull("SourceTableAlias"))
				retval.SourceTableAlias = (string)row["SourceTableAlias"];

			if (!row.IsNull("SourceColumn"))
				retval.SourceColumn = (string)row["SourceColumn"];			
			return retval;
		}				
	}
}
