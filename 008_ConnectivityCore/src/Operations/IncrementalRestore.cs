/*
 * Restores an incremental backup over the databases already on the server, reusing the base
 * Restore flow and replacing only the filestore and rollback steps. The constructor refuses to run
 * unless incremental backup and restore is enabled, checks the rooting of each backed-up vault,
 * and records the server's current vaults and libraries. The filestore step applies the backup's
 * change log to each vault's existing filestore, then re-registers the site of every recorded
 * vault; rollback drops everything that was recorded.
 */
using System;
using System.Collections.Generic;
using System.IO;

using System.Collections;

using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

using KL = Connectivity.Core.DataAccess.KnowledgeLibraries;
using KM = Connectivity.Core.DataAccess.KnowledgeMasters;
using KV = Connectivity.Core.DataAccess.KnowledgeVaults;

namespace Connectivity.Core.Operations
{
    public class IncrementalRestore : Restore
    {
        /// <summary>
        /// List of all vaults on the server to be restored. Kept around for rollback purposes
        /// </summary>
        private List<KnowledgeDatabase> m_allKnowledgeVaults = new List<KnowledgeDatabase>();
        /// <summary>
        /// List of all libraries on the server to be restored.
        /// </summary>
        private List<KnowledgeDatabase> m_allKnowledgeLibraries = new List<KnowledgeDatabase>();

        /// <summary>
        /// The base constructor has already added the source to m_backupSources when the enabled
        /// check below throws; the server lists are read last, only after both checks pass.
        /// </summary>
        public IncrementalRestore(BackupSource source)
            : base (source)
        {
            if(!KM.IncrementalBackupRestore.Enabled)
                throw new CoreException(CoreErrCodes.IncrementTurnedOff);
            foreach (KnowledgeVault kv in source.VaultCollection)
            {
                // Only a null root skips the rooting check.
                if (kv.NTFSRoot != null)
                    Connectivity.Core.DataAccess.Validation.CheckFilestorePath(kv.NTFSRoot, Connectivity.Core.DataAccess.Validation.FilestoreChecks.ValidateRooting);
            }
            GetAllKnowledgeDatabases();
        }

        /// <summary>
        /// Runs once, from the constructor, so the lists describe the server as it was before
        /// Execute; the filestore lookup and the rollback both read them.
        /// </summary>
        private void GetAllKnowledgeDatabases()
        {
            foreach (KnowledgeVault kv in KV.GetAllKnowledgeVaults())
            {
                m_allKnowledgeVaults.Add(kv);
            }
            foreach (KnowledgeLibrary kl in KL.GetAllKnowledgeLibraries())
            {
                m_allKnowledgeLibraries.Add(kl);
            }
        }

        public override void RestoreKnowledgeVaultFileStore(BackupSource source)
        {
            // Read from the backup root folder and handed whole to RestoreUtil.CopyAndDeleteFiles
            // for each vault.
            Hashtable transactLog = RestoreUtil.DeserializeResourceChangeLog(source.RootLocation.FullName);

            //
            // Just exit early, there is not control file in this backup
            //
            if (transactLog == null)
                return;

            foreach (KnowledgeVault kv in source.VaultCollection)
            {
                // Files go where the vault already lives on the server, not into a new folder as
                // in the base class; a vault missing from the recorded list yields null and is
                // skipped.
                string vaultActualLocation = GetVaultActualFilestore(kv.DatabaseName);
                if (vaultActualLocation != null && vaultActualLocation.Length > 0)
                {
                    if (kv.NTFSRoot != null && kv.NTFSRoot.Length > 0)
                    {
                        DirectoryInfo destinationDir = new DirectoryInfo(vaultActualLocation);

                        DirectoryInfo sourceDir = new DirectoryInfo(Path.Combine(source.FilestoreLocation.FullName, kv.DatabaseName));
                        if (sourceDir.Exists == true)
                        {
                            // Stops with IllegalPath, before any file is touched, when IOUtil
                            // reports the server filestore as lying under the backup folder.
                            if (IOUtil.IsDestDirASubOfSourceDir(sourceDir, destinationDir))
                                throw new CoreException(CoreErrCodes.IllegalPath);

                            // Driven by the change log and vault name instead of the
                            // whole-directory copy the base class does.
                            RestoreUtil.CopyAndDeleteFiles(kv.DatabaseName,sourceDir,destinationDir, transactLog);
                            IOUtil.ResetReadOnlyBits(destinationDir);
                        }
                    }
                }

                // Counted once per backed-up vault whether or not files were applied, so three
                // vaults in the backup give three increments.
                if (m_progressState != null)
                    m_progressState.IncrementAndNotify();
            }


            // Covers every recorded vault, including ones absent from this backup; UpdateVaultSite
            // throws KnowledgeVaultDoesNotExist for a vault with no site entry, and Execute
            // answers that with RollbackRestore.
            foreach (KnowledgeVault kv in m_allKnowledgeVaults)
            {
                UpdateVaultSite(kv, kv.NTFSRoot);
            }

        }

        /// <summary>
        /// Linear search by exact DatabaseName; returns the first match's NTFSRoot, which may
        /// itself be null or empty, or null when no vault has that name.
        /// </summary>
        private string GetVaultActualFilestore(string vaultName)
        {
            foreach (KnowledgeVault kv in m_allKnowledgeVaults)
            {
                if (kv.DatabaseName == vaultName)
                {
                    return kv.NTFSRoot;
                }
            }

            return null;
        }
        /// <summary>
        /// Unlike the base rollback, works from the lists recorded at construction instead of the
        /// backup's collections, and does not return early when the system database is missing.
        /// </summary>
        public override void RollbackRestore(BackupSource source)
        {
            //
            // Destroy all vaults that reside on the server
            //
            foreach(KnowledgeVault kv in m_allKnowledgeVaults)
            {
                // Each drop and delete has its own try, so one failure still leaves the remaining
                // vaults, libraries and the system database processed.
                try
                {
                    KM.DropDatabase(kv.DatabaseName);
                }
                catch (Exception e) { }

                try
                {
                    if (kv.NTFSRoot != null)
                    {
                        DirectoryInfo di = new DirectoryInfo(kv.NTFSRoot);
                        if (di.Exists)
                            di.Delete(true);
                    }
                }
                catch (Exception e) { }
                
            }

            //
            // Destroy all libraries that reside on the server
            // 
            foreach (KnowledgeLibrary kl in m_allKnowledgeLibraries)
            {
                try
                {
                    KM.DropDatabase(kl.DatabaseName);
                }
                catch (Exception e) { }
            }

            //
            //  Finally drop the system database
            //
            string name = DatabaseConfiguration.Instance().SystemDatabase.Name;

            // Checked first so a system database that is already gone is not dropped; a failing
            // drop is ignored as well.
            if(KM.DoesDbExist(name))
            {
                try
                {
                    KM.DropDatabase(name);
                }
                catch(Exception exc)
                {}
            }

        }
 
    }
}
