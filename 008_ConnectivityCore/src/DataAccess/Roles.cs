using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Data.SqlTypes;
using System.Collections;

using Connectivity.Core.Database;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// DatabaseAccess layer for Role methods.
	/// </summary>
	public class Roles
	{
		// Constants representing the name of system stored procedures used here.
		private const string ADD_ROLE_SP = "AddRole";
		private const string ADD_PERMISSION_SP = "AddPermission";
		private const string GET_ROLE_PERMISSIONS_SP = "GetRolePermissions";
		private const string GET_USER_ROLES_SP = "GetUserRoles";
		private const string ADD_USER_ROLE_SP = "AddUserRole";
		private const string REMOVE_USER_ROLE_SP = "RemoveUserRole";
		private const string GET_USER_EFFECTIVE_PERMISSIONS_SP = "GetUserEffectivePermissions";
		private const string GET_ALL_ROLES_SP = "GetAllRoles";
		private const string GET_ROLE_BY_SYS_NAME_SP = "GetRoleBySystemName";
		private const string GET_ROLE_BY_ID_SP = "GetRoleById";

		// Disable default constructor.
		private Roles() {}

		/// <summary>
		/// Adds a Role with a name and description.
		/// </summary>
		/// <param name="roleName">The role's name</param>
		/// <param name="systemName">The role System Name</param>
		/// <param name="description">The role's description</param>
		/// <returns></returns>
		public static long AddRole(string roleName, string systemName, string description)			
		{
			// Parameter positions follow the cached parameter set for the procedure, so slots 0 to
			// 2 must stay in the order roleName, systemName, description.
			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( ADD_ROLE_SP );
			sqlSpParams[0].Value = roleName;
			sqlSpParams[1].Value = systemName;
			sqlSpParams[2].Value = description;
			// The scalar is unboxed straight to long, so the procedure has to return a bigint id;
			// an int or a null result makes the cast throw.
			object roleId = SqlAccess.ExecuteScalar( CommandType.StoredProcedure, ADD_ROLE_SP, sqlSpParams );
			return ((long)roleId);
		}

		/// <summary>
		/// Adds a new permission to the security database.
		/// </summary>
		/// <param name="permission">The core permission corresponding to the permission being added.</param>
		/// <param name="permissionName">The display name of the permission.</param>
		/// <param name="defaultRoleAssignArray">An array of Role IDs which should have this permission.</param>
		public static void AddPermission( Connectivity.Core.Objects.Permission.SystemPermission permission, string permissionName, params long[] defaultRoleAssignArray )
		{
			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( ADD_PERMISSION_SP );
			sqlSpParams[0].Value = (long)permission;
			// A null display name is stored as an empty string rather than a database null.
			sqlSpParams[1].Value = permissionName == null ? "" : permissionName;
			// The role ids travel as one comma-delimited string in a single parameter, so the
			// procedure has to split them again.
			sqlSpParams[2].Value = DataUtils.ArrayToCommaDelimitedString( defaultRoleAssignArray );
			SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, ADD_PERMISSION_SP, sqlSpParams );
		}

		/// <summary>
		/// Gets the list of permissions that have been assigned to this role.
		/// </summary>
		/// <param name="theRole"></param>
		/// <returns></returns>
		public static ArrayList GetPermissions( Connectivity.Core.Objects.Role theRole )
		{
			return GetPermissions( theRole.Id );
		}

		
		/// <summary>
		/// Gets the list of permissions that have been assigned to this role.
		/// </summary>
		/// <param name="roleId"></param>
		/// <returns></returns>
		public static ArrayList GetPermissions( long roleId )
		{
			
			ArrayList permList = new ArrayList();
			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( GET_ROLE_PERMISSIONS_SP );
			sqlSpParams[0].Value = roleId;
			using( DbDataReader dr = SqlAccess.ExecuteReader( CommandType.StoredProcedure, GET_ROLE_PERMISSIONS_SP, sqlSpParams ) )
			{
				while ( dr.Read() )
				{
					long permId = dr.GetInt64(0);
					string permName = dr.GetSqlString(1).ToString();
					permList.Add( new Connectivity.Core.Objects.Permission( permId, permName ) );
				}
			}
			return permList;
		}


		/// <summary>
		/// Gets all of the roles for a given group/user.
		/// </summary>
		/// <param name="group">The group.</param>
		/// <returns></returns>
		public static ArrayList GetRoles( Connectivity.Core.Objects.Group group )
		{
			return GetRoles( group.Id );
		}

		/// <summary>
		/// Gets all of the roles for a given group/user.
		/// </summary>
		/// <param name="user">The user.</param>
		/// <returns></returns>
		public static ArrayList GetRoles( Connectivity.Core.Objects.User user )
		{
			return GetRoles( user.Id );
		}


		/// <summary>
		/// Gets all of the roles for a given group/user.
		/// </summary>
		/// <param name="userGroupId">The Id of the desired user/group.</param>
		/// <returns></returns>
		public static ArrayList GetRoles( long userGroupId )
		{
			ArrayList roleList = new ArrayList();
			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( GET_USER_ROLES_SP );
			sqlSpParams[0].Value = userGroupId;
			using( DbDataReader dr = SqlAccess.ExecuteReader( CommandType.StoredProcedure, GET_USER_ROLES_SP, sqlSpParams ) )
			{
				while ( dr.Read() )
				{
					long roleId = dr.GetInt64(0);
					string name = dr.GetSqlString(1).ToString();
					// System name is the only column read with a null check; a null name or
					// description in columns 1 or 3 makes GetSqlString throw.
					string systemName = dr.IsDBNull(2) ? null : dr.GetSqlString(2).ToString();
					string description = dr.GetSqlString(3).ToString();
					roleList.Add( new Connectivity.Core.Objects.Role( roleId, name, systemName, description ) );
				}
			}
			return roleList;
		}


		/// <summary>
		/// Gets all the roles in the system.
		/// </summary>
		/// <returns></returns>
		public static ArrayList GetAllRoles()
		{
			ArrayList roleList = new ArrayList();
			using(DbDataReader dr = SqlAccess.ExecuteReader( CommandType.StoredProcedure, GET_ALL_ROLES_SP ) )
			{
				while ( dr.Read() )
				{
					long roleId = dr.GetInt64(0);
					string name = dr.GetSqlString(1).ToString();
					string systemName = dr.IsDBNull(2) ? null : dr.GetSqlString(2).ToString();
					string description = dr.GetSqlString(3).ToString();
					roleList.Add( new Connectivity.Core.Objects.Role( roleId, name, systemName, description ) );
				}
			}
			return roleList;
		}

		/// <summary>
		/// Gets a particular role
		/// </summary>
		/// <param name="roleId"></param>
		/// <returns></returns>
		public static Connectivity.Core.Objects.Role GetRole( long roleId )
		{
			Connectivity.Core.Objects.Role theRole = null;
			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( GET_ROLE_BY_ID_SP );
			sqlSpParams[0].Value = roleId;
			using( DbDataReader dr = SqlAccess.ExecuteReader( CommandType.StoredProcedure, GET_ROLE_BY_ID_SP, sqlSpParams ) )
			{
				if ( dr.Read() )
				{
					long id = dr.GetInt64(0);
					string name = dr.GetSqlString(1).ToString();
					string systemName = dr.IsDBNull(2) ? null : dr.GetSqlString(2).ToString();
					string description = dr.GetSqlString(3).ToString();
					theRole = new Connectivity.Core.Objects.Role( id, name, systemName, description );
				}
			}
			// A missing id gives RoleDoesNotExist rather than a null return, so callers never
			// receive null from here.
			if (theRole == null)
				throw new Core.Exceptions.CoreException(Core.Exceptions.CoreErrCodes.RoleDoesNotExist);

			return theRole;
		}

		/// <summary>
		/// Gets a particular role by system name
		/// </summary>
		/// <param name="systemname"></param>
		/// <returns></returns>
		public static Connectivity.Core.Objects.Role GetRoleBySystemName( string systemname )
		{
			Connectivity.Core.Objects.Role theRole = null;
			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( GET_ROLE_BY_SYS_NAME_SP );
			sqlSpParams[0].Value = systemname;
			using( DbDataReader dr = SqlAccess.ExecuteReader( CommandType.StoredProcedure, GET_ROLE_BY_SYS_NAME_SP, sqlSpParams ) )
			{
				if ( dr.Read() )
				{
					long roleId = dr.GetInt64(0);
					string name = dr.GetSqlString(1).ToString();
					string sysname = dr.IsDBNull(2) ? null : dr.GetSqlString(2).ToString();
					string description = dr.GetSqlString(3).ToString();
					theRole = new Connectivity.Core.Objects.Role( roleId, name, sysname, description );
				}
			}
			// As with GetRole, an unknown system name throws RoleDoesNotExist instead of returning
			// null.
			if (theRole == null)
				throw new Core.Exceptions.CoreException(Core.Exceptions.CoreErrCodes.RoleDoesNotExist);

			return theRole;
		}

		/// <summary>
		/// Assigns a role to a user/group.
		/// </summary>
		/// <param name="group">The group.</param>
		/// <param name="theRole">The role</param>
		public static void AddRole( Connectivity.Core.Objects.Group group, Connectivity.Core.Objects.Role theRole )
		{
			AddRole( group.Id, theRole.Id );
		}

		/// <summary>
		/// Assigns a role to a user/group.
		/// </summary>
		/// <param name="user">The user.</param>
		/// <param name="theRole">The role</param>
		public static void AddRole( Connectivity.Core.Objects.User user, Connectivity.Core.Objects.Role theRole )
		{
			AddRole( user.Id, theRole.Id );
		}


		/// <summary>
		/// Assigns a role to a user/group.
		/// </summary>
		/// <param name="userGroupId">The user/group's Id</param>
		/// <param name="roleId">The Role's Id</param>
		public static void AddRole( long userGroupId, long roleId )
		{
			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( ADD_USER_ROLE_SP );
			sqlSpParams[0].Value = userGroupId;
			sqlSpParams[1].Value = roleId;
			SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, ADD_USER_ROLE_SP, sqlSpParams );
		}


		/// <summary>
		/// RemoveRoles a role from a user/group.
		/// </summary>
		/// <param name="group">The group.</param>
		/// <param name="theRole">The role</param>
		public static void DeleteRole( Connectivity.Core.Objects.Group group, Connectivity.Core.Objects.Role theRole )
		{
			DeleteRole( group.Id, theRole.Id );
		}

		/// <summary>
		/// RemoveRoles a role from a user/group.
		/// </summary>
		/// <param name="user">The user.</param>
		/// <param name="theRole">The role</param>
		public static void DeleteRole( Connectivity.Core.Objects.User user, Connectivity.Core.Objects.Role theRole )
		{
			DeleteRole( user.Id, theRole.Id );
		}


		/// <summary>
		/// RemoveRoles a role from a user/group.
		/// </summary>
		/// <param name="userGroupId">The user/group's Id</param>
		/// <param name="roleId">The Role's Id</param>
		public static void DeleteRole( long userGroupId, long roleId )
		{
			// The admin count is read before and after the removal, so the check relies on nothing
			// else changing admin roles in between.
			int adminUserCount = 0;
			int newAdminUserCount = 0;

			// Get the number of active admin users
			// before removing the role from the user.
			adminUserCount = Users.GetActiveAdminUserCount();

			SqlParameter[] sqlSpParams = SqlParameterCache.GetSpParameterSet( REMOVE_USER_ROLE_SP );
			sqlSpParams[0].Value = userGroupId;
			sqlSpParams[1].Value = roleId;
			// The removal is executed before the check, so before the exception below is thrown the
			// role is assigned back to the user/group.
			SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, REMOVE_USER_ROLE_SP, sqlSpParams );

			// Get the number of active admin users
			// after the role has been removed from the user.
			newAdminUserCount = Users.GetActiveAdminUserCount();

			// if the the number of active admin users
			// dropped to zero after removing a role from user, throw an exception
			if (newAdminUserCount == 0 && adminUserCount != newAdminUserCount)
			{
				AddRole( userGroupId, roleId );
				throw new Connectivity.Core.Exceptions.CoreException(Connectivity.Core.Exceptions.CoreErrCodes.AdministratorCannotBeRemoved);
			}
		}


		/// <summary>
		/// Gets the effective permissions for a given group (including derived group membership).
		/// </summary>
		/// <param name="group">The group.</param>
		/// <returns></returns>
		public static ArrayList GetEffectivePermissions( Connectivity.Core.Objects.Group group )
		{
			return GetEffectivePermissions( group.Id );
		}

		/// <summary>
		/// Gets the effective permissions for a given user (including derived group membership).
		/// </summary>
		/// <param name="user">The user.</param>
		/// <returns></returns>
		public static ArrayList GetEffectivePermissions( Connectivity.Core.Objects.User user )
		{
			return GetEffectivePermissions( user.Id );
		}

		/// <summary>
		/// Gets the effective permissions for a given group or user (including derived group membership).
		/// </summary>
		/// <param name="userGroupId">The Id of the desired user/group.</param>
		/// <returns></returns>
		public static ArrayList GetEffectivePermissions( long userGroupId )
		{
			// This initial list is replaced at once by the result of GetEffectiveRoles.
			ArrayList roleList = new ArrayList();
			ArrayList permList = new ArrayList();

			// Get the effective roles of the user/group
			roleList = GetEffectiveRoles(userGroupId);

			// Roles are walked in the order GetEffectiveRoles returns them, parent groups first,
			// so a duplicate permission keeps the instance from the earliest role.
			if (roleList != null && roleList.Count > 0)
			{

				// Loop through roles to populate permission list
				foreach(Connectivity.Core.Objects.Role role in roleList)
				{
					// Get the permissions associated with this role
					ArrayList rolePermList = GetPermissions( role.Id );
                    
                    
					if( rolePermList != null && rolePermList.Count > 0 )
					{
						// Loop through permissions associated with this role
						foreach( Connectivity.Core.Objects.Permission rolePerm in rolePermList )
						{
							// Check we didn't get the permission from a previous role
							bool add = false;
							// The duplicate check is a linear scan by Id, so the total cost grows
							// with roles times permissions squared.
							foreach( Connectivity.Core.Objects.Permission perm in permList )
							{
								if( perm.Id == rolePerm.Id )
								{
									add = true;
									break;
								}
							}
							if( !add )
							{
								// Add it to our list
								permList.Add( rolePerm );
							}
						}
					}
				}
			}

			return permList;
		}


		/// <summary>
		/// Gets the effective roles for a given group (including derived group membership).
		/// </summary>
		/// <param name="group">The group.</param>
		/// <returns></returns>
		public static ArrayList GetEffectiveRoles( Connectivity.Core.Objects.Group group )
		{
			return GetEffectiveRoles( group.Id );
		}

		/// <summary>
		/// Gets the effective roles for a given user (including derived group membership).
		/// </summary>
		/// <param name="user">The user.</param>
		/// <returns></returns>
		public static ArrayList GetEffectiveRoles( Connectivity.Core.Objects.User user )
		{
			return GetEffectiveRoles( user.Id );
		}

		/// <summary>
		/// Gets the effective roles for a given group or user (including derived group membership).
		/// </summary>
		/// <param name="userGroupId">The Id of the desired user/group.</param>
		/// <returns></returns>
		public static ArrayList GetEffectiveRoles( long userGroupId )
		{
			ArrayList rIds = new ArrayList();
			ArrayList roleList;
			ArrayList roles = new ArrayList();

			// First handle roles of parent groups
			ArrayList pIds = Groups.GetEffectiveParentGroupIds( userGroupId );

			// Populate list of roles from parent groups
			if( pIds != null && pIds.Count > 0 )
			{
				foreach( long pId in pIds )
				{
					roleList = GetRoles( pId );
					if( roleList != null && roleList.Count > 0 )
					{
						foreach( Connectivity.Core.Objects.Role role in roleList )
						{
							// Ids are boxed longs in an ArrayList; Contains uses Equals, so a role
							// reached through several groups is added once.
							if( !rIds.Contains(role.Id) )
							{
								rIds.Add(role.Id);
								roles.Add(role);
							}
						}
					}
				}
			}

			// Now add user/group roles if they're not in the list already
			roleList = GetRoles(userGroupId);
			if( roleList != null && roleList.Count > 0 )
			{
				foreach( Connectivity.Core.Objects.Role role in roleList )
				{
					if( !rIds.Contains(role.Id) )
					{
						rIds.Add(role.Id);
						roles.Add(role);
					}
				}
			}

			return roles;
		}

	} // public class Roles
} // end namespace Connectivity.Core.DataAccess
