/*
 * Wraps the administrative database operations for the knowledge master server as static methods
 * over SqlAccess: option storage, vault creation, attach, detach, drop, backup and restore, login
 * setup, permission grants, maintenance and file-system commands run on the database server. Most
 * methods fill a parameter array taken from SqlParameterCache or built inline, then run a stored
 * procedure or a text command through SqlAccess. Many open a Transaction or AdhocTransaction to
 * choose the target database (master, system, or a named vault) and the login, so calls nested
 * inside one run on that context. Several flows chain calls in a fixed order: attach and restore
 * first write the database and then fix its owner and prune its users. The
 * IncrementalBackupRestore nested class keeps its on/off switch as a knowledge option and resets
 * backup history and change state whenever that switch is set.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Data.SqlTypes;
using System.Threading;
using System.Text;
using System.IO;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	public class KnowledgeMasters
	{
		#region SProc Constants
		
		private const string GET_KNOWLEDGE_OPTION_SP			= "GetKnowledgeOption";
		private const string SET_KNOWLEDGE_OPTION_SP			= "SetKnowledgeOption";

		private const string GET_BIG_KNOWLEDGE_OPTION_SP		= "GetBigKnowledgeOption";
		private const string SET_BIG_KNOWLEDGE_OPTION_SP		= "SetBigKnowledgeOption";
		
		private const string GET_FRAGMENTED_INDEXES_SP			= "GetFragmentedIndexes";
		private const string DEFRAGMENT_INDEXES_SP				= "DefragmentIndexes";
		
		private const string CREATE_VAULT_SP					= "CreateKnowledgeVaultDatabase";

		private const string BACKUP_DB_SP						= "BackupDb";

		/// <summary>
		/// These system procedures get their parameters through GetSystemSpParameterSet rather than
		/// GetSpParameterSet, as do DROP_DATABASE_USER_SP and the other sp_ names below.
		/// </summary>
		private const string DETACH_DB_SP						= "sp_detach_db";
		private const string ATTACH_DB_SP						= "sp_attach_db";
		private const string HELP_DB_SP							= "sp_helpdb";
		private const string GET_ALL_DBFILES					= "GetAllDBFiles";
		private const string RENAME_DB_SP						= "sp_renamedb";
		private const string VERIFY_DB_BACKUP_SP				= "VerifyDBBackup";


		private const string GET_PRODUCTS						= "GetProducts";
		private const string SET_PRODUCT						= "SetProduct";
		private const string GET_FACILITIES						= "GetFacilities";
		private const string SET_FACILITY						= "SetFacility";
		private const string CLEAR_FACILITIES					= "ClearFacilities";

		private const string GET_BACKUPHISTORY_SP				= "GetBackupHistory";
		private const string DELETE_BACKUPHISTORY_SP			= "DeleteBackupHistory";
		private const string ADD_BACKUPHISTORYRECORD_SP			= "CreateBackupHistory";
		private const string GET_BACKUPS_COUNT_SP				= "GetBackupsCount";

		private const string GET_INCREMENTAL_BACKUP_RESTORE_INFO_SP = "GetIncrementalBackupRestoreInfo";
		private const string RETURN_TIMESTAMP_SP = "ReturnTimestamp";
		
		private const string DROP_DATABASE_USER_SP	= "sp_revokedbaccess";
	
		#endregion

		#region Script Constants
		private const string CREATE_DATABASE_USER = "MasterCreateVaultSys.sql";
		private const string CORE_CREATE_DB_SCRIPT = "MasterCreate.sql";
		private const string CHANGE_DBOWNER_SCRIPT = "ChangeDBOwner.sql";
		#endregion

		/// <summary>
		/// Knowledge option key under which SetDateForLastBackup stores the date string and
		/// GetNumberOfDaysSinceLastBackup reads it back.
		/// </summary>
		private const string LAST_BACKUP_DATE		= "Last Backup Date";

		#region SQL Server Err Codes
		// 
		// http://msdn.microsoft.com/en-us/library/aa937483(SQL.80).aspx
		//
		internal const int DB_FILE_EXISTS_SQL_CODE		= 5170;
		/// <summary>
		/// SQL error numbers that the catch blocks below compare against to turn specific server
		/// failures into CoreException codes or to ignore them.
		/// </summary>
		internal const int INVALID_LOGIN_SQL_CODE		= 18456;
		internal const int CANNOT_DROP_OWNER_SQL_CODE	= 15183;
		internal const int USER_HAS_EXIST_SQL_CODE		= 15110;
		internal const int INVALID_USER_SQL_CODE		= 4060;
		#endregion

        internal const int INCORRECT_VERSION    = 3169;

		public const string IdOptionName = "_MasterId";

		#region All Knowledge Masters Methods
		/// <summary>
		/// Private constructor so the class is never instantiated; every member is reached
		/// statically.
		/// </summary>
		private KnowledgeMasters(){}

        #region Return timestamp
        /// <summary>
        /// Returns the timestamp from the database in the local time zone.
        /// </summary>
        /// <returns></returns>
        public static DateTime ReturnTimestamp()
        {
            // Supported transaction against the system database, so an ambient transaction is
            // joined if one is present.
            using (new Database.Transaction(TransactionReqs.Supported, DatabaseReqs.RequiresSystem))
            {
                DateTime timestamp = (DateTime)SqlAccess.ExecuteScalar(RETURN_TIMESTAMP_SP, (object[])null);
                // ToLocalTime treats a value of unspecified kind, as read from the server here, as
                // UTC before converting it.
                return timestamp.ToLocalTime();
            }
        }
        #endregion

        #region Knowledge Option Procedures

        public static string GetKnowledgeOption(string optionName)
		{
            // The procedure's second parameter is switched to Output, and the option value is read
            // from it after the call; the scalar result of ExecuteScalar is ignored.
            SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(GET_KNOWLEDGE_OPTION_SP);

			paramArray[0].Value = optionName;
			paramArray[1].Direction = ParameterDirection.Output;

			SqlAccess.ExecuteScalar( CommandType.StoredProcedure, GET_KNOWLEDGE_OPTION_SP, paramArray);

			// The "as string" cast yields null when the output is DBNull, so a missing option
			// comes back as null; IncrementalBackupRestore.Init relies on that null to detect an
			// unset option.
			return ((string) (paramArray[1].Value as string));
		}

		/// <summary>
		/// Unlike GetKnowledgeOption, this reads the value from the first column of the first
		/// result row and returns an empty string when the procedure returns no row.
		/// </summary>
		public static string GetBigKnowledgeOption(string optionName)
		{
            SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(GET_BIG_KNOWLEDGE_OPTION_SP);

			paramArray[0].Value = optionName;

			string result = string.Empty;
			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_BIG_KNOWLEDGE_OPTION_SP, paramArray))
			{
				if (reader.Read())
				{
					result = reader.GetSqlString(0).ToString();
				}
			}
			return result;
		}

		/// <summary>
		/// Writes a short option through the stored procedure; large values go through
		/// SetBigKnowledgeOption, whose values GetBigKnowledgeOption reads back.
		/// </summary>
		public static void SetKnowledgeOption(string optionName, string optionValue)
		{
			SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(SET_KNOWLEDGE_OPTION_SP);

			paramArray[0].Value = optionName;
			paramArray[1].Value = optionValue;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_KNOWLEDGE_OPTION_SP, paramArray);
		}

		public static void SetBigKnowledgeOption(string optionName, string optionValue)
		{
            SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(SET_BIG_KNOWLEDGE_OPTION_SP);

			paramArray[0].Value = optionName;
			paramArray[1].Value = optionValue;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_BIG_KNOWLEDGE_OPTION_SP, paramArray);
		}
        
        #endregion

		#region  Knowledge Vault Database Administration Procedures
		#region Create Knowledge Vault Database (s)
		/// <summary>
		/// Places both files in the directory that holds the system database's data file, named
		/// after the database, for example "Vault1.mdf" and "Vault1_log.ldf".
		/// </summary>
		public static void CreateKnowledgeDatabase(string databaseName)
		{
			// Returns an empty string when the system database's data file is not found;
			// Path.Combine then leaves just the bare file names.
			string dbdir = GetDefaultDatabaseLocation(true);
			string datafile = Path.Combine(dbdir, databaseName + ".mdf");
			string logfile = Path.Combine(dbdir, databaseName + "_log.ldf");	

			CreateKnowledgeDatabase(databaseName, datafile, logfile);
		}

		public static void CreateKnowledgeDatabase(string databaseName, string mdfFile, string ldfFile)
		{
			// Runs as the System user against the system database with no transaction, since a
			// CREATE DATABASE issued by the procedure cannot run inside a user transaction.
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.System))
			{
				try
				{
					SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(CREATE_VAULT_SP);

					paramArray[0].Value = databaseName;
					// Null or empty file paths are sent as empty strings, so the procedure always
					// receives a non-null value.
					paramArray[1].Value = (mdfFile != null && mdfFile.Length > 0 ? mdfFile : string.Empty);
					paramArray[2].Value = (ldfFile != null && ldfFile.Length > 0 ? ldfFile : string.Empty);

					SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, CREATE_VAULT_SP, paramArray);
				}
				catch(Exception ex)
				{
					SqlException sqlex = ex as SqlException;
					// A file-already-exists error is reported with the database name; every other
					// failure is wrapped with the original exception as its cause.
					if(sqlex != null && sqlex.Number == DB_FILE_EXISTS_SQL_CODE)
					{
						throw new CoreException(CoreErrCodes.DbFileAlreadyExists, databaseName);
					}
					else
					{
						throw new CoreException(CoreErrCodes.CreateKnowledgeVaultDatabase, ex);
					}
				}
			}
        }
		#endregion

		public static void BackupDB(string dbName, string backuppath, string description)
		{
			// Backups use the long command timeout from configuration instead of the default,
			// because their length grows with database size.
			int timeout = DatabaseConfiguration.Instance().Timeouts.LongCommand;

			SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(BACKUP_DB_SP);
			paramArray[0].Value = dbName;
			paramArray[1].Value = backuppath;	
			paramArray[2].Value = description;			

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, BACKUP_DB_SP, timeout, paramArray);
		}

		/// <summary>
		/// Asks the server-side procedure to check the backup at the given path, with the long
		/// timeout, and does not restore anything.
		/// </summary>
		public static void VerifyDBBackup(string backupPath)
		{
			int timeout = DatabaseConfiguration.Instance().Timeouts.LongCommand;

			SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(VERIFY_DB_BACKUP_SP);
			paramArray[0].Value = backupPath;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, VERIFY_DB_BACKUP_SP, timeout, paramArray);
		}

		#region Attach and Detach Procedures

		/// <summary>
		/// Attaches a vault from its data and log files, then hands ownership to the configured
		/// system user and removes users whose permissions do not carry over.
		/// </summary>
		public static void AttachDatabase(string vaultName, string datafile, string logfile)
		{
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				// Check db compatibility befote attaching it.
				//
				if(!IsDatabaseFileCompatible(new FileInfo(datafile)))
				{
					throw new CoreException(CoreErrCodes.DatabaseServerNotCompatible);
				}

				DatabaseConfiguration dbconfig = DatabaseConfiguration.Instance();
				SqlParameter[] paramArray = SqlParameterCache.GetSystemSpParameterSet(ATTACH_DB_SP);

				paramArray[0].Value = vaultName;
				paramArray[1].Value = datafile;
				paramArray[2].Value = logfile;

				int timeout = dbconfig.Timeouts.LongCommand;
				// The attach uses the long timeout because the server may need time to open and
				// recover the files.
				SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ATTACH_DB_SP, timeout, paramArray);
			}

			// These two run after the master-scoped transaction has been disposed; each opens its
			// own ad hoc transaction on the newly attached database, which exists only once the
			// attach has succeeded.
			ChangeDBOwner(vaultName);

			ClearDatabaseUsers(vaultName);
		}

		public static void DetachDatabase(string databaseName)
		{
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				// Single-user mode with immediate rollback removes other connections that would
				// otherwise block the detach.
				SetSingleUser(databaseName, true);

				SqlParameter[] paramArray = SqlParameterCache.GetSystemSpParameterSet(DETACH_DB_SP);

				paramArray[0].Value = databaseName;
				// The second argument of sp_detach_db is passed as the string "true".
				paramArray[1].Value = "true";

				SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DETACH_DB_SP, paramArray);
                MySqlConnector.MySqlConnection.ClearAllPools();
			}
		}
		#endregion

		#region Drop Database Procedure
		/// <summary>
		/// Drops a database as the System user from master after trying to clear its other
		/// connections.
		/// </summary>
		public static void DropDatabase(string databaseName)
		{
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.System))
			{
				try
				{
					// Failure here is swallowed so the drop is still attempted.
					SetSingleUser(databaseName, true);
				}
				catch
				{
					// cannot set the database in single user mode if there are no active connection exists.
					//
				}

				// QuoteName wraps the name as an identifier so names with spaces or brackets form
				// a valid statement.
				string query = "DROP DATABASE " + DataUtils.QuoteName(databaseName);

				SqlAccess.ExecuteNonQuery(CommandType.Text, query);
                MySqlConnector.MySqlConnection.ClearAllPools();
			}
		}
		#endregion

		#region Create and Update SQL logins
		/// <summary>
		/// Creates the login for the Site or System user; UpdateSQLLogin calls the same path with
		/// updateOnly set.
		/// </summary>
		public static void CreateSQLLogin(DatabaseUser databaseuser)
		{
			CreateSQLLogin(databaseuser, false);
		}

		public static void UpdateSQLLogin(DatabaseUser databaseuser)
		{
			CreateSQLLogin(databaseuser, true);
		}

		/// <summary>
		/// Runs the login script from the system scripts store as Admin against master and then
		/// grants the server-level view permissions to the same login.
		/// </summary>
		private static void CreateSQLLogin(DatabaseUser databaseuser, bool updateOnly)
		{
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				#region Create SQL Login for a KVM
				string scriptfile = CREATE_DATABASE_USER;
                string scriptstore = DatabaseConfiguration.Instance().SystemScriptsStore;
				string fullpath = Path.Combine(scriptstore, scriptfile);

				SqlParameter[] paramArray = new SqlParameter[]
					{
						new SqlParameter("@User", SqlDbType.NVarChar, 128),
						new SqlParameter("@Password", SqlDbType.NVarChar, 128),
						new SqlParameter("@issystem", SqlDbType.Bit),
						new SqlParameter("@updateonly", SqlDbType.Bit)
					};
				// The @updateonly bit is passed through to the script, which decides what to do
				// with an existing login.
				paramArray[3].Value = updateOnly;

				string user;
				switch(databaseuser)
				{
					case DatabaseUser.Site:
					{
                        // The login name is kept in user so it can be passed on to
                        // GrantSQLPermissions after the script.
                        paramArray[0].Value = user = DatabaseConfiguration.Instance().SiteUser;
						paramArray[1].Value = DatabaseConfiguration.Instance().SitePassword;
						paramArray[2].Value = false;
						break;
					}
					case DatabaseUser.System:
					{
						paramArray[0].Value = user = DatabaseConfiguration.Instance().SystemUser;
						paramArray[1].Value = DatabaseConfiguration.Instance().SystemPassword;
						paramArray[2].Value = true;
						break;
					}
					default:
					{
						// Any other DatabaseUser value, such as Admin, is rejected before the
						// script runs.
						throw new ApplicationException("can only create site and system users");
					}
				}

				SQLScript.ExecuteScript(fullpath, paramArray);

				GrantSQLPermissions(user);

				#endregion
			}
		}

		/// <summary>
		/// Splits the collation name on underscores and rejects it if any segment is exactly "CS".
		/// For example "Latin1_General_CS_AS" throws InvalidDatabaseCollation, while
		/// "Latin1_General_CI_AS" passes; the match is case-sensitive, so a lowercase "cs" segment
		/// passes.
		/// </summary>
		public static void ValidateCollation(string collation)
		{
			string[] partialCollList = collation.Split('_');

			foreach(string item in partialCollList)
			{
				if(item == "CS" )
					throw new CoreException(CoreErrCodes.InvalidDatabaseCollation, collation);
			}
		}

		/// <summary>
		/// Creates the system database from the MasterCreate.sql script, as Admin against master,
		/// after settling and validating its collation.
		/// </summary>
		public static void CreateKnowledgeMasterDatabase()
		{
			#region Create SQL Login for a KVM
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();

				string collation = dbConfig.SystemDatabase.DefaultCollation;

				// An empty configured collation falls back to the collation of the current
				// database in the master-scoped transaction.
				if(collation == string.Empty)
				{
					collation = GetDatabaseCollation();
				}

				// Validation runs before the try block, so a rejected collation surfaces as
				// InvalidDatabaseCollation rather than being wrapped as
				// CreateSystemMasterDatabase.
				ValidateCollation(collation);

				try
				{
					string scriptfile = CORE_CREATE_DB_SCRIPT;
					string scriptstore = dbConfig.SystemScriptsStore;
					string fullpath = Path.Combine(scriptstore, scriptfile);

					SqlParameter[] paramArray = new SqlParameter[]
					{
						new SqlParameter("@SystemDatabase", SqlDbType.NVarChar, 255),
						new SqlParameter("@Collation", SqlDbType.NVarChar, 255)
					};

					paramArray[0].Value = dbConfig.SystemDatabase.Name;
					paramArray[1].Value = collation;

					SQLScript.ExecuteScript(fullpath, paramArray);
				}
				catch(Exception ex)
				{
					SqlException sqlex = ex as SqlException;
					// As in CreateKnowledgeDatabase, an existing data file maps to
					// DbFileAlreadyExists with the system database name; anything else is wrapped.
					if(sqlex != null && sqlex.Number == DB_FILE_EXISTS_SQL_CODE)
					{
						throw new CoreException(CoreErrCodes.DbFileAlreadyExists, dbConfig.SystemDatabase.Name);
					}
					else
					{
						throw new CoreException(CoreErrCodes.CreateSystemMasterDatabase, ex);
					}
				}
			}
			#endregion
		}

		public static void ChangeDBOwner(string databasename)
		{
			using (AdhocTransaction transaction = new AdhocTransaction(TransactionReqs.RequiresNone, databasename, DatabaseUser.Admin))
			{
                DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();
                
                try
                {
                    string scriptfile = CHANGE_DBOWNER_SCRIPT;
                    string scriptstore = dbConfig.SystemScriptsStore;
                    string fullpath = Path.Combine(scriptstore, scriptfile);

                    SqlParameter[] paramArray = new SqlParameter[] { new SqlParameter("@SystemUser", SqlDbType.NVarChar, 128) };

                    paramArray[0].Value = DatabaseConfiguration.Instance().SystemUser;

                    SQLScript.ExecuteScript(fullpath, paramArray);
				}
				catch(SqlException ex)
				{
					// ignore if the dbowner changing fails because already dbo, in some scenarios
					// it may fail to change the dbowner.
					if(ex.Number != CANNOT_DROP_OWNER_SQL_CODE && ex.Number != USER_HAS_EXIST_SQL_CODE)
					{
						throw;
					}
				}
			}
		}
		#endregion

		#region Method to verify if the given login is valid.
		// Check for valid sql login in the server.
		//
		public static bool IsValidSqllogin(string user, string pass)
		{
			try
			{
				DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();

				// Get the session sql connection string and change the user and password
				// to the login sql login that need to be verified.
				//
				string dbConnection = dbConfig.GetDatabaseConnectionString(dbConfig.SystemDatabaseServer, "master", user, pass);

				using(MySqlConnector.MySqlConnection cnn = new MySqlConnector.MySqlConnection(dbConnection))
				{
					cnn.Open();
				}
			}
			catch(MySqlConnector.MySqlException ex)
			{
				// Only the invalid-login error number maps to false; any other connection failure,
				// such as an unreachable server, propagates to the caller.
				if(TransactionContext.SqlServerErrorNumber(ex) == INVALID_LOGIN_SQL_CODE)
				{
					return false;
				}
				else
				{
					throw;
				}
			}

			return true;
		}
		#endregion

		#region Methods to check for a db exist, for restore a db or to shrink a db
		/// <summary>
		/// Counts the rows in master.dbo.sysdatabases with a matching name and returns true when
		/// the count is at least one; the name is sent as a parameter.
		/// </summary>
		public static bool DoesDbExist(string databaseName)
		{
			string commandText = "SELECT count(*) FROM master.dbo.sysdatabases WHERE name=@databaseName";

			SqlParameter[] paramArray = new SqlParameter[] { new SqlParameter("@databaseName", SqlDbType.NVarChar, 255)};

			paramArray[0].Value = databaseName;

			int count = Convert.ToInt32(SqlAccess.ExecuteScalar(CommandType.Text, commandText, paramArray));

			return (count > 0);
		}

		/// <summary>
		/// Restores a backup under a new or existing name, moving its data and log files into the
		/// destination directory, or into master's data directory when none is given, then fixes
		/// ownership and users.
		/// </summary>
		public static void RestoreDB(string dbName, string backuppath, string destDirectory, bool isMaster)
		{
			DatabaseConfiguration config = DatabaseConfiguration.Instance();
			
			// Get the logical file names to be used from the backup file supplied.
			//

			string mdfFile = string.Empty;
			string logFile = string.Empty;

			string mdfPath = string.Empty;
			string logPath = string.Empty;

			// RESTORE FILELISTONLY lists the logical files inside the backup; their logical names
			// are needed for the MOVE clauses below.
			string query = "RESTORE FILELISTONLY FROM DISK = " + DataUtils.QuoteString(backuppath);

			using (DbDataReader filereader = SqlAccess.ExecuteReader(CommandType.Text, query) )
			{
				string logicalFileType = string.Empty;
				while(filereader.Read())
				{
					SqlString type = filereader.GetSqlString(2); // fileproperty FileGroupName
					logicalFileType = type.ToString();
				
					// Rows are told apart by the value "D" for data and "L" for log; if the backup
					// holds several files of one kind, the last row read wins.
					if(logicalFileType == "D")
					{
						// Read the logical name of the MDF file
						//
						SqlString loginmdf = filereader.GetSqlString(0); // Logical name of the primary database file
						mdfFile = loginmdf.ToString();
					
					}
					else if(logicalFileType == "L")
					{
						// Read the logical name of the LDF file
						//
						SqlString loginldf = filereader.GetSqlString(0); // Logical name of the log file
						logFile = loginldf.ToString();
					}
				}
			}

			if(destDirectory != null && destDirectory.Length > 0)
			{
				mdfPath = destDirectory;
				logPath = destDirectory;
			}
			else
			{
				// With no destination given, the files go beside master's data file (baseonkvm
				// false), not beside the system database.
				mdfPath = logPath = GetDefaultDatabaseLocation(false);
			}

			// REPLACE overwrites an existing database of that name. For dbName "Vault1" and
			// destination D:\Data the files become D:\Data\Vault1.mdf and D:\Data\Vault1_log.ldf,
			// whatever the logical names were.
			query = "RESTORE DATABASE " + DataUtils.QuoteName(dbName) + 
					" FROM DISK = " + DataUtils.QuoteString(backuppath) +
					" WITH FILE=1, NOUNLOAD, STATS=10, RECOVERY, REPLACE" +
					", MOVE " + DataUtils.QuoteString(mdfFile) + " to " + DataUtils.QuoteString(Path.Combine(mdfPath, dbName) + ".mdf") +
					", MOVE " + DataUtils.QuoteString(logFile) + " to " + DataUtils.QuoteString(Path.Combine(logPath, dbName + "_log") + ".ldf");

            // The default timeout is used when restoring the master database and the long timeout
            // otherwise.
            int timeout = isMaster ? config.Timeouts.DefaultCommand : config.Timeouts.LongCommand;

            SqlAccess.ExecuteNonQuery(CommandType.Text, query, timeout);

            // Ownership and user cleanup follow the restore for the same reason as in
            // AttachDatabase: they need the database to exist.
            ChangeDBOwner(dbName);

            ClearDatabaseUsers(dbName);
        }
        
        /// <summary>
        /// Removes any users on this database that don't actually have access to tables in the
        /// database - as happens on database restore if permissions were stored against the system 
        /// user at the previous location.
        /// </summary>
		private static void ClearDatabaseUsers(string dbName)
		{
		    using (AdhocTransaction transaction = new AdhocTransaction(TransactionReqs.RequiresNone, dbName))
		    {
		        // User names are collected first and dropped only after the reader is closed,
		        // since a connection generally cannot run another command while a reader is still
		        // open on it.
		        ArrayList users = new ArrayList();
		        
                using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text,
                    "select name from dbo.sysusers where hasdbaccess=1 and name<>'dbo' and uid not in (select uid from dbo.sysobjects)"))
                {
                    while (reader.Read())
                    {
                        users.Add(reader.GetString(0));
                    }
                }

                foreach (string user in users)
                {
                    SqlParameter[] paramArray = SqlParameterCache.GetSystemSpParameterSet(DROP_DATABASE_USER_SP);
                
                    paramArray[0].Value = user;
			        
                    SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DROP_DATABASE_USER_SP, paramArray);
                }
            }
        }

		public static void RestoreCheck(string backupPath)
		{
			// RESTORE VERIFYONLY checks that the backup file is complete and readable without
			// restoring it.
			string query = "RESTORE VERIFYONLY FROM DISK = " + DataUtils.QuoteString(backupPath);

			SqlAccess.ExecuteNonQuery(CommandType.Text, query);
		}

		/// <summary>
		/// Finds the physical data and log file paths of a database from sp_helpdb; both outputs
		/// stay null when no matching file row is found.
		/// </summary>
		public static void GetDBFiles(string databaseName, out string mdfFile, out string ldfFile)
		{
			mdfFile = null;
			ldfFile = null;

			SqlParameter[] paramArray = SqlParameterCache.GetSystemSpParameterSet(HELP_DB_SP);

			paramArray[0].Value = databaseName;

			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, HELP_DB_SP, paramArray))
			{
				// sp_helpdb returns the database summary first; the per-file rows are in the
				// second result set.
				reader.NextResult();

				while (reader.Read())
				{
					string name = reader.GetSqlString(2).ToString().Trim();
					// The extension test is made on a lowercased copy, so ".MDF" also matches,
					// while the original casing is kept in the output; the last matching row of
					// each kind wins.
					string tempName = name.ToLower();

					// Get the name of the mdf file
					if (tempName.EndsWith(".mdf"))
					{
						mdfFile = name;
					}
					// Get the name of the log file
					else if (tempName.EndsWith(".ldf"))
					{
						ldfFile = name;
					}
				}
			}
		}

		#region Methods to get All databses
		/// <summary>
		/// Reads every result set of GetAllDBFiles and keeps only the names whose read-only flag is
		/// false.
		/// </summary>
		public static ArrayList GetAllDBFiles()
		{
			ArrayList dbs = new ArrayList();
			
			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_DBFILES, (SqlParameter[])null))
			{
				// The do/while form reads the first result set before NextResult advances, so no
				// set is skipped.
				do
				{
					while(reader.Read())
					{
						string name = reader.GetSqlString(1).ToString();
						bool isReadOnly = reader.GetSqlBoolean(2).IsTrue;

						if(!isReadOnly)
						{
							dbs.Add(name);
						}
					}
				}
				while (reader.NextResult());
			}

			return dbs;
		}
		#endregion

		/// <summary>
		/// Renames a database through sp_renamedb with the old and new names in that order.
		/// </summary>
		public static void RenameDB(string oldName, string newName)
		{
			SqlParameter[] paramArray = SqlParameterCache.GetSystemSpParameterSet(RENAME_DB_SP);

			paramArray[0].Value = oldName;
			paramArray[1].Value = newName;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, RENAME_DB_SP, paramArray);
		}
		
		/// <summary>
		/// Get File Size of the ODM
		/// </summary>
		public static long GetDatabaseSize(string databaseName)
		{
			// Opens an ad hoc transaction on the named database so dbo.SYSFILES refers to that
			// database's files.
			using (AdhocTransaction transaction = new AdhocTransaction(TransactionReqs.Supported, databaseName))
			{
				string commandText = "SELECT SUM(SIZE) FROM dbo.SYSFILES";

				int totalsize = Convert.ToInt32(SqlAccess.ExecuteScalar(CommandType.Text, commandText, (SqlParameter[])null));
				// SYSFILES sizes are in 8 KB pages; the 8L literal makes the product a long so
				// large totals do not overflow an int. For example 1280 pages give 1280 * 8 * 1024
				// = 10,485,760 bytes.
				long nbytes = totalsize * 8L * 1024L;

				return nbytes;
			}
		}

		#region Methods to get the Fragmented Indexes and To do Defragmentation on the Indexes using DBCC
		/// <summary>
		/// Returns the trimmed table names the procedure reports for the given thresholds; rows
		/// with a null or empty name are skipped.
		/// </summary>
		public static ArrayList GetFragmentedIndexes(int nScanDensity, int nLogicalFrag, int nPageCount)
		{
			ArrayList tableList = new ArrayList();
			SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(GET_FRAGMENTED_INDEXES_SP);

			// The first two thresholds are passed as decimals and the page count as an int.
			paramArray[0].Value = (decimal)nScanDensity;
			paramArray[1].Value = (decimal)nLogicalFrag;
			paramArray[2].Value = nPageCount;

			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_FRAGMENTED_INDEXES_SP, paramArray))
			{
                while (reader.Read())
                {
                    if (!reader.IsDBNull(0) && reader.GetString(0) != String.Empty)
                    {
                        tableList.Add(reader.GetString(0).Trim());
                    }
                }
            }

			return tableList;
		}
		
		/// <summary>
		/// Runs the defragmentation procedure for a single table name, such as one returned by
		/// GetFragmentedIndexes.
		/// </summary>
		public static void DefragmentTable(string strTableName)
		{
			SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(DEFRAGMENT_INDEXES_SP);

			paramArray[0].Value = strTableName;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DEFRAGMENT_INDEXES_SP, paramArray);
		}
		#endregion
		#endregion

		#region Method to delete All Functions and procedures
		#region Deleting Database Accessors (Procedures and Functions)
		/// <summary>
		/// Drops every user-defined procedure, view and function in the current database, using one
		/// DROP statement per kind.
		/// </summary>
		public static void DeleteDatabaseAccessors()
		{
            // The parameter cache is emptied first because it holds parameter sets for procedures
            // that are about to be dropped.
            SqlParameterCache.ClearSpParameterCache();
			
			string commandText = "SELECT xtype, name from sysobjects " +
								 "where " +
								 "(objectproperty(id, 'IsProcedure')=1 OR objectproperty(id, 'IsView')=1 OR objectproperty(id, 'IsScalarFunction')=1 OR objectproperty(id, 'IsInlineFunction')=1 OR objectproperty(id, 'IsTableFunction')=1) AND " +
								 "objectproperty(id,'IsMSShipped')=0";

			// Run through each object
			//
			StringBuilder FnBuilder = new StringBuilder();
			StringBuilder SPBuilder = new StringBuilder();
			StringBuilder ViewBuilder = new StringBuilder();

			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, commandText))
			{
				while(reader.Read())
				{
					SqlString type = reader.GetSqlString(0);
					string objType = type.ToString().Trim();

					string name = reader.GetSqlString(1).ToString().Trim();

					// FN, IF and TF are the scalar, inline and table-valued function types, all
					// dropped with DROP FUNCTION.
					if(objType == "FN" || objType == "IF" || objType == "TF")
					{
						if (FnBuilder.Length==0)
						{
							// The first name starts the statement and later ones are appended with
							// commas; procedures A and B give "Drop Procedure [dbo].A,[dbo].B".
							FnBuilder.AppendFormat("Drop Function [dbo].{0}", name);
						}
						else
						{
							FnBuilder.AppendFormat(",[dbo].{0}", name);
						}						
					}
					else if(objType == "P")
					{
						if (SPBuilder.Length==0)
						{
							SPBuilder.AppendFormat("Drop Procedure [dbo].{0}", name);
						}
						else
						{
							SPBuilder.AppendFormat(",[dbo].{0}", name);
						}						
					}
					else if(objType == "V")
					{
						if (ViewBuilder.Length==0)
						{
							ViewBuilder.AppendFormat("Drop View [dbo].{0}", name);
						}
						else
						{
							ViewBuilder.AppendFormat(",[dbo].{0}", name);
						}						
					}
				}
			}

			// Functions are dropped first, then procedures, then views; a kind with no objects
			// issues no statement.
			if (FnBuilder.Length>0)
			{
				SqlAccess.ExecuteNonQuery(CommandType.Text, FnBuilder.ToString());
			}

			if (SPBuilder.Length>0)
			{
				SqlAccess.ExecuteNonQuery(CommandType.Text, SPBuilder.ToString());
			}

			if (ViewBuilder.Length>0)
			{
				SqlAccess.ExecuteNonQuery(CommandType.Text, ViewBuilder.ToString());
			}
		}
		#endregion
		#endregion

		#region Method to Check whether the given Db object exist in the database
		/// <summary>
		/// objectType is an OBJECTPROPERTY name such as 'IsProcedure'; the method returns true when
		/// an object of that name has the property set to 1.
		/// </summary>
		public static bool DBObjectExists(string objectName, string objectType)
		{
			SqlParameter[] paramArray = new SqlParameter[] {	new SqlParameter("@objectName", SqlDbType.NVarChar, 128),
																new SqlParameter("@objectType", SqlDbType.NVarChar, 128) };
			paramArray[0].Value = objectName;
			paramArray[1].Value = objectType;

			string commandText =
				"select * from dbo.sysobjects where id = object_id(@objectName) and OBJECTPROPERTY(id, @objectType) = 1";

			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, commandText, paramArray) )
			{
				return (reader.HasRows);
			}
		}

		public static void DBShrink()
		{
			// DB_NAME() makes the shrink apply to whichever database the current connection is
			// using.
			string commandText = @"DECLARE @dbName nvarchar(128)
SET @dbName = DB_NAME()
DBCC SHRINKDATABASE(@dbName)";

			int timeout = DatabaseConfiguration.Instance().Timeouts.LongCommand;

			SqlAccess.ExecuteNonQuery(CommandType.Text, commandText, timeout);
		}

		#endregion

		#region Get Default Server collation
		public static string GetDatabaseCollation()
		{
            // Reads the collation of the current database; CreateKnowledgeMasterDatabase calls it
            // inside a master-scoped transaction, which makes it master's collation there.
            string commandText = "SELECT DATABASEPROPERTYEX(DB_NAME(), N'Collation')";
            
            using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, commandText))
            {
                if (!reader.Read())
                {
                    throw new CoreException(CoreErrCodes.DatabaseError);
                }
                else
                {
                    return reader.GetSqlString(0).ToString();
                }
            }
		}
		#endregion

		#region Support for last backup date

		/// <summary>
		/// Returns whole days since the stored backup date, or -1 when the option is missing,
		/// empty, unparseable or in the future.
		/// </summary>
		public static int GetNumberOfDaysSinceLastBackup()
		{
			int numDays = -1;

			string lastBackupDate = GetKnowledgeOption(LAST_BACKUP_DATE);

			DateTime backupDate;
			if(lastBackupDate != null && lastBackupDate != string.Empty
				&& DateTime.TryParse(lastBackupDate, out backupDate))
			{
				// TimeSpan.Days drops the fractional part, so a backup 3.5 days ago reports 3; the
				// parsed date is compared with UTC now.
				TimeSpan time = DateTime.UtcNow - backupDate;
				numDays = time.Days;
				
				// Ignore date difference if backup is in the future relative to current date.
				if(numDays < 0)
				{
					numDays = -1;
				}
			}

			return numDays;
		}
		
		public static void SetDateForLastBackup(DateTime date)
		{
			// The date is stored as its culture-formatted string, which DateTime.TryParse reads
			// back in GetNumberOfDaysSinceLastBackup.
			SetKnowledgeOption(LAST_BACKUP_DATE, date.ToString());
		}

		#endregion

		#region Methods for Product
		/// <summary>
		/// Saves a product's name, display name and version through SetProduct, in that parameter
		/// order.
		/// </summary>
		public static void SetProduct(Product pd)
		{
            SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(SET_PRODUCT);

			paramArray[0].Value = pd.ProductName;
			paramArray[1].Value = pd.DisplayName;
			paramArray[2].Value = pd.Version;
			
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_PRODUCT, paramArray);
		}
		
		public static ArrayList GetProducts()
		{
			// Builds Product objects from the columns name, display name and version, in result
			// order.
			ArrayList prodarray = new ArrayList();
			
			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_PRODUCTS, (SqlParameter[])null) )
			{
				while(reader.Read())
				{
					Product pd = new Product();
					pd.ProductName = reader.GetSqlString(0).ToString();
					pd.DisplayName = reader.GetSqlString(1).ToString();
					pd.Version = reader.GetSqlString(2).ToString();
		
					prodarray.Add(pd);
				}
			}
			
			return prodarray;
		}
		#endregion

		#region Facility Management Methods
		/// <summary>
		/// Removes all facility rows through the ClearFacilities procedure; SetFacility then adds
		/// entries back one at a time.
		/// </summary>
		public static void ClearFacility()
		{
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, CLEAR_FACILITIES);
		}
		
		public static void SetFacility(Facility fac)
		{
            SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(SET_FACILITY);

			paramArray[0].Value = fac.Name;
			paramArray[1].Value = fac.DisplayName;
			
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_FACILITY, paramArray);
		}
		
		public static ArrayList GetFacilities()
		{
			// Builds Facility objects from the name and display name columns, in result order.
			ArrayList faclist = new ArrayList();
			
			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_FACILITIES, (SqlParameter[])null) )
			{
				while(reader.Read())
				{
					Facility fac = new Facility();
					fac.Name = reader.GetSqlString(0).ToString();
					fac.DisplayName = reader.GetSqlString(1).ToString();
		
					faclist.Add(fac);
				}
			}
			return faclist;
		}
		#endregion

		/// <summary>
		/// Returns the directory of a database's data file: the system database when baseonkvm is
		/// true, otherwise master; an empty string when no data file is found.
		/// </summary>
		public static string GetDefaultDatabaseLocation(bool baseonkvm)
		{
			string dbName = baseonkvm ? DatabaseConfiguration.Instance().SystemDatabase.Name : "master";

			string mdfFile;
			string ldfFile;

			GetDBFiles(dbName, out mdfFile, out ldfFile);

			if(mdfFile != null && mdfFile.Length > 0)
			{
				return Path.GetDirectoryName(mdfFile);
			}
			else
			{
				return string.Empty;
			}
		}

		#region Incremental backup support
		/// <summary>
		/// Maps each row to a BackupHistory: id as a long, UTC date, folder, then the post-backup
		/// state Guid.
		/// </summary>
		public static ArrayList GetBackupHistory()
		{
			ArrayList historyList = new ArrayList();

			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_BACKUPHISTORY_SP, (SqlParameter[])null))
			{
				while (reader.Read())
				{
					BackupHistory record = new BackupHistory();

					record.BackupID = reader.GetInt64(0);
					record.BackupDateTimeUTC = reader.GetDateTime(1);
					record.BackupFolder = reader.GetString(2);
					record.PostBackupStateId = reader.GetGuid(3);

					historyList.Add(record);
				}
			}

			return historyList;
		}

		/// <summary>
		/// The procedure takes the date first, then the folder and the id, which differs from this
		/// method's argument order.
		/// </summary>
		public static void AddBackupHistoryRecord(string backupFolderName, DateTime backupDateTime, Guid postBackupId)
		{
            SqlParameter[] paramArray = SqlParameterCache.GetSpParameterSet(ADD_BACKUPHISTORYRECORD_SP);

			paramArray[0].Value = backupDateTime;
			paramArray[1].Value = backupFolderName;
			paramArray[2].Value = postBackupId;
			
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_BACKUPHISTORYRECORD_SP, paramArray);
		}

		/// <summary>
		/// Clears all backup history rows; IncrementalBackupRestore.SetEnabled calls this whenever
		/// the switch is set.
		/// </summary>
		public static void DeleteBackupHistory()
		{
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_BACKUPHISTORY_SP);
		}

		/// <summary>
		///  Check if already a full backup is done on this server.
		/// </summary>
		public static bool IsFullBackupDone()
		{
			// The scalar count is cast straight to int; any nonzero count means a full backup is
			// recorded.
			return (0 != (int)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, GET_BACKUPS_COUNT_SP, (SqlParameter[])null));
		}

		/// <summary>
		/// Combines the backup count with the metadata change states; admin changes take
		/// precedence, and user changes are considered only when there are none.
		/// </summary>
		public static BackupRestoreInfo GetBackupRestoreInfo()
		{
			BackupRestoreInfo backupRestoreInfo = new BackupRestoreInfo();

			ChangeState systemChangeState = MetadataState.Instance.SystemChangeState();
			ChangeState userChangeState = MetadataState.Instance.UserChangeState(null);

			backupRestoreInfo.IsFullBackupDone = IsFullBackupDone();

			backupRestoreInfo.IsAdminMadeChanges = systemChangeState.Flag;
			if (backupRestoreInfo.IsAdminMadeChanges)
			{
				backupRestoreInfo.IncrementalRestoreRestriction = systemChangeState.Detail;
			}
			else
			{
				string vaultName = userChangeState.Database;
				// A user change is recognised by a non-empty database name in the user change
				// state rather than by its Flag.
				if (vaultName != null && vaultName.Length > 0)
				{
					backupRestoreInfo.IsUserMadeChanges = true;
					backupRestoreInfo.VaultName = vaultName;
					backupRestoreInfo.IncrementalRestoreRestriction = userChangeState.Detail;
				}
			}
		
			return backupRestoreInfo;
		}

		public static IncrementalBackupRestoreInfo GetIncrementalBackupRestoreInfo()
		{
			IncrementalBackupRestoreInfo incrementalBackupRestoreInfo = new IncrementalBackupRestoreInfo();
			// When the feature is off or its facility is missing, the returned object keeps its
			// default values and no query runs.
			if (!KnowledgeMasters.IncrementalBackupRestore.Enabled)
			{
				return incrementalBackupRestoreInfo;
			}

			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_INCREMENTAL_BACKUP_RESTORE_INFO_SP))
			{
				if (reader.Read())
				{
					// Only the first row is read: the incremental backup count and the days since
					// the last incremental backup.
					incrementalBackupRestoreInfo.IncrementalBackupsCount = reader.GetInt32(0);
					incrementalBackupRestoreInfo.DaysFromLastIncrementalBackup = reader.GetInt32(1);
				}
			}

			// The server is eligible only when neither the system change flag nor the user change
			// flag is set.
			incrementalBackupRestoreInfo.IsServerEligibleForIncRestore = !(MetadataState.Instance.SystemChangeState().Flag || MetadataState.Instance.UserChangeState(null).Flag);
			
			return incrementalBackupRestoreInfo;
		}
		#endregion

		#region Single user Stuff
		/// <summary>
		/// Switches a database between single-user and multi-user mode; ROLLBACK IMMEDIATE rolls
		/// back open transactions of other connections instead of waiting.
		/// </summary>
		public static void SetSingleUser(string databaseName, bool benable)
		{
			string query = "ALTER DATABASE " + DataUtils.QuoteName(databaseName) +" SET " + (benable ? "SINGLE_USER" : "MULTI_USER") +" WITH ROLLBACK IMMEDIATE";

			SqlAccess.ExecuteNonQuery(CommandType.Text, query);

			// SQL Server says the database is in single user mode but when running this SQL directly
            // it gave exceptions. Seem like need to wait for sometime before new connections are affected.
			//
			if(benable)
			{
				// While there there're processes, wait some more and check again
				int threadCount = 1;

				query = "SELECT COUNT(*) FROM sysprocesses WHERE dbid=DB_ID(" + DataUtils.QuoteString(databaseName) + ")";
				// Polls sysprocesses for connections to the database at most 10 times, sleeping
				// 1000 ms after each nonzero count, so the method waits about 10 seconds at most
				// and then returns even if connections remain.
				for (int i =0; i < 10 && threadCount > 0; i++)
				{
					threadCount = Convert.ToInt32(SqlAccess.ExecuteScalar(CommandType.Text, query));

					if (threadCount > 0)
					{
						Thread.Sleep(1000);
					}
				}
			}
		}
		#endregion

		#region Methods to access sample sql permissions

		/// <summary>
		/// Returns true only when the System login holds both VIEW SERVER STATE and VIEW ANY
		/// DEFINITION; the self-join yields a row only if both permissions are present.
		/// </summary>
		public static bool CheckSQLPermissions()
		{
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.System))
			{
				// The major version comes from the active transaction's connection, which the
				// enclosing using block has just opened.
				Version version = new Version(((DbConnection) Transaction.ActiveTransactionContext.Connection).ServerVersion);

				if (version.Major <= 8)
				{
					// Full "view server scan" permissions do not exist on 2000 servers, defer to public role check when invoked (we allow everyone).
					return true;
				}

				string checkPermissionCommand = @"SELECT 1 FROM fn_my_permissions(null, 'server') AS f1 
                                    INNER JOIN  fn_my_permissions(null, 'server') AS f2
                                    ON f2.[permission_name] = 'VIEW ANY DEFINITION'
                                    WHERE f1.[permission_name] = 'VIEW SERVER STATE'";

				using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, checkPermissionCommand))
				{
					return reader.HasRows;
				}
			}
		}

		/// <summary>
		/// Grants the view permissions to every site user from LegacySystems and then to the system
		/// user, all in one Admin transaction on master.
		/// </summary>
		public static void GrantSQLPermissions()
		{
			List<string> names = LegacySystems.GetSiteUsers();

			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				foreach (string name in names)
				{
					GrantSQLPermissions(name);
				}
				GrantSQLPermissions(DatabaseConfiguration.Instance().SystemUser);
			}
		}

		/// <summary>
		/// Needs an active Transaction, because the server version is read from
		/// Transaction.ActiveTransactionContext; both callers open one first.
		/// </summary>
		private static void GrantSQLPermissions(string user)
		{
			Version version = new Version(((DbConnection) Transaction.ActiveTransactionContext.Connection).ServerVersion);

			// Full "view server scan" permissions do not exist on 2000 servers, defer to public role check when invoked (we allow everyone).
			if (version.Major <= 8)
			{
				return;
			}
			
			string commandText = @"if exists (select * from master.dbo.syslogins where loginname = {0} )
	BEGIN
		GRANT VIEW SERVER STATE TO {1}
		GRANT VIEW ANY DEFINITION TO {1}
	END";

			// The login name is quoted as a string literal for the syslogins lookup and as an
			// identifier for the GRANTs, so a missing login is skipped without error.
			SqlAccess.ExecuteNonQuery(CommandType.Text, string.Format(commandText, DataUtils.QuoteString(user), DataUtils.QuoteName(user)));
		}
		#endregion


		#region Methods to check compatibility with database server
		/// <summary>
		/// Refuses a data file only when both versions are known (positive) and the file's version
		/// is higher than the server's; for example server 100 and file 120 give false, while an
		/// unknown version (-1) on either side gives true.
		/// </summary>
		public static bool IsDatabaseFileCompatible(FileInfo mdfFile)
		{
			using (Connectivity.Core.Database.Transaction transaction	 = new Connectivity.Core.Database.Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				int serverDBFileVersion		= KnowledgeMasters.GetMasterDatabaseVersion();
				int inputDBFileVersion = KnowledgeMasters.GetDatabaseFileVersion(mdfFile);

				if( serverDBFileVersion > 0 && inputDBFileVersion > 0 &&  serverDBFileVersion < inputDBFileVersion )
				{
					return false;
				}

				return true;
			}
		}

		public static int GetDatabaseFileVersion(FileInfo mdfFile)
		{
			//	DBCC CHECKPRIMARYFILE (N'[drive:][\path\]<master_file_name>', optionvalue)  

			//0 - Checks the sysaltfiles table for the specified file name. Only 1 and 0 are returned. 0 indicates other than master database file.
			//1 - Checks the sysaltfiles table for the specified file name. Only file name entry is returned as 1.
			//2 - Returns the version number of dbo.sysdatabases table. Only version number will be returned.
			//3 - Returns the dbbackup field from the row in the dbo.sysdatabases table. Only the file name is returned. This is the recommended option for checking to determine whether a file is master device for the master database. This is the default option if you do not specify an option.

			string commandText = string.Format("DBCC CHECKPRIMARYFILE (N'{0}', 2)", mdfFile.FullName.Replace("'", "''"));

			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, commandText))
			{
				while(reader.Read())
				{
					// Scans the rows for the one labelled "Database version", compared
					// case-insensitively, and parses its value; -1 means no such row was found.
					if( reader[0]!= null && reader[1] != null )
					{
						if( string.Compare(reader[0].ToString() , "Database version" ,true) == 0 )
							return int.Parse(reader[1].ToString());
					}
				}
			}

			return -1;
		}

		public static int GetMasterDatabaseVersion()
		{
			// DATABASEPROPERTY with 'Version' gives the internal version number of master,
			// compared against the file's version above.
			string commandText = "SELECT DATABASEPROPERTY( 'master' , 'Version' )";
			
			using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, commandText))
			{
				if(reader.Read())
				{
					// Returns -1 when no row comes back, which IsDatabaseFileCompatible treats as
					// unknown.
					return reader.GetInt32(0);
				}
			}

			return -1;
		}
		#endregion

		#region methods to get database server properties
		public static ArrayList GetDBServerFixedDrives()
		{
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				ArrayList drvList = new ArrayList();
				// Rows from all three xp_fixeddrives calls go into one temporary table, ":\" is
				// appended to each drive name, and the table is dropped in the same batch.
				string commandText = @"create table #fixdrv ( Name NVARCHAR(260) NOT NULL, Size int NOT NULL )
insert #fixdrv EXECUTE master.dbo.xp_fixeddrives
insert #fixdrv EXECUTE master.dbo.xp_fixeddrives 1
insert #fixdrv EXECUTE master.dbo.xp_fixeddrives 2
update #fixdrv set Name = Name + ':\'
SELECT Name, Size FROM #fixdrv order by Name
drop table #fixdrv";

				using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, commandText, (SqlParameter[])null))
				{
					while (reader.Read())
					{
						string name = reader.GetSqlString(0).ToString();
						int freesize = reader.GetInt32(1);

						// The second column is passed to FixedDrive as its size value.
						drvList.Add(new FixedDrive(name, freesize));
					}
				}

				return drvList;
			}
		}

		public static void GetDBServerFolderChildren(string parentFolder, out ArrayList files, out ArrayList folders)
		{
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				files = new ArrayList();
				folders = new ArrayList();
				// xp_dirtree with depth 1 and the file flag lists only the direct children of the
				// folder together with an IsFile marker.
				string commandText = @"create table #filetmp (Name nvarchar(260) NOT NULL, depth int NOT NULL, IsFile bit NULL)
insert #filetmp EXECUTE master.dbo.xp_dirtree @parentFolder, 1, 1
select Name, IsFile from #filetmp order by Name
drop table #filetmp";

				SqlParameter[] paramArray = new SqlParameter[1];
				paramArray[0] = new SqlParameter("@parentFolder", SqlDbType.NVarChar, 260);
				paramArray[0].Value = parentFolder;

				using (DbDataReader reader = SqlAccess.ExecuteReader(CommandType.Text, commandText, paramArray))
				{
					while (reader.Read())
					{
						// Entries whose IsFile value is true go to files and all others to
						// folders, both sorted by name.
						if (reader.GetBoolean(1))
						{
							files.Add(reader.GetSqlString(0).ToString());
						}
						else
						{
							folders.Add(reader.GetSqlString(0).ToString());
						}
					}
				}
			}
		}
		#endregion

		#region methods to execute file system operations at database server
		public static bool CopyFileAtDBServer(string sourcePath,  string destinationPath)
		{
			int timeout = DatabaseConfiguration.Instance().Timeouts.LongCommand;

            // The copy uses the long timeout; /V and /Y are passed to the copy command along with
            // both quoted paths.
            return ExecuteCommandAtDBServer("copy /V /Y " + QuoteCommandPath(sourcePath) + " " + QuoteCommandPath(destinationPath), timeout);
		}

		public static bool PathExistsAtDBServer(string path)
		{
			return ExecuteCommandAtDBServer("dir " + QuoteCommandPath(path));
		}

		public static bool DeleteFileAtDBServer(string filePath)
		{
			return ExecuteCommandAtDBServer("del /Q " + QuoteCommandPath(filePath));
		}

		public static bool ClearReadOnlyFlagAtDBServer(string filePath)
		{
			return ExecuteCommandAtDBServer("attrib -R " + QuoteCommandPath(filePath));
		}

		// Paths cannot contain double quotes, so they are dropped to keep the argument inside its quotes.
		private static string QuoteCommandPath(string path)
		{
			// For example the input a"b becomes "ab" including the outer quotes; a null path
			// becomes "".
			return "\"" + (path == null ? string.Empty : path.Replace("\"", string.Empty)) + "\"";
		}

        /// <summary>
        /// Overload that runs the command with the default command timeout.
        /// </summary>
        private static bool ExecuteCommandAtDBServer(string command)
        {
            int timeout = DatabaseConfiguration.Instance().Timeouts.DefaultCommand;

            return ExecuteCommandAtDBServer(command, timeout);
        }

        /// <summary>
        /// Runs a shell command on the database server through xp_cmdshell and returns true only
        /// when its exit code is 0.
        /// </summary>
        private static bool ExecuteCommandAtDBServer(string command, int timeout)
        {
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				try
				{
					// xp_cmdshell is switched on just for this call and switched off again in the
					// finally block, even when the command throws.
					SetExtendSProcs(true);

					// no_output discards the command's text output; only the return code reaches
					// @ret.
					string queryString = "exec @ret=master.dbo.xp_cmdshell @Cmd, no_output ";
                    
                    SqlParameter[] paramArray = new SqlParameter[2];
					paramArray[0] = new SqlParameter("@ret", SqlDbType.Int);
					paramArray[0].Direction = ParameterDirection.Output;
					paramArray[1] = new SqlParameter("@Cmd", SqlDbType.NVarChar, 1024);
					paramArray[1].Value = command;

					SqlAccess.ExecuteNonQuery(CommandType.Text, queryString, timeout, paramArray);

					// The output parameter holds the exit code; nonzero codes, such as from dir on
					// a missing path, give false.
					return (0 == (int)paramArray[0].Value);
				}
				finally
				{
					SetExtendSProcs(false);
				}
			}
		}

		private static void SetExtendSProcs(bool state)
		{
			// Compares the first four characters of the product version string with 8.00 and
			// changes settings only above that; show advanced options is enabled just long enough
			// to set xp_cmdshell and then turned off.
			string commandText =
				"if  substring(convert(nvarchar(20), serverproperty('ProductVersion') ), 1, 4) > 8.00 " +
				"BEGIN " +
				"EXEC sp_configure 'show advanced options', 1 " +
				"RECONFIGURE " +
				"EXEC sp_configure 'xp_cmdshell'," + (state ? "1" : "0") +
				" RECONFIGURE " +
				"EXEC sp_configure 'show advanced options', 0 " +
				"RECONFIGURE " +
				"END";

			int timeout = DatabaseConfiguration.Instance().Timeouts.LongCommand;

			SqlAccess.ExecuteNonQuery(CommandType.Text, commandText, timeout);
		}
		#endregion

        /// <summary>
        /// Keeps the incremental backup/restore switch as a knowledge option, guarded by the
        /// "IncrementalBackupRestore" facility.
        /// </summary>
        public class IncrementalBackupRestore
        {
            private static readonly string Tag = "IncrementalBackupRestoreEnabled";

            public static bool CheckFacility()
            {
                FacilityConfiguration facilityConfig = FacilityConfiguration.Instance();
                return facilityConfig.CheckFacility("IncrementalBackupRestore");
            }

            /// <summary>
            /// Reads as false whenever the facility is absent; setting it without the facility does
            /// nothing.
            /// </summary>
            public static bool Enabled
            {
                get
                {
                    if (!CheckFacility()) 
                    { 
                        return false; 
                    }
                    return GetEnabled();
                }
                set 
                {
                    if (CheckFacility()) 
                    {
                        SetEnabled(value);
                    }
                }
            }

            /// <summary>
            /// Value that Init writes when the option has never been stored.
            /// </summary>
            public static bool EnabledDefault
            {
                get
                {
                    return true;
                }
            }

            public static void Init()
            {                
                // The default is written only when the option is missing (GetKnowledgeOption
                // returned null), so an existing setting is never overwritten.
                if (CheckFacility() && KnowledgeMasters.GetKnowledgeOption(Tag) == null)
                {
                    KnowledgeMasters.SetKnowledgeOption(Tag, Convert.ToString(EnabledDefault));
                }
            }
            private static bool GetEnabled()
            {
                // Case-insensitive comparison with "True", so any other stored text, or null,
                // means disabled.
                return (string.Compare(KnowledgeMasters.GetKnowledgeOption(Tag), bool.TrueString, true) == 0);
            }

            /// <summary>
            /// Stores the new flag and then resets all incremental state: backup history, resource
            /// change logs and metadata change state, so later incremental backups start from a
            /// clean base.
            /// </summary>
            private static void SetEnabled(bool flag)
            {
                KnowledgeMasters.SetKnowledgeOption(Tag, Convert.ToString(flag));

                KnowledgeMasters.DeleteBackupHistory();
                ResourceStore.ClearResourceChangeLogs();
                MetadataState.Instance.ResetChangeState();                

                Guid? StateID = null;
                // Enabling assigns a fresh Guid as StateID; disabling leaves StateID as an empty
                // string.
                if (flag) // On Enabling we want to create new StateID.
                {
                    StateID = Guid.NewGuid();
                }

                MetadataState.Instance.StateID = StateID.HasValue ? StateID.Value.ToString() : string.Empty;
            }

        }
    }
}
#endregion
#endregion
