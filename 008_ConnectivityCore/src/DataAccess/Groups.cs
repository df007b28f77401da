using System;
using System.Data.SqlTypes;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;

namespace Connectivity.Core.DataAccess
{
	// This class represents user groups.  A user group is a
	// grouping of users that can be assigned roles.
	public class Groups
	{
		// stored procedure names
        private const string ADD_GROUP_SP = "AddGroup";
		private const string GET_GROUP_BY_ID_SP = "GetGroupById";
		private const string GET_GROUP_BY_NAME_SP = "GetGroupByName";
		private const string GET_ALL_GROUPS_SP = "GetAllGroups";
		private const string UPDATE_GROUP_SP = "UpdateGroup";
		private const string GET_PARENT_GROUPS_SP = "GetParentGroups";
		private const string GET_CHILD_GROUPS_SP = "GetChildGroups";
		private const string GET_CHILD_USERS_SP = "GetChildUsers";
		private const string ADD_MEMBER_TO_GROUP_SP = "AddMemberToGroup";
		private const string REMOVE_MEMBER_FROM_GROUP_SP = "RemoveMemberFromGroup";

		private Groups()
		{
		}

		// Creates a new user group in the system.
		public static Objects.Group AddGroup(long creatingUserId, string name, string systemName,
                                             bool isActive, string emailDL,
											 long[] roleIdArray, long[] vaultIdArray,
                                             bool returnFullyPropulatedGroupObject)
		{
			Objects.Group group = null;

			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(ADD_GROUP_SP);

			// Set the parameters.
			sqlparams[0].Value = name;
            // A null system name is sent as SqlString.Null so the column stays NULL rather than
            // holding an empty string.
            sqlparams[1].Value = (systemName == null) ? SqlString.Null : (SqlString)systemName;
            sqlparams[2].Value = emailDL;
            sqlparams[3].Value = creatingUserId;
            sqlparams[4].Value = isActive;

			// The stored procedure returns the new group id as its scalar; the cast to long fails
			// if it returns anything other than a 64-bit integer.
			long id = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure,
				ADD_GROUP_SP, sqlparams);

			// When a full object is not requested, only the id is filled in, which saves building
			// fields the caller does not need.
			if (returnFullyPropulatedGroupObject)
			{
				// The create date is not read back from the database, so a fully populated group
				// carries DateTime.MinValue until it is fetched again.
				group = new Objects.Group(id, name, systemName, emailDL, DateTime.MinValue, creatingUserId, isActive);
			}
			else
			{
				group = new Objects.Group(id);
			}

			// Add the roles to the member
			if (roleIdArray != null && roleIdArray.Length > 0)
			{
				// Roles and vaults are added one call at a time after the group row exists, so a
				// failure partway leaves the group with only some of them.
				foreach (long roleId in roleIdArray)
				{
					Roles.AddRole(id, roleId);
				}
			}

			// Add the knowledge vaults
			if (vaultIdArray != null && vaultIdArray.Length > 0)
			{
				for (Int32 i = 0; i < vaultIdArray.Length; i++)
				{
					KnowledgeVaults.AddGroupToVault(id, vaultIdArray[i], creatingUserId);
				}
			}

			return group;
		}

        // Retrieves a user group with a specified id.
        public static Objects.Group GetGroup(long groupId)
        {
            Objects.Group group = null;

            // Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(GET_GROUP_BY_ID_SP);

            // Set the parameters.
            sqlparams[0].Value = groupId;

            DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
                GET_GROUP_BY_ID_SP, sqlparams);

            using (dr)
            {

                // A missing row is reported as BadId, not as a null return; use TryGetGroup when
                // absence is expected.
                if (dr.Read())
                {
                    group = BuildGroup(dr);
                }
                else
                {
                    // An exception is thrown if no data is present.
                    throw new CoreException(CoreErrCodes.BadId);
                }
            }

            return group;
        }

        // Get the group with the supplied name, or return null.
		public static Objects.Group TryGetGroup(string groupName)
		{
			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(GET_GROUP_BY_NAME_SP);

            // Set the parameters.
            sqlparams[0].Value = groupName;

            DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
                GET_GROUP_BY_NAME_SP, sqlparams);

            using (dr)
            {
                if (dr.Read())
                {
                    return BuildGroup(dr);
                }
            }
            return null;
        }

		// Get the group with the supplied name.
		// Throw an exception if the group can not be found.
		public static Objects.Group GetGroup(String groupName)
		{
			// This overload reports a missing name with the same BadId error that the id lookup
			// uses.
			Group group = TryGetGroup(groupName);

			if (group == null) 
			{ 
				
				// An exception is thrown if no data is present.
				throw new CoreException(CoreErrCodes.BadId);
			}

			return group;
		}

		// Retrieves a group with a specified id.
        public static Objects.GroupInfo GetGroupInfo(long groupId)
		{
			Objects.GroupInfo groupInfo = null;

			// Retrieve the group object
			Group group = GetGroup(groupId);

			// Retrieve the member roles
			ArrayList roles = Roles.GetRoles(groupId);

			// Retrieve the member's knowledge vaults
            ArrayList kVaults = KnowledgeVaults.GetUserGroupKnowledgeVaults(groupId);

			// Retrieve the child users
			ArrayList childUsers = GetChildUsers(groupId);

			// Retrieve the child groups
			ArrayList childGroups = GetChildGroups(groupId);

			// Build up the container object for the result set.
            groupInfo = new Objects.GroupInfo(group, roles, kVaults, childUsers, childGroups);

			return groupInfo;
		}

		// Retrieves a group with a specified id.
		public static Objects.GroupInfo GetEffectiveGroupInfo(long groupId)
		{
			Objects.GroupInfo groupInfo = null;

			// Retrieve the group object
			Group group = GetGroup(groupId);

			// Retrieve the member roles
            ArrayList roles = Roles.GetEffectiveRoles(groupId);

			// Retrieve the member knowledge vaults
            ArrayList kVaults = KnowledgeVaults.GetGroupEffectiveKnowledgeVaults(groupId);

			// Retrieve the child users
			ArrayList childUsers = GetChildUsers(groupId);

			// Retrieve the child groups
			ArrayList childGroups = GetChildGroups(groupId);

			// Build up the container object for the result set.
            groupInfo = new Objects.GroupInfo(group, roles, kVaults, childUsers, childGroups);

			return groupInfo;			
		}

		// Returns all user groups defined in the system.
		public static ArrayList GetAllGroups()
		{
			ArrayList groupArray = new ArrayList();

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
				GET_ALL_GROUPS_SP))
			{
				while (dr.Read())
				{
					groupArray.Add(BuildGroup(dr));
				}
			}

			return groupArray;
		}

		// Updates the name associated with a user group.
        public static Objects.Group UpdateGroup(long groupId, string groupName, string emailDL,
			bool isActive)
		{
            Group group = null;

			// Get the number of active admin users before we do anything
			int activeAdminUserCount = 0;

			// The admin count is taken only when deactivating, because setting a group active can
			// never remove the last active administrator.
			if (!isActive) 
			{
				activeAdminUserCount = Users.GetActiveAdminUserCount();
			}


			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(UPDATE_GROUP_SP);

            // Set the parameters.
            sqlparams[0].Value = groupId;
            sqlparams[1].Value = groupName;
            sqlparams[2].Value = emailDL;
            sqlparams[3].Value = isActive;

			bool groupFound;

            DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
                UPDATE_GROUP_SP, sqlparams);

            using (dr)
            {
                // UpdateGroup returns the updated row; no row means the id did not match any
                // group.
                groupFound = dr.Read();
                if (groupFound)
                {
                    group = BuildGroup(dr);
                }
            }

			// This check runs after the reader is disposed so that the connection is released
			// before the exception is thrown.
			if (groupFound == false) 
			{
				throw new CoreException(CoreErrCodes.GroupDoesNotExist);
			}


			// The update has already been executed when this check throws, so the caller's
			// transaction must roll it back for the guard to take effect.
			if (!isActive) 
			{

				// Get the number of active admin users after performing any changes
				int activeAdminUserCount2 = Users.GetActiveAdminUserCount();

				// If there are no active admins afterwards but there were before, it can only be
				// because the admin user lost its active group.
                if (activeAdminUserCount2 == 0 && activeAdminUserCount2 != activeAdminUserCount)
				{
					throw new CoreException(CoreErrCodes.AdministratorCannotBeRemoved);
				}
			}

            return group;
		}

        // Updates the name associated with a user group, and the entire set of
        // roles that this grouping contains.
        public static GroupInfo UpdateGroup(long groupId,
            string groupName, string emailDL, bool isActive,
            long[] roleIdArray, long[] vaultIdArray,
            long[] userIdArray, long[] groupIdArray,
            long loggedInUserId)
        {
            // Get the current roles associated with the group.
            ArrayList currentRoleArray = Roles.GetRoles(groupId);
            // The current state is captured before any change so the removals below compare
            // against what the group held on entry.
            ArrayList currentKnowledgeVaultArray = KnowledgeVaults.GetUserGroupKnowledgeVaults(groupId);
            ArrayList currentUserArray = Groups.GetChildUsers(groupId);
            ArrayList currentGroupArray = Groups.GetChildGroups(groupId);

            //update group to update isActive flag first
            Group group = UpdateGroup(groupId, groupName, emailDL, isActive);

            // Iterate those roles, and remove the ones that aren't in the
            // passed in role id array.
            if (currentRoleArray != null && currentRoleArray.Count > 0)
            {
                Hashtable roleHash = new Hashtable();

                if (roleIdArray != null && roleIdArray.Length > 0)
                {
                    foreach (long lId in roleIdArray)
                    {
                        // The hashtable is used only as a set of requested ids; the stored values
                        // are ignored.
                        roleHash[lId] = null;
                    }
                }

                foreach (Objects.Role role in currentRoleArray)
                {
                    if (!roleHash.ContainsKey(role.Id))
                    {
                        Roles.DeleteRole(groupId, role.Id);
                    }
                }
            }

            // Remove child users not included in the passed in collection
            if (currentUserArray != null && currentUserArray.Count > 0)
            {
                Hashtable userHash = new Hashtable();

                if (userIdArray != null && userIdArray.Length > 0)
                {
                    foreach (long lId in userIdArray)
                    {
                        userHash[lId] = null;
                    }
                }

                foreach (Objects.User user in currentUserArray)
                {
                    if (!userHash.ContainsKey(user.Id))
                    {
                        // Each removal runs its own last-administrator check, so removing a member
                        // can throw partway through the list.
                        Groups.DeleteMember(user.Id, groupId);
                    }
                }
            }

            // Remove child user groups not included in the passed in collections
            if (currentGroupArray != null && currentGroupArray.Count > 0)
            {
                Hashtable groupHash = new Hashtable();

                if (groupIdArray != null && groupIdArray.Length > 0)
                {
                    foreach (long lId in groupIdArray)
                    {
                        groupHash[lId] = null;
                    }
                }

                foreach (Objects.Group cgroup in currentGroupArray)
                {
                    if (!groupHash.ContainsKey(cgroup.Id))
                    {
                        Groups.DeleteMember(cgroup.Id, groupId);
                    }
                }
            }


            // Remove all current vaults; the requested ones are added back below
            if (currentKnowledgeVaultArray != null && currentKnowledgeVaultArray.Count > 0)
            {
                // Vaults are all removed and re-added, unlike roles and members, which are only
                // removed when absent from the request.
                foreach (KnowledgeVault v in currentKnowledgeVaultArray)
                {
                    KnowledgeVaults.DeleteGroupFromVault(groupId, v.Id);
                }
            }

            // add child roles
            if (roleIdArray != null && roleIdArray.Length > 0)
            {
                foreach (long id in roleIdArray)
                {
                    // Roles and members that were already present are added again, so the add
                    // calls must tolerate existing rows.
                    Roles.AddRole(groupId, id);
                }
            }

            // add child vaults
            if (vaultIdArray != null && vaultIdArray.Length > 0)
            {
                foreach (long id in vaultIdArray)
                {
                    KnowledgeVaults.AddGroupToVault(groupId, id, loggedInUserId);
                }
            }

            // add child users
            if (userIdArray != null && userIdArray.Length > 0)
            {
                foreach (long id in userIdArray)
                {
                    // Users and groups share the same membership procedure, so both go through the
                    // circularity check in AddMember.
                    Groups.AddMember(id, groupId);
                }
            }

            // add child groups
            if (groupIdArray != null && groupIdArray.Length > 0)
            {
                foreach (long id in groupIdArray)
                {
                    Groups.AddMember(id, groupId);
                }
            }

            // Get the roles and return them to the caller
            currentRoleArray = Roles.GetRoles(groupId);
            currentKnowledgeVaultArray = KnowledgeVaults.GetUserGroupKnowledgeVaults(groupId);
            currentUserArray = Groups.GetChildUsers(groupId);
            currentGroupArray = Groups.GetChildGroups(groupId);

            return new GroupInfo(group, currentRoleArray, currentKnowledgeVaultArray,
                currentUserArray, currentGroupArray);
        }

		// Returns the user groups that are members of a group.
		public static ArrayList GetChildGroups(long groupId)
		{
			ArrayList childGroupArray = new ArrayList();

			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(GET_CHILD_GROUPS_SP);

            // Set the parameters.
            sqlparams[0].Value = groupId;

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
				GET_CHILD_GROUPS_SP, sqlparams))
			{
				while (dr.Read())
				{
					childGroupArray.Add(BuildGroup(dr));
				}
			}

			return childGroupArray;
		}

		// Returns the user groups that a group is a member of.
		public static ArrayList GetParentGroups(long groupId)
		{
			ArrayList parentGroupArray = new ArrayList();

			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(GET_PARENT_GROUPS_SP);

            // Set the parameters.
            sqlparams[0].Value = groupId;

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
				GET_PARENT_GROUPS_SP, sqlparams))
			{
				while (dr.Read())
				{
					parentGroupArray.Add(BuildGroup(dr));
				}
			}

			return parentGroupArray;
		}

		// Returns the child users of a particular group. Child users can themselves be groups.
		public static ArrayList GetChildUsers(long groupId)
		{
			ArrayList userArray = new ArrayList();

			// Retrieve the user ids of the members of the passed in groupId.
			ArrayList memberIds = new ArrayList();

			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(GET_CHILD_USERS_SP);

            // Set the parameters.
            sqlparams[0].Value = groupId;

            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
                GET_CHILD_USERS_SP, sqlparams))
			{
				while (dr.Read())
				{
					// Only member ids are read here; each user is then loaded with a separate
					// query, one per member.
					memberIds.Add(dr.GetInt64(0));
				}
			}

			// Iterate across the member ids and retrieve the users.
			if (memberIds != null && memberIds.Count > 0)
			{
				foreach (long memberId in memberIds)
				{
					userArray.Add(Users.GetUser(memberId));
				}
			}

			return userArray;
		}

		// Recursively build the collection of effective child groupIds
		public static ArrayList GetEffectiveChildGroupIds(long groupId)
		{
			ArrayList groupIds = new System.Collections.ArrayList();
			
			RecurseGroups(groupId, groupIds, false);

			return groupIds;
		}

		// Recursively build the collection of effective parent groupIds
		public static ArrayList GetEffectiveParentGroupIds(long groupId)
		{
			ArrayList groupIds = new System.Collections.ArrayList();
			
			RecurseGroups(groupId, groupIds, true);

			return groupIds;
		}

		// Recursively walk up or down the tree of groups
		private static void RecurseGroups(
			long groupId, 
			ArrayList groupIds,
			bool walkUp)
		{
			string storedProc;

			if (walkUp)
			{
				storedProc = GET_PARENT_GROUPS_SP;
			}
			else
			{
				storedProc = GET_CHILD_GROUPS_SP;
			}

			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(storedProc);

			// Set the parameters.
			sqlparams[0].Value = groupId;

			// Holder for group ids that we saw at this node.  If we try adding one of 
			// these again, we're going into an endless loop.
			ArrayList subGroupIds = new ArrayList();

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure,
				storedProc, sqlparams))
			{
				while (dr.Read())
				{
					// Column 0 of the parent and child group procedures is the group id.
					Int64 subGroupId = dr.GetInt64(0);

					// groupIds is shared across the whole recursion, so any id already seen is
					// skipped. This stops endless loops on cycles and avoids walking duplicates.
					if (groupIds.Contains(subGroupId) == false) 
					{
						groupIds.Add(subGroupId);
						subGroupIds.Add(subGroupId);
					}
				}
			}

			if (subGroupIds != null && subGroupIds.Count > 0)
			{
				foreach (Int64 subGroupId in subGroupIds)
				{
					// Recursion happens only after the reader is closed, so at most one reader is
					// open at a time.
					RecurseGroups(subGroupId, groupIds, walkUp);
				}

			}
		}

		// Adds the supplied member to the group.
		public static void AddMember(long memberId, long groupId)
		{
			// Ensure that the user is not already depended upon by the supplied group, or that
			// this addition does not introduce a circular dependency.
			bool result = false;

			// Since we can assume that any intermediate groups are valid from a circularity
            // standpoint, we need only check the whole tree underneath the member group.

			ArrayList parentGroupIds = Groups.GetEffectiveParentGroupIds(memberId);
			// If any group below the member is also above it, or the target group already sits
			// below the member, the new edge would close a loop.
			ArrayList childGroupIds = Groups.GetEffectiveChildGroupIds(memberId);

			if (parentGroupIds != null && childGroupIds != null)
			{
				foreach (long childGroupId in childGroupIds)
				{
					// Watch out for the two conditions, and set result only once.
					if (parentGroupIds.Contains(childGroupId) || childGroupId == groupId)
					{
						result = true;
					}
				}
			}

			// If the result is false and the member is not the group itself, it is OK to proceed.
			if (!result && memberId != groupId)
			{
				// Pull the cached command
                SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(ADD_MEMBER_TO_GROUP_SP);

				// Set the parameters.
				sqlparams[0].Value = memberId;
				sqlparams[1].Value = groupId;

				SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_MEMBER_TO_GROUP_SP, sqlparams);
			}
			else
			{
				throw new CoreException(CoreErrCodes.CircularReference);
			}

		}

        // Deletes a user from a group.
        public static void DeleteMember(long memberId, long groupId)
        {
			// Get the number of active admin users before we do anything
			int activeAdminUserCount = Users.GetActiveAdminUserCount();

			// Pull the cached command
            SqlParameter[] sqlparams = SqlParameterCache.GetSpParameterSet(REMOVE_MEMBER_FROM_GROUP_SP);

            // Set the parameters.
			sqlparams[0].Value = memberId;
            sqlparams[1].Value = groupId;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure,
                REMOVE_MEMBER_FROM_GROUP_SP, sqlparams);

			// Get the number of active admin users afterward to ensure we didn't delete the admin
			// user by mistake.
			int activeAdminUserCount2 = Users.GetActiveAdminUserCount();

			// Like UpdateGroup, the removal is already executed when this throws, so undoing it
			// relies on the surrounding transaction.
			if (activeAdminUserCount2 == 0 && activeAdminUserCount != activeAdminUserCount2) 
			{
				throw new CoreException(CoreErrCodes.AdministratorCannotBeRemoved);
			}
		}

        private static Objects.Group BuildGroup(DbDataReader dr)
        {
            int i = 0;
            // The column order must match every procedure that feeds BuildGroup: id, name, system
            // name, email list, create date, creating user, active flag.
            long id = dr.GetInt64(i++);
            string name = dr.GetSqlString(i).IsNull ? null : dr.GetSqlString(i).ToString();
            i++;
            string systemName = dr.GetSqlString(i).IsNull ? null : dr.GetSqlString(i).ToString();
            i++;
            string emailDL = dr.GetSqlString(i).IsNull ? null : dr.GetSqlString(i).ToString();
            i++;
            DateTime createDate = dr.GetDateTime(i++);
            long createUserId = dr.GetInt64(i++);
            bool isActive = dr.GetBoolean(i++);

            return new Objects.Group(id, name, systemName, emailDL, createDate, createUserId, isActive);
        }
    }
}
