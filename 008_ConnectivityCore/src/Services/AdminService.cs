/*
 * Provides the service operations for reading and changing users, roles, groups, licenses and
 * group vault links. Each one validates its input and then hands off to the static Users, Roles,
 * Groups and KnowledgeVaults calls. Every public method carries a ServiceAPI attribute that sets
 * its transaction mode, database requirement and gating system permission; reads use RequiresNone
 * and writes use RequiresNew. Most user-facing methods pass the looked-up user through
 * IsUserVisible first, so a null lookup result or the hidden system user is reported as BadId.
 * Some methods then check SystemIdentity.CurrentIdentity a second time, allowing self-access or
 * requiring an admin permission, and non-admin group reads are limited to the caller's own
 * memberships. The class keeps no state of its own.
 */
using System;
using System.Collections;
using Connectivity.Core.Exceptions;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using static Connectivity.Core.Objects.Permission;
using Connectivity.Core.Security;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// Provides Apis to manage users and groups.
	/// </summary>
	[Service]
	public class AdminService : ContextBoundObject
	{
		//============================================================
		//  Members
		//============================================================

		/// <summary>
		/// Constructor.
		/// </summary>
		public AdminService()
		{
		}

		/// <summary>
		/// Returns a filtered copy and leaves the input list unchanged. The loop walks the original
		/// while removing from the clone, because removing from a list during its own foreach would
		/// throw. Example: [alice, sys, bob], where sys fails IsUserVisible, becomes [alice, bob].
		/// Remove drops the first Equals match, so a user listed twice is removed on each of its
		/// two passes.
		/// </summary>
		private ArrayList RemoveNonVisibleUsers(ArrayList users)
		{
			ArrayList retList = (ArrayList)users.Clone();
			foreach (User user in users)
			{
				if (!IsUserVisible(user))
				{
					retList.Remove(user);
				}
			}

			return retList;
		}

		/// <summary>
		/// Serves two purposes for callers: an existence check, since lookups are passed straight
		/// in and null counts as not visible, and a hiding rule, since a user whose SystemName
		/// equals the fixed string is treated as absent. Every other non-null user is visible.
		/// </summary>
		private bool IsUserVisible(User user)
		{
			bool isVisible = true;
			if ((user == null) || (user.SystemName == "Autodesk System"))
			{
				isVisible = false;
			}
			return isVisible;
		}

		#region User and role related methods.

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetAllUsers()
		{
			// The hidden system user is stripped from the full list before it is returned.
			return RemoveNonVisibleUsers(Users.GetAllUsers());
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetAllRoles()
		{
			// Roles are returned as the data layer gives them, with no filtering.
			return Roles.GetAllRoles();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetRolesByUserId(long userId)
		{
			// A missing user and the hidden user both produce BadId, so callers cannot tell the
			// two apart.
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			return Roles.GetRoles(userId);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetPermissionsByRoleId(long roleId)
		{
			// The role id is passed straight through without an existence check.
			return Roles.GetPermissions(roleId);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AllowAny)]
		public ArrayList GetPermissionsByUserId(long userId)
		{
			// The attribute uses AllowAny, so the gate lets any caller in and this method enforces
			// access itself. The visibility check runs first: an unknown id gives BadId before any
			// permission test.
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			SystemIdentity identity = SystemIdentity.CurrentIdentity;
			// Self-access is always allowed. Example: caller 5 asking about userId 5 passes
			// without AdminUserRead, while caller 5 asking about 7 needs that permission or gets
			// PermissionDenied.
			if (identity.User.Id != userId && (!identity.HasPermission((long)SystemPermission.AdminUserRead)))
			{
				throw new EncodableException(SecurityErrCodes.PermissionDenied);
			}
			return Roles.GetEffectivePermissions(userId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserAssignRole)]
		public void AddUserRole(long userId, long roleId)
		{
			// Only the user is validated here. The role id reaches Roles.AddRole unchecked, unlike
			// AddGroupRole, which checks both ids.
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			Roles.AddRole(userId, roleId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserAssignRole)]
		public void DeleteUserRole(long userId, long roleId)
		{
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			Roles.DeleteRole(userId, roleId);
		}

		/// <summary>
		/// add a new User, will throw exception if user exits.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public User AddUser(string userName, string userPassword
			, string firstName, string lastName, string email
			, Boolean isActive, long[] roleIdArray, long[] vaultIdArray
			, long[] licenseIdArray)
		{
			// sanity checks.
			if (userName == null || userName.Trim() == string.Empty
				|| firstName == null || lastName == null || email == null)
			{
				// userName must be non-blank; Trim makes a whitespace-only name fail. First name,
				// last name and email only need to be non-null, so empty strings pass. The
				// password, flags and licenseIdArray are not checked here.
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
				//===========================================
				// Check if User exists.
				//===========================================
			User user = Users.TryGetUser(userName);
			// Name uniqueness uses TryGetUser, which the code treats as returning null when no
			// user has the name. There is no visibility filter here, so the hidden user's name is
			// also taken.
			if (user != null)
			{
				throw new CoreException(
					CoreErrCodes.UserAlreadyExists);
			}

			// A null array skips its check. Every id is checked before the write, so one bad id
			// aborts the call with nothing added.
			if (roleIdArray != null)
			{
				//===========================================
				// Check if Roles exist.
				//===========================================
				foreach (long roleId in roleIdArray)
				{
					if (Roles.GetRole(roleId) == null)
					{
						throw new CoreException(
							CoreErrCodes.RoleDoesNotExist);
					}
				}
			}
			// Vault ids get the same pre-check as roles. licenseIdArray is never checked in this
			// method and goes straight to Users.AddUser together with the caller's id.
			if (vaultIdArray != null)
			{
				//===========================================
				// Check if Vaults exist.
				//===========================================
				foreach (long vaultId in vaultIdArray)
				{
					if (KnowledgeVaults.GetKnowledgeVault(vaultId) == null)
					{
						throw new CoreException(
							CoreErrCodes.KnowledgeVaultDoesNotExist);
					}
				}
			}
				//===========================================
				// Add User.
				//===========================================
			return Users.AddUser(SystemIdentity.CurrentIdentity.User.Id
				, userName, null, userPassword
				, false /*fromAuth*/, isActive, firstName, lastName, email
				, roleIdArray, vaultIdArray, licenseIdArray);
		}

		/// <summary>
		/// Unlike AddUser, email is not null-checked here, and the role, vault and license ids are
		/// passed on without any existence check.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserUpdate)]
		public void UpdateUserInfo(long userId, string userName
			, string firstName, string lastName, string email
			, bool isActive, long[] roleIdArray
			, long[] vaultIdArray, long[] licenseIdArray)
		{
			// sanity check
			if (userName == null || userName.Trim() == string.Empty
			   || firstName == null || lastName == null)
			{
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
			// The target must exist and be visible before the name check, so a bad id wins over a
			// name clash.
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}

			User user = Users.TryGetUser(userName);
			// The user may keep or reuse their own name. Example: renaming user 12 to a name
			// already held by 12 passes; if the name is held by 15, the call throws
			// UserAlreadyExists.
			if (user != null && user.Id != userId)
			{
				throw new CoreException(
					CoreErrCodes.UserAlreadyExists);
			}

				//===========================================
				// update User.
				//===========================================
			Users.UpdateUser(userId, userName
				, firstName, lastName, email
				, isActive, roleIdArray, vaultIdArray, licenseIdArray
				, SystemIdentity.CurrentIdentity.User.Id);
		}

		/// <summary>
		/// the non-admin update api. can only update first/last name, email.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserUpdate)]
		public void UpdateUser(long userId, string firstName
			, string lastName, string email)
		{
			// sanity check
			if (firstName == null || lastName == null || email == null)
			{
				// All three fields are required non-null, but empty strings are accepted.
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
			// Visibility is checked before the caller's rights, so an unknown id gives BadId
			// whatever the caller's permissions.
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
				//===========================================
				// update User.
				//===========================================
			SystemIdentity identity = SystemIdentity.CurrentIdentity;
			// A caller who is neither the target user nor holds AdminUserUpdate gets BadId rather
			// than PermissionDenied. That is the same error an unknown or hidden id produces.
			if (identity.User.Id == userId
				|| identity.HasPermission((long)SystemPermission.AdminUserUpdate))
			{
				// This overload of Users.UpdateUser changes only the name and email fields; the
				// user name, status, roles and vaults are not touched.
				Users.UpdateUser(userId, firstName, lastName, email);
			}
			else
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
		}

		/// <summary>
		/// update user password. only the user itself or a user with the
		/// admin update permission can update the password.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserUpdate)]
		public void UpdatePassword(long userId, string password)
		{
			// The existence and visibility check runs before the caller check, the same order as
			// UpdateUser.
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			//===========================================
			// Update Password.
			//===========================================
			SystemIdentity identity = SystemIdentity.CurrentIdentity;
			// Self-or-AdminUserUpdate rule, with the same BadId error on refusal as UpdateUser.
			// The password value itself is passed on without any check here.
			if (identity.User.Id == userId
				|| identity.HasPermission((long)SystemPermission.AdminUserUpdate))
			{
				Users.UpdatePassword(userId, password);
			}
			else
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetAllLicenses()
		{
			// Licenses are not filtered; AdminUserRead is the only gate.
			return Users.GetAllLicenses();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public UserInfo GetUserInfoByUserId(long userId)
		{
			// The same visibility gate as the other user reads, so the hidden user's info cannot
			// be fetched.
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			return Users.GetUserInfo(userId);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.UserRead)]
		public User GetUserByUserId(long userId)
		{
			User ret;
			SystemIdentity identity = SystemIdentity.CurrentIdentity;
			// Here the permission check comes before the lookup, the reverse of
			// GetPermissionsByUserId. A caller without AdminUserRead who asks for another id gets
			// PermissionDenied whether or not that id exists.
			if (identity.User.Id != userId
				&& (!identity.HasPermission((long)SystemPermission.AdminUserRead))) 
			{
				throw new EncodableException(SecurityErrCodes.PermissionDenied);
			}
			ret = Users.GetUser(userId);
			// Even a caller looking up their own id gets BadId if that user fails the visibility
			// rule.
			if (!IsUserVisible(ret))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			return ret;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetRolesByGroupId(long groupId)
		{
			// Calls the same Roles.GetRoles used by GetRolesByUserId, passing the group id, and
			// has no existence or visibility check.
			return Roles.GetRoles(groupId);
		}


		#endregion User and role related methods.

		#region Group related methods

		/// <summary>
		/// add a new Group
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public Group AddGroup(string groupName, Boolean isActive, string emailDL, long[] roleIdArray
			, long[] vaultIdArray)
		{
			// sanity check
			if (groupName == null || groupName.Trim() == string.Empty
				|| emailDL == null)
			{
				// emailDL must be non-null but may be empty; groupName must contain a
				// non-whitespace character.
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
				//===========================================
				// Check if Group exists.
				//===========================================
			Group group = Groups.TryGetGroup(groupName);
			if (group != null)
			{
				// Role and vault ids are not pre-checked here, unlike AddUser. They go straight to
				// Groups.AddGroup together with the caller's id.
				throw new CoreException(
					CoreErrCodes.GroupAlreadyExists);
			}
				//===========================================
				// Add Group.
				//===========================================
			return Groups.AddGroup(SystemIdentity.CurrentIdentity.User.Id
				, groupName, null, isActive, emailDL, roleIdArray, vaultIdArray
				, true);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.UserRead)]
		public Group GetGroup(long groupId)
		{
			// The group is fetched first, and then the caller must have AdminUserRead or be a
			// direct member of it.
			Group group = Groups.GetGroup(groupId);
			CheckGroupMembership(group);
			return group;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.UserRead)]
		public Group GetGroup(string groupName)
		{
			// A blank or whitespace-only name is rejected before any lookup.
			if (groupName == null || groupName.Trim() == string.Empty)
			{
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
			Group group = Groups.GetGroup(groupName);
			CheckGroupMembership(group);
			return group;
		}

		/// <summary>
		/// Wraps the single group in a list so that one- and many-group reads share the same rule.
		/// </summary>
		private void CheckGroupMembership(Group group)
		{
			ArrayList groups = new ArrayList();
			groups.Add(group);

			CheckGroupMembership(groups);
		}

		private void CheckGroupMembership(ArrayList groups)
		{
			SystemIdentity identity = SystemIdentity.CurrentIdentity;
			// Holders of AdminUserRead skip the check entirely. For everyone else, the membership
			// ids are loaded once and each requested group is tested against them.
			if ((!identity.HasPermission((long)SystemPermission.AdminUserRead)))
			{
				ArrayList groupIds = Users.GetGroupMemberships(identity.User.Id);
				foreach (Group group in groups)
				{
					// One missing membership fails the whole request; no partial list is returned.
					// Example: a caller in groups {3, 8} asking for [3, 9] gets PermissionDenied
					// because 9 is absent. ArrayList.Contains compares with Equals, so the stored
					// ids and group.Id must be the same boxed type to match.
					if (!groupIds.Contains(group.Id))
					{
						throw new EncodableException(SecurityErrCodes.PermissionDenied);
					}
				}
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public GroupInfo GetGroupInfo(long groupId)
		{
			// Admin-only, so no membership check is needed; the group id is passed through as
			// given.
			return Groups.GetGroupInfo(groupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public GroupInfo GetEffectiveGroupInfo(long groupId)
		{
			return Groups.GetEffectiveGroupInfo(groupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetGroupInfos(long[] groupIdArray)
		{
			// A null or empty array is rejected up front instead of returning an empty list.
			if ( groupIdArray == null || groupIdArray.Length == 0)
			{
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
			ArrayList groupInfos = new ArrayList();
			foreach (long groupId in groupIdArray)
			{
				// Produces one info per id in input order, so duplicate ids give duplicate
				// entries.
				groupInfos.Add(Groups.GetGroupInfo(groupId));
			}
			return groupInfos;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetEffectiveGroupInfos(long[] groupIdArray)
		{
			if ( groupIdArray == null || groupIdArray.Length == 0)
			{
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
			ArrayList groupInfos = new ArrayList();
			foreach (long groupId in groupIdArray)
			{
				// Same shape as GetGroupInfos, but each entry comes from the effective variant of
				// the lookup.
				groupInfos.Add(Groups.GetEffectiveGroupInfo(groupId));
			}
			return groupInfos;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.UserRead)]
		public ArrayList GetGroups(long[] groupIdArray)
		{
			if ( groupIdArray == null || groupIdArray.Length == 0)
			{
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
			ArrayList groups = new ArrayList();
			foreach (long groupId in groupIdArray)
			{
				// All groups are fetched first and then checked together, so one non-member group
				// rejects the whole batch.
				groups.Add(Groups.GetGroup(groupId));
			}
			CheckGroupMembership(groups);
			return groups;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.UserRead)]
		public ArrayList GetGroups(string[] groupNameArray)
		{
			if ( groupNameArray == null || groupNameArray.Length == 0)
			{
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
			ArrayList groups = new ArrayList();
			foreach (string groupName in groupNameArray)
			{
				// Lookups go by name, then pass through the same all-or-nothing membership check
				// as the id overload.
				groups.Add(Groups.GetGroup(groupName));
			}
			CheckGroupMembership(groups);
			return groups;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetAllGroups()
		{
			// Returns every group with no membership filter, which is why it needs AdminUserRead
			// rather than UserRead.
			return Groups.GetAllGroups();
		}

		/// <summary>
		/// update Group.
		/// 
		/// Strategy: force user of this api to bear the burden of the knowledge
		/// about the current state of the group, including user, child groups and
		/// so on, and to compute the changes to map the current state to the desired state.
		/// </summary>
		/// <param name="groupId">the id of the group that would be modified by this api</param>
		/// <param name="groupName">new group name</param>
		/// <param name="emailDL">email distribution list</param>
		/// <param name="isActive">group status, true = active, false = disabled</param> 
		/// <param name="roleIdArray">array of roles the Group would have
		///        </param> 
		/// <param name="vaultIdArray">array of knowledge vaults to which to which this
		/// group would have access to
		///        </param> 
		/// <param name="userIdArray">define the group of users this group should have,
		/// null means dont care, and emtpy array means no user.
		/// Similar for the rest of the *Array param.
		///        </param> 
		///
		/// <param name="groupIdArray">array of child group ids</param>
		/// 
		/// <returns> GroupInfo
		/// </returns> 
		/// 
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserUpdate)]
		public GroupInfo UpdateGroup(long groupId, string groupName, string emailDL, bool isActive, long[]
			roleIdArray, long[] vaultIdArray, long[] userIdArray, long[] groupIdArray)
		{
			// sanity check
			if (groupName == null || groupName.Trim() == string.Empty
				|| emailDL == null)
			{
				// emailDL must be non-null; the existence of groupId itself is not checked in this
				// method.
				throw new CoreException(
					CoreErrCodes.IllegalNullParam);
			}
				//===========================================
				// Check if Group name already exists.
				//===========================================
			Group group = Groups.TryGetGroup(groupName);
			// The group may keep its own name. Example: renaming group 4 to a name already held by
			// group 4 passes; if the name is held by group 6, the call throws GroupAlreadyExists.
			if (group != null && group.Id != groupId)
			{
				throw new CoreException(
					CoreErrCodes.GroupAlreadyExists);
			}
				//===========================================
				// Check if Users exist.
				//===========================================
			if (userIdArray != null)
			{
				// Member users are screened with the visibility rule. A failure here is
				// InvalidUserId rather than the BadId used by the other user checks.
				foreach (long userId in userIdArray)
				{
					if (!IsUserVisible(Users.GetUser(userId)))
					{
						throw new CoreException(
							CoreErrCodes.InvalidUserId);
					}
				}
			}
				//===========================================
				// Check if Groups exist.
				//===========================================
			if (groupIdArray != null)
			{
				foreach (long aGroupId in groupIdArray)
				{
					// Child groups are checked only for existence; membership and nesting are left
					// to the data layer.
					if (Groups.GetGroup(aGroupId) == null)
					{
						throw new CoreException(
							CoreErrCodes.GroupDoesNotExist);
					}
				}
			}
				//===========================================
				// Check if Roles exist.
				//===========================================
			if (roleIdArray != null)
			{
				// Checks run in a fixed order (users, child groups, roles, vaults), so the first
				// failing category decides which error the caller sees.
				foreach (long roleId in roleIdArray)
				{
					if (Roles.GetRole(roleId) == null)
					{
						throw new CoreException(
							CoreErrCodes.RoleDoesNotExist);
					}
				}
			}

				//===========================================
				// Check if Valuts exist.
				//===========================================
			if (vaultIdArray != null)
			{
				foreach (long vaultId in vaultIdArray)
				{
					if (KnowledgeVaults.GetKnowledgeVault(vaultId) == null)
					{
						throw new CoreException(
							CoreErrCodes.KnowledgeVaultDoesNotExist);
					}
				}
			}


			// The update is reached only after every supplied array passes. Null arrays are
			// forwarded unchanged, and the caller's id goes last.
			return Groups.UpdateGroup(groupId, groupName, emailDL, isActive, roleIdArray, vaultIdArray, userIdArray, groupIdArray, SystemIdentity.CurrentIdentity.User.Id);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetGroupChildGroups(long groupId)
		{
			// Child groups are returned unfiltered.
			return Groups.GetChildGroups(groupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetGroupChildUsers(long groupId)
		{
			// Child users are filtered so the hidden system user never appears among group
			// members.
			return RemoveNonVisibleUsers(Groups.GetChildUsers(groupId));
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserAssignRole)]
		public void AddGroupRole(long groupId, long roleId)
		{
			// Both the group and the role must exist before linking, unlike AddUserRole, which
			// checks only the user.
			if (Groups.GetGroup(groupId) == null)
			{
				throw new CoreException(CoreErrCodes.GroupDoesNotExist);
			}
			if (Roles.GetRole(roleId) == null)
			{
				throw new CoreException(CoreErrCodes.RoleDoesNotExist);
			}

			// The group id goes into the same Roles.AddRole used for user ids.
			Roles.AddRole(groupId, roleId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserAssignRole)]
		public void DeleteGroupRole(long groupId, long roleId)
		{
			// No existence checks; the ids go straight to the data layer.
			Roles.DeleteRole(groupId, roleId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void AddGroupToVault(long groupId, long vaultId)
		{
			// The group is checked before the vault, so if both are bad the caller sees
			// GroupDoesNotExist.
			if (Groups.GetGroup(groupId) == null)
			{
				throw new CoreException(
					CoreErrCodes.GroupDoesNotExist);
			}
			if (KnowledgeVaults.GetKnowledgeVault(vaultId) == null)
			{
				throw new CoreException(
					CoreErrCodes.KnowledgeVaultDoesNotExist);
			}
			SystemIdentity identity = SystemIdentity.CurrentIdentity;
			// The link is recorded together with the id of the user making the call.
			KnowledgeVaults.AddGroupToVault(groupId, vaultId, identity.User.Id);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void DeleteGroupFromVault(long groupId, long vaultId)
		{
			// No checks on either id before the delete.
			KnowledgeVaults.DeleteGroupFromVault(groupId, vaultId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void AddUserToGroup(long userId, long parentGroupId)
		{
			// The group is checked before the user, so if both are bad the error is
			// GroupDoesNotExist.
			if (Groups.GetGroup(parentGroupId) == null)
			{
				throw new CoreException(CoreErrCodes.GroupDoesNotExist);
			}
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}

			Groups.AddMember(userId, parentGroupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void AddUsersToGroup(long[] userIdArray, long parentGroupId)
		{
			if (userIdArray == null || userIdArray.Length == 0)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			if (Groups.GetGroup(parentGroupId) == null)
			{
				throw new CoreException(CoreErrCodes.GroupDoesNotExist);
			}
			// Every user is validated in a first pass before any add, so a bad id anywhere in the
			// array means no member is added by this method.
			foreach (long userId in userIdArray)
			{
				if (!IsUserVisible(Users.GetUser(userId)))
				{
					throw new CoreException(CoreErrCodes.BadId);
				}
			}
			
			// The second pass runs only once the whole array is known to be valid.
			foreach (long userId in userIdArray)
			{
				Groups.AddMember(userId, parentGroupId);
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void AddGroupToGroup(long groupId, long parentGroupId)
		{
			// Both ids report the same GroupDoesNotExist, so the error does not say which of the
			// two was missing.
			if (Groups.GetGroup(groupId) == null || Groups.GetGroup(parentGroupId) == null)
			{
				throw new CoreException(CoreErrCodes.GroupDoesNotExist);
			}
			Groups.AddMember(groupId, parentGroupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void AddGroupsToGroup(long[] groupIdArray, long parentGroupId)
		{
			if (groupIdArray == null || groupIdArray.Length == 0)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			if (Groups.GetGroup(parentGroupId) == null)
			{
				throw new CoreException(CoreErrCodes.GroupDoesNotExist);
			}
			// All child ids are validated before the add loop, so one missing group means none are
			// added.
			foreach (long groupId in groupIdArray)
			{
				if (Groups.GetGroup(groupId) == null)
				{
					throw new CoreException(CoreErrCodes.GroupDoesNotExist);
				}
			}
			
			foreach (long groupId in groupIdArray)
			{
				Groups.AddMember(groupId, parentGroupId);
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void DeleteUserFromGroup(long userId, long parentGroupId)
		{
			if (!IsUserVisible(Users.GetUser(userId)))
			{
				throw new CoreException(CoreErrCodes.BadId);
			}
			// The user is screened for visibility, but parentGroupId is not checked before the
			// delete.
			Groups.DeleteMember(userId, parentGroupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void DeleteUsersFromGroup(long[] userIdArray, long parentGroupId)
		{
			if (userIdArray == null || userIdArray.Length == 0)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// Checks and deletes are interleaved here, unlike the add methods. Example: with [1,
			// 2, 99] where 99 fails, the deletes for 1 and 2 have already been issued when BadId
			// is thrown; whether they persist depends on the RequiresNew transaction handling.
			foreach (long userId in userIdArray)
			{
				if (!IsUserVisible(Users.GetUser(userId)))
				{
					throw new CoreException(CoreErrCodes.BadId);
				}
				Groups.DeleteMember(userId, parentGroupId);
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void DeleteGroupFromGroup(long groupId, long parentGroupId)
		{
			// Neither id is checked before the delete.
			Groups.DeleteMember(groupId, parentGroupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem
			, SystemPermission.UserCreate)]
		public void DeleteGroupsFromGroup(long[] groupIdArray, long parentGroupId)
		{
			if (groupIdArray == null || groupIdArray.Length == 0)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// No per-id validation; each id is passed to DeleteMember in order.
			foreach (long groupId in groupIdArray)
			{
				Groups.DeleteMember(groupId, parentGroupId);
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetGroupEffectiveChildGroupIds(long groupId)
		{
			// Returns the data layer's effective child-group ids unchanged.
			return Groups.GetEffectiveChildGroupIds(groupId);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem
			, SystemPermission.AdminUserRead)]
		public ArrayList GetGroupEffectiveParentGroupIds(long groupId)
		{
			// Returns the data layer's effective parent-group ids unchanged.
			return Groups.GetEffectiveParentGroupIds(groupId);
		}


		#endregion Group related methods

	}		//AdminService

}		//namespace Connectivity.Core.Services
