using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;

namespace Connectivity.Core.Database
{
	/// <summary>
	/// Static cache of stored-procedure parameter definitions, keyed per database so procedures
	/// with the same name in different databases do not share entries.
	/// </summary>
	public sealed class SqlParameterCache
	{
		#region private methods, fields, constructors

		#region Member Data
		private static Hashtable paramCache;
		#endregion

		private SqlParameterCache()
		{
		}

		/// <summary>
		/// Queries the server for the parameter definitions; throws ArgumentException if the
		/// procedure has no rows.
		/// </summary>
		private static SqlParameter[] DiscoverParameters(string spName, bool includeReturnValueParameter)
		{
			#region paramRow
			/*	
				* paramRow[0]     = PARAMETER_NAME
				* paramRow[1]     = TYPE_NAME
				* paramRow[2]     = LENGTH
				* paramRow[3]     = NULLABLE
				* paramRow[4]     = COLUMN_HAS_DEFAULT
				* paramRow[5]     = COLUMN_DEFAULT
				* paramRow[6]     = PARAMETER_TYPE (in,out, inout, return value)
				* paramRow[7]     = TABLE_CATALOG
				* paramRow[8]     = TABLE_OWNER
				* paramRow[9]     = TABLE_NAME
				* paramRow[10]    = COLUMN_NAME
				* paramRow[11]    = PROCEDURE_CATALOG
				* paramRow[12]    = PROCEDURE_SCHEMA
				* paramRow[13]    = PROCEDURE_NAME
				* paramRow[14]    = ORDINAL_POSITION
				* paramRow[15]    = IS_RESULT_PARAM
				* paramRow[16]    = AS_TABLE_TYPE
				* paramRow[17]    = AS_TABLE_COLUMN_TYPE
				* paramRow[18]    = AS_TABLE_NAME_ALIAS
				* paramRow[19]    = AS_TABLE_COLUMN_ALIAS
				* paramRow[20]    = CHARACTER_MAXIMUM_LENGTH
				* paramRow[21]    = CHARACTER_OCTET_LENGTH
				* paramRow[22]    = NUMERIC_PRECISION
				* paramRow[23]    = NUMERIC_SCALE
				* paramRow[24]   = TYPE_OWNER
				* paramRow[25]   = TYPE_SCHEMA
			*/
			#endregion

			// no caching; discover parameters
			string paramString = "@procedure_name";
			SqlParameter[] inputParameter = 
				{
					new SqlParameter(paramString, SqlDbType.NVarChar, 128)
				};
			inputParameter[0].Value = spName;

			DataSet paramRows = SqlAccess.ExecuteDataset(CommandType.StoredProcedure, "sp_procedure_params_rowset", inputParameter);
			DataTable paramTable = paramRows.Tables[0];

			// A procedure with no parameters still returns its return-value row, so zero rows
			// means it was not found.
			if(paramTable.Rows.Count <= 0) 
			{
				throw new ArgumentException("Stored procedure '" + spName + "' not found", "spName");
			}

			SqlParameter[] parameters;
			int j;
			if (includeReturnValueParameter)
			{
				//  Create the structure for the parameters
				parameters = new SqlParameter[paramTable.Rows.Count];
				j = 0;
			}
			else
			{
				// Without the return value the first row is skipped, so 4 rows give 3 parameters
				// read from rows 1 to 3.
				parameters = new SqlParameter[paramTable.Rows.Count - 1];
				j = 1;
			}


			for (int i=0, m=parameters.Length; i<m; i++)
			{ 

				DataRow row = (DataRow)paramTable.Rows[i+j];
				parameters[i] = new SqlParameter();

				parameters[i].ParameterName = (string)row["PARAMETER_NAME"];
				// A type name missing from paramTypes gives null and the cast throws, so new
				// server types must be added to the table.
				parameters[i].SqlDbType = (SqlDbType)paramTypes[(string)row["TYPE_NAME"]];
				// Only directions 1, 2 and 4 are mapped; any other code makes the cast throw.
				parameters[i].Direction = (ParameterDirection)paramDirections[(short)row["PARAMETER_TYPE"]];
				parameters[i].Size = (row["CHARACTER_OCTET_LENGTH"] == DBNull.Value) ? 0 : (int)row["CHARACTER_OCTET_LENGTH"];
				parameters[i].Precision = (row["NUMERIC_PRECISION"] == DBNull.Value) ? (byte)0 : (byte)((short)row["NUMERIC_PRECISION"]);
				parameters[i].Scale = (row["NUMERIC_SCALE"] == DBNull.Value) ? (byte)0 : (byte)((short)row["NUMERIC_SCALE"]);
				// For nvarchar the size is replaced by the character length, since the octet
				// length is twice the characters.
				if (parameters[i].SqlDbType == SqlDbType.NVarChar)
				{
					parameters[i].Size =(row["CHARACTER_MAXIMUM_LENGTH"] == DBNull.Value) ? 0 : (int)row["CHARACTER_MAXIMUM_LENGTH"];
				}
			}

			return parameters;
		}

		#endregion private methods, fields, constructors

		#region caching functions

		static SqlParameterCache()
		{
			// Synchronized wrappers let several threads read and add entries without extra
			// locking.
			paramCache = Hashtable.Synchronized(new Hashtable());

			paramTypes = Hashtable.Synchronized(new Hashtable());
			paramTypes.Add("bigint",SqlDbType.BigInt);
			paramTypes.Add("binary",SqlDbType.Binary);
			paramTypes.Add("bit",SqlDbType.Bit);
			paramTypes.Add("char",SqlDbType.Char);
			paramTypes.Add("datetime",SqlDbType.DateTime);
			paramTypes.Add("decimal",SqlDbType.Decimal);
			paramTypes.Add("float",SqlDbType.Float);
			paramTypes.Add("image",SqlDbType.Image);
			paramTypes.Add("int",SqlDbType.Int);
			paramTypes.Add("money",SqlDbType.Money);
			paramTypes.Add("nchar",SqlDbType.NChar);
			paramTypes.Add("ntext",SqlDbType.NText);
			paramTypes.Add("numeric",SqlDbType.Decimal);
			paramTypes.Add("nvarchar",SqlDbType.NVarChar);
			paramTypes.Add("real",SqlDbType.Real);
			paramTypes.Add("smalldatetime",SqlDbType.SmallDateTime);
			paramTypes.Add("smallint",SqlDbType.SmallInt);
			paramTypes.Add("smallmoney",SqlDbType.SmallMoney);
			paramTypes.Add("sql_variant",SqlDbType.Variant);
			paramTypes.Add("text",SqlDbType.Text);
			paramTypes.Add("timestamp",SqlDbType.Timestamp);
			paramTypes.Add("tinyint",SqlDbType.TinyInt);
			paramTypes.Add("uniqueidentifier",SqlDbType.UniqueIdentifier);
			paramTypes.Add("varbinary",SqlDbType.VarBinary);
			paramTypes.Add("varchar",SqlDbType.VarChar);

			paramDirections= Hashtable.Synchronized(new Hashtable());
			paramDirections.Add((short)1,ParameterDirection.Input);
			paramDirections.Add((short)2,ParameterDirection.InputOutput);
			paramDirections.Add((short)4,ParameterDirection.ReturnValue);
		}

		#region Member Data
		private static Hashtable paramTypes;
		private static Hashtable paramDirections;
		#endregion

		/// <summary>
		/// Each caller gets its own copies, so setting Value on them never changes the cached
		/// definitions.
		/// </summary>
		private static SqlParameter[] CloneParameters(SqlParameter[] originalParameters)
		{
			SqlParameter[] clonedParameters = new SqlParameter[originalParameters.Length];

			for (int i=0, m =originalParameters.Length; i<m;i++)
			{
				clonedParameters[i] = (SqlParameter) ((ICloneable)originalParameters[i]).Clone();
			}

			return clonedParameters;
		}

		private static SqlParameter[] GetParameters(string spName, bool includeReturnValueParameter)
		{
			// Key is database:procedure, with a suffix when the return value is included, since
			// the two forms hold different arrays.
			string hashKey = TransactionBase.ActiveTransactionContext.Connection.Database + ":" + spName+ (includeReturnValueParameter ? ":include ReturnValue Parameter" : "");
			SqlParameter[] cachedParameters;
			
			cachedParameters = (SqlParameter[])paramCache[hashKey];
			
			// Two threads can both miss and discover at once; the later write just replaces an
			// equal array.
			if (cachedParameters == null)
			{
				paramCache[hashKey] = cachedParameters = DiscoverParameters(spName, includeReturnValueParameter);
			}

			return CloneParameters(cachedParameters);
		}

		/// <summary>
		/// Lets a System Service get parameter set information.
		/// </summary>
		/// <param name="spName">The name of the stored procedure</param>
		/// <returns>An array of SqlParameters</returns>
		public static SqlParameter[] GetSystemSpParameterSet(string spName)
		{
			//WARNING: System Services should only call system services, and should never call
			//any database stored procedures.  Attempting to use this method to call a 
			//DB stored procedure will result in queries being run against system.dbo.
			SqlParameter[] parameterSet;
			// Runs against the master database, so the cache key uses that database name.
			using(new Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresMaster))
			{
				parameterSet = GetParameters(spName, false);
			}
			return parameterSet;

		}

		/// <summary>
		/// Gets a set of stored procedure parameters.  If it is in the cache, the 
		/// parameters are retrieved there; If not, information is looked up in the 
		/// sp_procedure_params_rowset stored procedure.  If there is an error looking up the
		/// params, this function checks to see if there is a site access error.
		/// If so, it propagates the exception.  Otherwise, it checks to see how many
		/// times the current site has tried to connect.  If too many times, propagates the exception
		/// Otherwise, calls OnSiteAccessDenied() and recalls this function. 
		/// </summary>
		/// <param name="spName">The name of the Stored procedure</param>
		/// <param name="includeReturnValueParameter">whether or not to include a return value parameter in the set.</param>
		/// <returns>An array of SqlParameters</returns>
		public static SqlParameter[] GetSpParameterSet(string spName, bool includeReturnValueParameter)
		{
			

			//get gets the parameters out of the cache, discovers and sets them in there.
			try
			{
				return GetParameters(spName, includeReturnValueParameter);
			}
			catch
			{
				TransactionContext tc = TransactionBase.ActiveTransactionContext;
				// Only dbo contexts get a retry; other users see the original exception.
				if(tc.DatabaseUser != DatabaseUser.Site)
				{
					throw;
				}

				//this call doesn't map to permissions, we're using metadata about the sp, so there is nothing to determine a site access denied.
				tc.OnSiteAccessDenied();
				// A second failure is not caught and reaches the caller.
				return GetParameters(spName, includeReturnValueParameter);
			}
			
		}

		/// <summary>
		/// Gets a set of stored procedure parameters.  If it is in the cache, the 
		/// parameters are retrieved there; If not, information is looked up in the 
		/// sp_procedure_params_rowset stored procedure.  
		/// </summary>
		/// <param name="spName">The name of the Stored procedure</param>
		/// <returns>An array of SqlParameters</returns>
		public static SqlParameter[] GetSpParameterSet(string spName)
		{
			return GetSpParameterSet(spName, false);
		}

		/// <summary>
		/// Clears the Sp Parameter Cache for all of the records associated with this site.
		/// Thread safe.
		/// </summary>
		public static void ClearSpParameterCache()
		{
			//the cache entries are keyed by databasename:spname
			string sitePortion = TransactionBase.ActiveTransactionContext.Connection.Database + ":";

			ArrayList keysToRemove;
			// Enumerating a Hashtable while it changes throws, so keys are gathered and removed
			// under one lock.
			lock(paramCache.SyncRoot)
			{
				keysToRemove = new ArrayList();
				//find the list of parameters we're supposed to delete from the cache.
				foreach (string key in paramCache.Keys)
				{
					if (key.StartsWith(sitePortion))
					{
						keysToRemove.Add(key);
					}
				}

				//remove them while still in the lock
				foreach (string key in keysToRemove)
				{
					paramCache.Remove(key);
				}

			}
		}
		#endregion
	}
}
