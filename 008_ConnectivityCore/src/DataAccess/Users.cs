using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Data.SqlTypes;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using static Connectivity.Core.Objects.Permission;
using Connectivity.Core.Security;
namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Data access for user accounts through stored procedures; all members are static and the
	/// private constructor blocks instances.
	/// </summary>
	public class Users
	{
		//SP
		private const string CREATE_USER_SP = "CreateUser";
		private const string GET_USER_BYID_SP = "GetUserById";
		private const string GET_USER_BY_NAME_SP = "GetUserByName";
		private const string GET_USER_BY_SYS_NAME_SP = "GetUserBySystemName";
		private const string GET_ALL_USERS_BYID_SP = "GetAllUsers";
		private const string GET_USERS_BYPERMISSION_SP = "GetUsersByPermission";
		private const string ADMIN_UPDATE_USER_SP = "AdminUpdateUser";
		private const string UPDATE_USER_SP = "UpdateUser";
		private const string GET_ACTIVE_ADMINS_SP = "GetActiveAdminUsers";
		private const string SET_CREATE_USER_ID_SP = "SetCreateUserID";
		private const string UPDATE_PASSWORD_SP = "UpdatePassword";
		
		private const string ADMIN_USER = "AdminUser";

		private Users()
		{
		}

		public static User AddUser( long userId, string name, string systemName, string password, bool isSuperUser, bool isActive, string firstName,string lastName,string email, long[] roleIdArray, long[] vaultIdArray, long[] licenseIdArray )
		{
			User user = null;

			// Create Security Salt String
			string securitySalt = SecurityTools.CreateSalt();

			// Create Password Hash
			string passwordHash = SecurityTools.CreatePasswordHash( password, securitySalt );

			// Parameters are filled by position, so this order must match the parameter order of
			// the stored procedure.
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet( CREATE_USER_SP );
			parms[0].Value = name;
			// A null system name goes to the database as SQL NULL.
			parms[1].Value = ( systemName == null? ( SqlString )SqlString.Null : systemName );
			parms[2].Value = passwordHash;
			parms[3].Value = securitySalt;
			parms[4].Value = firstName;
			parms[5].Value = lastName;
			parms[6].Value = email;
			parms[7].Value = isSuperUser;
			parms[8].Value = userId;
			parms[9].Value = isActive;
			// The procedure must return the new id as a bigint, or this cast throws.
			long newUserId = ( long )SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_USER_SP, parms);
			// The new row is read back so the caller gets the stored values, and so the role and
			// vault links below use the new id.
			user = GetUser(newUserId);

			// Update role info if provided
			if(roleIdArray != null && roleIdArray.Length > 0)
			{
				foreach(long roleId in roleIdArray)
				{
					// Role and vault links are added one call at a time with no transaction, so a
					// failure here leaves the user created with only part of its access.
					Roles.AddRole(user.Id, roleId);
				}
			}

			// Update vault info if provided
			if (vaultIdArray != null && vaultIdArray.Length > 0)
			{
				foreach(long vaultId in vaultIdArray)
				{
					// The third argument is the caller's userId, while user.Id is the newly
					// created account.
					KnowledgeVaults.AddUserToVault( user.Id, vaultId, userId );
				}
			}
			
			return user;
		}		
		
		public static int GetActiveAdminUserCount()
		{
			int retValue = 0;
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet( GET_ACTIVE_ADMINS_SP );

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ACTIVE_ADMINS_SP, parms))
			{
				// The procedure must return at least one row whose first column is an int count;
				// if Read returns false, GetInt32 throws.
				dr.Read();
				retValue = dr.GetInt32( 0 );
			}

			return retValue;
		}

		/// <summary>
		/// True only when the active admin count is exactly 1 and the id in the second result set
		/// equals userId.
		/// </summary>
		public static bool IsLastAdminUser( long userId )
		{
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet( GET_ACTIVE_ADMINS_SP );

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ACTIVE_ADMINS_SP, parms))
			{
				dr.Read();
				// With zero admins or more than one, this returns false without reading the second
				// result set.
				if( dr.GetInt32( 0 ) != 1 )
					return false;

				// The second result set must hold the id of the remaining admin as a bigint.
				dr.NextResult();
				dr.Read();
				if( dr.GetInt64( 0 ) == userId )
					return true;
			}
			return false;
		}
		/// <summary>
		/// Signs a user in; returns the user only when the name exists and the salted hash of
		/// password matches the stored hash.
		/// </summary>
		public static User GetUser(string userName, string password)
		{
			// Get User object by userName from database
			User user = null;
			string securitySalt = string.Empty;
			string passwordHash = string.Empty;
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_USER_BY_NAME_SP);
			parms[0].Value = userName;
			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_USER_BY_NAME_SP, parms))
			{
				// Safe Read of data from Data Reader
				if (dr.Read())
				{
					user = BuildUser(dr, out securitySalt, out passwordHash);
				}
			}	

			// Create Password Hash created from password + salt obtained from DB row
			string testHash = SecurityTools.CreatePasswordHash(password, securitySalt);

			// Verify that Password is correct by comparison of password hashes
			if(user == null || testHash != passwordHash)
			{
				// Throw login failure exception if User doesn't exist or password is bogus
				throw new EncodableException(SecurityErrCodes.InvalidUserPassword);
			}
			return user;
		}
		/// <summary>
		/// Throws InvalidUserId when no row matches, never returns null.
		/// </summary>
		public static User GetUser(long userId)
		{
			// Get User object by userId from database
			User user = null;
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_USER_BYID_SP);
			parms[0].Value = userId;
			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_USER_BYID_SP, parms))
			{
				// Safe Read of data from Data Reader
				if (dr.Read())
				{
					user = BuildUser(dr);
				}
			}
			if(user == null)
			{
				throw new CoreException(CoreErrCodes.InvalidUserId);
			}
			return user;
		}

		/// <summary>
		/// Licenses always come back empty, because GetUserLicenses returns a new empty list.
		/// </summary>
		public static UserInfo GetUserInfo( long userId )
		{
			UserInfo userInfo = null;

			// get the main user object
			User user = GetUser( userId );
			
			// get the roles for the user
			ArrayList roles = Roles.GetRoles( userId );

			// get the vaults and groups for the user
			ArrayList vaults = KnowledgeVaults.GetUserGroupKnowledgeVaults( userId );

			ArrayList licenses = GetUserLicenses( userId );

			// build the userInfo object
			userInfo = new UserInfo( user, roles, vaults, licenses );

			return userInfo;
		}

		/// <summary>
		/// Unlike GetUser, this returns null when the name is not found.
		/// </summary>
		public static User TryGetUser( string userName )
		{
			// Get User object by userName from database
			User user = null;
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet( GET_USER_BY_NAME_SP );
			parms[0].Value = userName;

			using ( DbDataReader dr = SqlAccess.ExecuteReader( CommandType.StoredProcedure, GET_USER_BY_NAME_SP, parms ) )
			{
				// Safe Read of data from Data Reader
				if ( dr.Read() )
				{
					user = BuildUser( dr );
				}
			}

			return user;
		}

		/// <summary>
		/// Throws InvalidUserId, the same code as an unknown id, when the name is not found.
		/// </summary>
		public static User GetUser( string userName )
		{
			User user = TryGetUser( userName );

			

			if ( user == null )
			{
				throw new CoreException( CoreErrCodes.InvalidUserId );
			}
			return user;
		}

		/// <summary>
		/// Throws InvalidUserId when no user has this system name (a user without one: this name).
		/// </summary>
		public static User GetUserBySystemName(string systemName)
		{
			// Get User object by systemName from database
			User user = null;
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_USER_BY_SYS_NAME_SP);
			parms[0].Value = systemName;
			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_USER_BY_SYS_NAME_SP, parms))
			{
				// Safe Read of data from Data Reader
				if (dr.Read())
				{
					user = BuildUser(dr);
				}
			}
			if(user == null)
			{
				throw new CoreException(CoreErrCodes.InvalidUserId);
			}
			return user;
		}
		
		/// <summary>
		/// Returns a list of all users in the system
		/// </summary>
		/// <returns>ArrayList of User</returns>
		public static ArrayList GetAllUsers()
		{

			// Get all users from database
			ArrayList users = new ArrayList();
			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_USERS_BYID_SP))
			{
				// Read user info from Data Reader

				while (dr.Read())
				{
					users.Add(BuildUser(dr));
				}
			}
			return users;
		}

		/// <summary>
		/// AllowAny skips the permission query and returns every user.
		/// </summary>
		public static ArrayList GetUsersByPermission( SystemPermission permissionId )
		{
			if( permissionId == SystemPermission.AllowAny )
			{
				return GetAllUsers();
			}

			ArrayList users = null;
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_USERS_BYPERMISSION_SP);

			// The enum value is passed to the procedure as a bigint permission id.
			long sec = (long) permissionId;
			parms[0].Value = sec;

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_USERS_BYPERMISSION_SP, parms))
			{
				// Read user info from Data Reader
				users = new ArrayList();
				while (dr.Read())
				{
					users.Add(BuildUser(dr));
				}
			}
			return users;
		}		

		/// <summary>
		/// Updates user by an administrator
		/// </summary>
		public static void UpdateUser(long userId, string userName, string firstName, string lastName, string email, bool isActive, long[] roleIdArray, long[] vaultIdArray, long[] licenseIdArray, long loggedInUserId)
		{
			// Taken before any change so the final check can tell whether this update removed the
			// last active admin.
			int previousUserCount = GetActiveAdminUserCount();

			// Update user properties to database
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADMIN_UPDATE_USER_SP);
			parms[0].Value = userId;
			parms[1].Value = userName;
			parms[2].Value = firstName;
			parms[3].Value = lastName;
			// A null email is stored as an empty string here, unlike AddUser and the login-time
			// UpdateUser.
			parms[4].Value = ( email == null ) ? string.Empty : email; 
			parms[5].Value = isActive;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADMIN_UPDATE_USER_SP, parms);


			// get the current role info
			ArrayList existingUserRoles = Roles.GetRoles( userId );
			ArrayList existingUserVaults = KnowledgeVaults.GetUserGroupKnowledgeVaults( userId );
		
			// turn role info into a hashtable

			// add the new roles
			Hashtable roleTable = new Hashtable();
			if(roleIdArray != null && roleIdArray.Length > 0)
			{
				foreach(long roleId in roleIdArray)
				{
					// Used only as a set of ids; the values are unused.
					roleTable[roleId] = null;					
				}
			}

			// remove all old roles that don't exist in new roles
			if(existingUserRoles != null && existingUserRoles.Count > 0)
			{
				foreach(Role existingRole in existingUserRoles)
				{
					if (!roleTable.ContainsKey( existingRole.Id)) 
					{
						// Only roles missing from the new list are deleted, yet every requested
						// role is added again below, kept ones included.
						Roles.DeleteRole(userId, existingRole.Id);
					}
				}
			}

			// remove all vaults and groups
			if(existingUserVaults != null && existingUserVaults.Count > 0)
			{
				foreach(KnowledgeVault existingVault in existingUserVaults)
				{
					// Every vault membership is deleted, whatever the new list holds, before the
					// requested ones are added back.
					KnowledgeVaults.DeleteGroupFromVault( userId, existingVault.Id );
				}
			}

			// add new role info if provided
			if(roleIdArray != null && roleIdArray.Length > 0)
			{
				foreach(long roleId in roleIdArray)
				{
					Roles.AddRole(userId, roleId);
				}
			}

			// add new vault info if provided
			if(vaultIdArray != null && vaultIdArray.Length > 0)
			{
				foreach (long vaultId in vaultIdArray)
				{
					KnowledgeVaults.AddUserToVault( userId, vaultId, loggedInUserId );
				}
			}


			// Throws only when the count falls to zero from a nonzero value; for example, 1 before
			// and 0 after throws, while 0 before and 0 after does not.
			int userCount = GetActiveAdminUserCount();
			// throw if we just removed the last admin
			if( 0 == userCount && userCount != previousUserCount )
				throw new CoreException( CoreErrCodes.AdministratorCannotBeRemoved );

		}


		/// <summary>
		/// Updates user at login time
		/// </summary>
		public static void UpdateUser(long userId, string firstName, string lastName, string email )
		{
			// Update user properties to database
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(UPDATE_USER_SP);
			parms[0].Value = userId;
			parms[1].Value = firstName;
			parms[2].Value = lastName;
			parms[3].Value = email;
			
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, UPDATE_USER_SP, parms);
		}

        /// <summary>
        /// Updates password for given user
        /// </summary>
        public static void UpdatePassword(long userId, string password)
        {
            // Create security salt
            string securitySalt = SecurityTools.CreateSalt();

            //Create password hash
            string passwordHash = SecurityTools.CreatePasswordHash(password, securitySalt);

            // Update DB
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(UPDATE_PASSWORD_SP);
            parms[0].Value = userId;
            parms[1].Value = passwordHash;
            parms[2].Value = securitySalt;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, UPDATE_PASSWORD_SP, parms);
        }

		public static ArrayList GetAllLicenses()
		{
			ArrayList licenses = new ArrayList();
			return licenses;
		}

		public static ArrayList GetUserLicenses( long userId )
		{
			ArrayList licenses = new ArrayList();
			return licenses;
		}

		public static void SetCreateUserId()
		{
			SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, SET_CREATE_USER_ID_SP );
		}

		public static ArrayList GetGroupMemberships( long userId )
		{
			return Groups.GetEffectiveParentGroupIds( userId );
		}

		private static User BuildUser( DbDataReader dr )
		{
			string salt = string.Empty;
			string password = string.Empty;
			return ( BuildUser( dr, out salt, out password ) );
		}
		/// <summary>
		/// Reads columns by position, so the column order of every user query must match: id,
		/// system name, name, hash, salt, a byte, active flag, first name, last name, create date,
		/// creator id, super user flag, email.
		/// </summary>
		private static User BuildUser(DbDataReader dr, out string salt, out string password)
		{
			int columnIndex = 0;
			long id = dr.GetInt64(columnIndex++);
			string sysName = dr.GetSqlString(columnIndex).IsNull ? null : dr.GetSqlString(columnIndex).ToString();
			columnIndex++;
			string usrName = dr.GetSqlString(columnIndex).IsNull ? null : dr.GetSqlString(columnIndex).ToString();
			columnIndex++;
			// Hash and salt are read without a null check; a NULL value gives the SqlString null
			// text rather than null.
			password = dr.GetSqlString(columnIndex++).ToString();
			salt = dr.GetSqlString(columnIndex++).ToString();

			// This byte column is read only to step past it; its value is not used.
			dr.GetByte(columnIndex++);

			bool isActive = dr.GetBoolean( columnIndex++ );
			string firstName = dr.GetSqlString( columnIndex ).IsNull ? null : dr.GetSqlString( columnIndex ).ToString();
			columnIndex++;
			string lastName = dr.GetSqlString( columnIndex ).IsNull ? null : dr.GetSqlString( columnIndex ).ToString();
			columnIndex++;
			DateTime createDate = dr.GetDateTime( columnIndex++ );
			long createID = dr.GetInt64( columnIndex++ );
			bool isSuperUser = dr.GetBoolean( columnIndex++ );
			string email = ( dr.GetSqlString( columnIndex ).IsNull? null : dr.GetSqlString( columnIndex ).ToString() );
			columnIndex++;

			return ( new User(id, sysName, usrName, isSuperUser, firstName, lastName, email, createDate, createID, isActive ) );
		}
    }
}
