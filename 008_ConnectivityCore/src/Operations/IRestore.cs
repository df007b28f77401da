/*
 * Internal contract for a restore operation that reports progress through a ProgressState. It
 * restores the knowledge vault master, the vaults, the file store and the libraries from a
 * BackupSource, and rolls back using the same kind of source.
 */
using System.Collections.Generic;

using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
    /// <summary>
    /// Interface of restore operation.
    /// </summary>
    internal interface IRestore
    {
        void Execute();

        void SetProgressListener(ProgressState state);

        /// <summary>
        /// Returns a list of further BackupSource objects derived from the given one.
        /// </summary>
        List<BackupSource> GetAdditionalBackupSources(BackupSource source);

        void RestoreKnowledgeVaultMaster(BackupSource source);

        void RestoreKnowledgeVaults(BackupSource source);

        void RestoreKnowledgeVaultFileStore(BackupSource source);

        void RestoreKnowledgeLibraries(BackupSource source);

        void RollbackRestore(BackupSource source);
    }
}
