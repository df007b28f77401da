using System;

namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Agent context requirements related to the UserPrincipal
    /// </summary>
    [Flags]
    public enum PrincipalReqs
    {
        /// <summary>
        /// Anonymous use is allowed.
        /// </summary>
        AllowsAnonymous = 0,
        /// <summary>
        /// Secure authentication only.
        /// </summary>
        RequiresSecure = 1,

        /// <summary>
        /// Valina database admin only.
        /// </summary>
        RequiresDatabaseAdmin = 2,

        /// <summary>
        /// Windows admin only.
        /// </summary>
        RequiresWindowsAdmin = 4,
        
        /// <summary>
        /// Secure authentication and user is vault admin.
        /// </summary>
        RequiresSecureAndDatabaseAdmin = RequiresSecure | RequiresDatabaseAdmin,

        /// <summary>
        /// Secure authentication and user is windows admin.
        /// </summary>
        RequiresSecureAndWindowsAdmin = RequiresSecure | RequiresWindowsAdmin,
        
    }
}
