namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Enumerates the knowledge database types.
    /// </summary>
    public enum KnowledgeDatabaseType
    {
        /// <summary>
        /// Unknown is -1, so KnowledgeVaultMaster gets 0 and is also the default value.
        /// </summary>
        Unknown = -1,
        KnowledgeVaultMaster,
        Vault,
        Library,
        Master = KnowledgeVaultMaster
    }
}
