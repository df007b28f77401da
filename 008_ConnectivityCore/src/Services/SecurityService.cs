/*
 * Handles sign-in and object access-control requests for the service layer. Each SignIn path
 * validates the names, authenticates the user through AuthenticateUser, optionally resolves the
 * vault through AuthenticateUserVault, collects the user's effective permissions and wraps them in
 * a Token. SignIntoVault instead reuses the token of the current principal. Each of the four
 * access-control methods first calls CheckSecurityFacility, so they all fail while the
 * ObjectBasedSecurity facility is off, and then delegates to AccessControl.
 */
using System;
using System.Collections;
using System.Security;
using System.Security.Principal;
using System.Security.Permissions;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Services
{
    [Service]
    public class SecurityService : ContextBoundObject
    {
        #region SignIn 1.0

        /// <summary>
        /// Signs a user into a knowledge vault.
        /// </summary>
        /// <param name="userName">The user's name.</param>
        /// <param name="userPassword">The user's password.</param>
        /// <param name="knowledgeVaultName">The knowledge vault name to sign user into.</param>
        /// <returns>Token</returns>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public Token SignIn(string userName, string userPassword, string knowledgeVaultName)
        {
            // Only null or blank names are rejected here, with whitespace-only counting as blank
            // because of Trim. The password is passed on unchecked to AuthenticateUser.
            if (userName == null || userName.Trim() == String.Empty ||
                knowledgeVaultName == null || knowledgeVaultName.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Compatibility is checked before any credential check, so an incompatible vault name
            // fails with IncompatibleKnowledgeVault even for a user who would not authenticate.
            CompatibilityData result = SiteCompatibility.GetSiteCompatibilityWithKnowledgeVault(knowledgeVaultName);
            if (result.Status != CompatibilityStatus.Compatible)
            {
                throw new EncodableException(SecurityErrCodes.IncompatibleKnowledgeVault);
            }

            // The user must be authenticated first because AuthenticateUserVault needs the
            // resulting User object to test membership.
            User user = AuthenticateUser(userName, userPassword);
            KnowledgeVault vault = AuthenticateUserVault(user, knowledgeVaultName);
            ArrayList permissions = Roles.GetEffectivePermissions(user);

            return new Token(user, vault, permissions);
        }

        /// <summary>
        /// Signs a user into the Connectivity System (without a knowledge vault).
        /// </summary>
        /// <param name="userName">The user's name.</param>
        /// <param name="userPassword">The user's password.</param>
        /// <returns>Token</returns>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public Token SignIn(string userName, string userPassword)
        {
            if (userName == null || userName.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            User user = AuthenticateUser(userName, userPassword);
            ArrayList permissions = Roles.GetEffectivePermissions(user);

            // Without a vault name, no compatibility or membership check runs and the token
            // carries only the user and permissions.
            return new Token(user, permissions);
        }

        /// <summary>
        /// Signs user into another knowledge vault, without having to reauthenticate.
        /// </summary>
        /// <param name="knowledgeVaultName"></param>
        /// <returns>Token</returns>
        [ServiceAPI(TransactionReqs.Supported, DatabaseReqs.RequiresSystem, PrincipalReqs.RequiresSecure)]
        public Token SignIntoVault(string knowledgeVaultName)
        {
            if (knowledgeVaultName == null || knowledgeVaultName.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            // Needs a signed-in principal. The new token is derived from the current one plus the
            // vault, so no password is asked for, but membership in the new vault is still
            // checked.
            Token currentToken = SystemPrincipal.CurrentPrincipal.Token;
            KnowledgeVault vault = AuthenticateUserVault(currentToken.User, knowledgeVaultName);

            return Token.DeriveToken(currentToken, vault);
        }

        #endregion

        #region ACL 1.0

        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Objects.Permission.SystemPermission.ACLRead)]
        public ArrayList GetAccessControlListsByEntityIds(long[] entityIds)
        {
            // The facility check runs before argument validation, so with the facility off even a
            // null array reports FeatureNotAvailable rather than IllegalNullParam.
            CheckSecurityFacility();

            if (entityIds == null || entityIds.Length == 0)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            ArrayList accessControlLists = new ArrayList();
            // One list is fetched per id in input order, so ids {5, 5, 9} give a three-element
            // result holding entity 5's list twice.
            foreach (long entityId in entityIds)
            {            
                accessControlLists.Add(AccessControl.GetAccessControlList(entityId));
            }
                            
            return accessControlLists;
        }

        [ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresVault, Objects.Permission.SystemPermission.ACLWrite)]
        public ACL UpdateAccessControlList(long entityId, ACE[] entries)
        {
            CheckSecurityFacility();

            // A null or empty entry set means removal: the entity's list is deleted and null is
            // returned instead of an empty list being stored.
            if (entries == null || entries.Length == 0)
            {
                AccessControl.DeleteAccessControlListFromEntity(entityId);
                return null;
            }

            return AccessControl.UpdateAccessControlList(entityId, entries);
        }

        [ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresVault, Objects.Permission.SystemPermission.ACLWrite)]
        public SecurityRestrictions GetACLUpdateRestrictions(long entityId, ACE[] entries)
        {
            CheckSecurityFacility();

            // With no entries there is nothing to restrict, so null comes back without
            // AccessControl being consulted.
            if (entries == null || entries.Length == 0)
            {
                return null;
            }

            return AccessControl.GetACLUpdateRestrictions(entityId, entries);
        }

        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Objects.Permission.SystemPermission.ACLRead)]
        public AccessPermissionsAndGroups GetAllAccessPermissionsAndGroups()
        {
            CheckSecurityFacility();

            return AccessControl.GetAllAccessPermissionsAndGroups();
        }

        private void CheckSecurityFacility()
        {
            FacilityConfiguration facilityConfig = FacilityConfiguration.Instance();
            if (facilityConfig.CheckFacility("ObjectBasedSecurity") == false)
            {
                // raise the server exception
                throw new EncodableException(SecurityErrCodes.FeatureNotAvailable, "ObjectBasedSecurity");
            }
        }

        #endregion

        #region Private Methods

        private User AuthenticateUser(string userName, string userPassword)
        {
            User user = Users.GetUser(userName, userPassword);

            // A user that the lookup finds but that is marked inactive is refused with
            // UserIsDisabled.
            if (user.IsActive == false)
            {
                throw new EncodableException(SecurityErrCodes.UserIsDisabled);
            }

            return user;
        }

        private KnowledgeVault AuthenticateUserVault(User user, string knowledgeVault)
        {           
            KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(knowledgeVault);
            // Existence is checked before membership. An unknown name reports
            // KnowledgeVaultDoesNotExist with that name, while a known vault the user is not in
            // reports UserNotVaultMember with both names.
            if (vault == null)
            {
                throw new EncodableException(CoreErrCodes.KnowledgeVaultDoesNotExist, knowledgeVault);
            }

            if (KnowledgeVaults.UserIsMember(user, vault) == false)
            {
                throw new EncodableException(SecurityErrCodes.UserNotVaultMember, user.Name, knowledgeVault);
            }

            return vault;
        }

        #endregion
    }
}
