/*
 * Defines an abstract migration step tied to a database name, and one concrete step that upgrades
 * a master database. Execute runs a SQL script first, then a fixed series of stored-procedure
 * calls. These set role and user-group system names, remove four permissions from one role, create
 * an everyone group, and grant a server permission to the configured system user. It then reads
 * every user's stored password, rehashes each with a fresh salt, and finally deletes database
 * accessors. Each helper fills a cached parameter array by position, so values must follow the
 * procedure's parameter order.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Data.Common;
using System.Data;
using System.Reflection;
using System.Resources;

using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Base for migration steps that run code rather than only a script; subclasses put their work
	/// in Execute and can read the target database name through DbName.
	/// </summary>
	public abstract class CodeMigrationOperation : MigrationOperation
	{
		private string m_dbName;

		/// <summary>
		/// Performs this migration operation.
		/// </summary>
		public abstract void Execute();

		/// <summary>
		/// Returns the name of the database this operaion operates against.
		/// </summary>
		public string DbName
		{
			get { return m_dbName; }
		}

		/// <summary>
		/// Creates a new instance of the MigrationOperation class.
		/// </summary>
		protected CodeMigrationOperation(string databasename)
		{
			m_dbName = databasename;
		}
	}
	
	public class MasterMigrate5_0_0to5_0_6 : CodeMigrationOperation
	{
		///////////////////////////////////////////////////////////////////
		// Constants
		///////////////////////////////////////////////////////////////////
		
		private const string SCRIPT = "MasterSchema_5.0.0_to_5.0.6.sql";
		private const string SET_USER_GROUP_SYSTEM_NAME_SP = "migrate_SetUserGroupSystemName";
		private const string SET_ROLE_SYSTEM_NAME_SP = "migrate_SetRoleSystemName";
		private const string CREATE_EVERYONE_GROUP_SP = "migrate_CreateEveryoneGroup";
		private const string DELETE_PERMISSION_FROM_ROLE_SP = "migrate_DeletePermissionFromRole";

		///////////////////////////////////////////////////////////////////
		// Constructor
		///////////////////////////////////////////////////////////////////
		
		public MasterMigrate5_0_0to5_0_6(string databaseName) : base(databaseName)
		{
		}
		
		///////////////////////////////////////////////////////////////////
		// Methods
		///////////////////////////////////////////////////////////////////
		
		public override void Execute()
		{
			// The script runs before any stored-procedure call below; the calls that follow run in
			// this fixed order.
			Connectivity.Core.DataAccess.ScriptMigrationOperation.ExecuteMigrationScript(SCRIPT);
			SetRoleSystemNames();
			RemoveObsoleteRolePermissions();
			SetUserGroupSystemNames();
			AddEveryoneGroup();
			GrantPermissionsToSystemUser();//Bug #1171534, grant view server state permissions to system user
			// GetUsersPasswords reads all users first, then UpdatePassword writes a new hash and
			// salt for each of them.
			UpdatePassword(GetUsersPasswords());			
			
			//delete database accessors because the user they used to connect with has been removed by the upgrade
			KnowledgeMasters.DeleteDatabaseAccessors();
		}
		

		//Bug #1171534, grant view server state permissions to system user
		private void GrantPermissionsToSystemUser()
		{
			// Runs against the master database as the admin user; the using block disposes the
			// Transaction when the grant finishes or throws.
			using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				// The first four characters of the server's ProductVersion are compared with 8.00,
				// so "9.00.1399" gives 9.00 and the grant runs, while "8.00.194" gives 8.00 and it
				// is skipped. QUOTENAME brackets the user name before it is joined into the
				// dynamic GRANT text.
				string sGrantStmt = "if  substring(convert(nvarchar(20), serverproperty('ProductVersion') ), 1, 4) > 8.00 begin declare @stmt nvarchar(400); set @stmt = N'GRANT VIEW SERVER STATE TO ' + QUOTENAME(@systemUser); Exec (@stmt) end";
				SqlParameter systemUserParam = new SqlParameter("@systemUser", SqlDbType.NVarChar, 256);
				systemUserParam.Value = DatabaseConfiguration.Instance().SystemUser;
	
				int iTimeout = DatabaseConfiguration.Instance().Timeouts.LongCommand;
				SqlAccess.ExecuteNonQuery(CommandType.Text, sGrantStmt, iTimeout, new SqlParameter[] { systemUserParam });
			}
		}

		private void AddEveryoneGroup()
		{
			// ResMgr object for localized strings
			ResourceManager resMgrRole = new ResourceManager( "Connectivity.Core.DataAccess.UserRolePermissionResources", Assembly.Load("Connectivity.Core") );
			
			// The parameter set is looked up by procedure name, and slot 0 receives the group
			// name.
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(CREATE_EVERYONE_GROUP_SP);
			spSqlParams[0].Value = resMgrRole.GetString("EveryoneGroup"); //have to get english name from .resx
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, CREATE_EVERYONE_GROUP_SP, DatabaseConfiguration.Instance().Timeouts.LongCommand, spSqlParams);
		}

		private void SetRoleSystemNames()
		{
			// ResMgr object for localized strings
			ResourceManager resMgrRole = new ResourceManager( "Connectivity.Core.DataAccess.MigrationOperations.MigrationResources", Assembly.Load("Connectivity.Core") );

			// Each call passes the resource string as the localized name, plus an English name and
			// a system name, which are the same literal in every call here.
			SetRoleSystemName(resMgrRole.GetString("R4_AdminRole"),					"Administrator", "Administrator");
			SetRoleSystemName(resMgrRole.GetString("R4_VaultEditorRole"),			"Vault Editor", "Vault Editor");
			SetRoleSystemName(resMgrRole.GetString("R4_VaultConsumerRole"),			"Vault Consumer", "Vault Consumer");
			SetRoleSystemName(resMgrRole.GetString("R4_ProductstreamEditorRole"),	"Productstream Creator", "Productstream Creator");
			SetRoleSystemName(resMgrRole.GetString("R4_ProductstreamConsumerRole"), "Productstream Reviewer", "Productstream Reviewer");
			SetRoleSystemName(resMgrRole.GetString("R4_ERPIntegratorRole"),			"ERP Manager", "ERP Manager");
			SetRoleSystemName(resMgrRole.GetString("R4_CCAdminRole"),				"Content Center Administrator", "Content Center Administrator");
			SetRoleSystemName(resMgrRole.GetString("R4_CCEditorRole"),				"Content Center Editor", "Content Center Editor");
			SetRoleSystemName(resMgrRole.GetString("R4_CCConsumerRole"),			"Content Center Consumer", "Content Center Consumer");	
		}

		private void RemoveObsoleteRolePermissions()
		{
			//CC READ/WRITE became obsolete and were removed
			DeletePermissionFromRole("Content Center Administrator", 46L);
			DeletePermissionFromRole("Content Center Administrator", 47L);
			DeletePermissionFromRole("Content Center Administrator", 48L);
			DeletePermissionFromRole("Content Center Administrator", 49L);
		}

		private void SetUserGroupSystemNames()
		{
			// ResMgr object for localized strings
			ResourceManager resMgrUG = new ResourceManager( "Connectivity.Core.DataAccess.MigrationOperations.MigrationResources", Assembly.Load("Connectivity.Core") );

			// Same pattern as SetRoleSystemNames, for four user groups, with the localized name
			// taken from the migration resources.
			SetUserGroupSystemName(resMgrUG.GetString("R4_AdministratorUser"),"Administrator", "Administrator");
			SetUserGroupSystemName(resMgrUG.GetString("R4_GuestUser"),		  "Guest", "Guest");
			SetUserGroupSystemName(resMgrUG.GetString("R4_CCReaderUser"),	  "CCReader", "CCReader");
			SetUserGroupSystemName(resMgrUG.GetString("R4_CCWriterUser"),	  "CCWriter", "CCWriter");
		}

		/// <summary>
		/// Fills slots 0 to 2 with localized, English and system name in that order and runs the
		/// procedure with the long-command timeout.
		/// </summary>
		private void SetRoleSystemName(string localizedName, string englishName, string systemName)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(SET_ROLE_SYSTEM_NAME_SP);
			spSqlParams[0].Value = localizedName;
			spSqlParams[1].Value = englishName;
			spSqlParams[2].Value = systemName;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_ROLE_SYSTEM_NAME_SP, DatabaseConfiguration.Instance().Timeouts.LongCommand,  spSqlParams);
		}

		private void SetUserGroupSystemName(string localizedName, string englishName, string systemName)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(SET_USER_GROUP_SYSTEM_NAME_SP);
			spSqlParams[0].Value = localizedName;
			spSqlParams[1].Value = englishName;
			spSqlParams[2].Value = systemName;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_USER_GROUP_SYSTEM_NAME_SP, DatabaseConfiguration.Instance().Timeouts.LongCommand,  spSqlParams);
		}

		private void DeletePermissionFromRole(string systemRoleName, long permissionId)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(DELETE_PERMISSION_FROM_ROLE_SP);
			spSqlParams[0].Value = systemRoleName;
			spSqlParams[1].Value = permissionId;
			// Unlike the other helpers, this call passes no timeout and uses the overload without
			// one.
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_PERMISSION_FROM_ROLE_SP, spSqlParams);
		}

		/// <summary>
		/// Converts password from clear text to hashed-type
		/// </summary>
		public static  void UpdatePassword(ArrayList users)
		{
			string salt;
			string hash;
			
			foreach (tmpUser u in users)
			{
				salt = SecurityTools.CreateSalt();
				hash = SecurityTools.CreatePasswordHash(u.m_password, salt);		

				SqlParameter[] saParams = SqlParameterCache.GetSpParameterSet("MIGRATE_UpdatePassword");
				saParams[0].Value = u.m_id;
				saParams[1].Value = hash;
				saParams[2].Value = salt;

				SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, "MIGRATE_UpdatePassword", saParams);		
			}

		}

		/// <summary>
		/// This function converts users from the old format (clear password) to 
		/// the new format (encoded password) required by .NET SE 2003
		/// </summary>
		private ArrayList GetUsersPasswords()
		{
			ArrayList users = new ArrayList();
			DbDataReader dr = null;

			try
			{
				// Result columns must arrive in the exact order BuildUser reads them by position.
				dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, "MIGRATE_GetAllUsers");
			
				while (dr.Read())
				{	
					string salt;
					string password;
					// Only the user id and the stored password are kept; the salt read here is not
					// passed on.
					User u = BuildUser(dr, out salt, out password);
					tmpUser tu = new tmpUser(u.Id, password);
					users.Add(tu);
				}
				// Closing inside try covers the normal path, and the finally block closes the
				// reader only if an exception left it open.
				dr.Close();
			}
			finally
			{
				if (dr != null && !dr.IsClosed)
					dr.Close();
			}

			return users;
		}

		/// <summary>
		/// This function builds the user object from a datareader.
		/// IMPORTANT: the order of the attributes must be the same in the database
		/// </summary>
		/// <returns>A user object built from a DataReader object</returns>
		private static User BuildUser(DbDataReader dr, out string salt, out string password)
		{
			// Reads thirteen columns by position: id, first name, last name, password, salt,
			// format byte, active flag, email, phone, last login, login seconds, passcode flag and
			// system name. Nullable string columns become null, and password and salt are returned
			// through out parameters.
			int index = 0;
			long id = dr.GetInt64(index++);
			string firstName = dr.GetSqlString(index).IsNull ? null : dr.GetSqlString(index).ToString(); 
			index++;
			string lastName = dr.GetSqlString(index).IsNull ? null : dr.GetSqlString(index).ToString(); 
			index++;
			password = dr.GetSqlString(index++).ToString();
			salt = dr.GetSqlString(index++).ToString();
			byte passwordFormat = dr.GetByte(index++);
			bool isActiveUser = dr.GetBoolean(index++);
			string m_sEmailAddress = dr.GetSqlString(index).IsNull ? null : dr.GetSqlString(index).ToString(); 
			index++;
			string m_sPhoneNumber = dr.GetSqlString(index).IsNull ? null : dr.GetSqlString(index).ToString(); 
			index++;
			DateTime dateLoggedIn = dr.GetDateTime(index++);
			long loginSeconds = dr.GetInt64(index++);
			bool isPasscodeForcedUsed = dr.GetBoolean(index++);
			string sysname = dr.GetSqlString(index).IsNull ? null : dr.GetSqlString(index++).ToString();

			
			User u = new User(id, firstName, lastName, isActiveUser, m_sEmailAddress, m_sPhoneNumber, sysname, 
				dateLoggedIn, loginSeconds, isPasscodeForcedUsed);
			return u;
		}

		///////////////////////////////////////////////////////////////////
		// Internal Classes
		///////////////////////////////////////////////////////////////////
		
		internal struct tmpUser
		{
			/// <summary>
			/// Pairs a user id with the password read before rehashing, so UpdatePassword can work
			/// without the full User object.
			/// </summary>
			public long m_id;
			public string m_password;

			public tmpUser(long id, string password)
			{
				m_id = id;
				m_password = password;
			}
		}
	}
}
