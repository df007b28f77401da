namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Agent context for database access.
    /// </summary>
    public enum DatabaseReqs
    {
        /// <summary>
        /// No explicit values: RequiresSystem is 0 and RequiresNone is 4, so reordering these
        /// members changes any stored number.
        /// </summary>
        RequiresSystem,     // Use of UserContext.SecurityToken.SystemDBConnSpec
        RequiresVault,      // Use of UserContext.SecurityToken.VaultDBConnSpec
        RequiresLibrary,    // Use of AgentCtx.PerhapsLibraryDBSpec
        RequiresMaster,     // Use of AgentCtx.PerhapsMasterDBConnSpec   
        RequiresNone,       // No DB access.
        NoneReadOnly = RequiresSystem,
    }
}
