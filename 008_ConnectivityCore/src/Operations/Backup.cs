/*
 * Backs up every knowledge vault, library and the master database into a new timestamped folder,
 * either fully or incrementally. The constructor validates the request and creates that folder.
 * Execute replicates and copies each vault's filestore, writes a "_dbbak" file per database, then
 * records state and history. Incremental runs skip vaults and libraries whose user-change flag is
 * unset. Any failure in Execute deletes the folder.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using Connectivity.Core.Database;
using Connectivity.Core.Util;
using Connectivity.Core.Security;
using Connectivity.Core.Replication;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using System.Net.Mail;
using System.IO;
using System.Collections.Generic;

using Connectivity.Core.Exceptions;

namespace Connectivity.Core.Operations
{
	/// <summary>
	/// The Backup class is responsible for performing a vault backup
	/// </summary>
	public class Backup
	{
        private ProgressState progressState;
        /// <summary>
        /// Captured once at construction and used for both the folder name and BackupDate, so the
        /// two agree.
        /// </summary>
        private DateTime backupTime = DateTime.Now;
        private ArrayList allKnowledgeVaults;
        private ArrayList allKnowledgeLibraries;
        private DirectoryInfo backupDir;
        private BackupOptions backupOptions;
    
        public Backup(string backupPath, BackupOptions options)
        {
            backupOptions = options;
            // Eligibility is checked before anything on disk is touched, so a refused incremental
            // run leaves no folder behind.
            if (Incremental)
            {
                ValidateIncrementalBackup();
            }

            // check if all associated sites are online
            foreach (VaultSite vaultSite in Sites.GetAllVaultSites(Sites.GetSiteName()))
            {
                if (! vaultSite.Active)
                {
                   throw new CoreException(CoreErrCodes.VaultDisabled);
                }
            }
            this.allKnowledgeVaults = KnowledgeVaults.GetAllKnowledgeVaults();
            this.allKnowledgeLibraries = KnowledgeLibraries.GetAllKnowledgeLibraries();

            foreach (KnowledgeVault vault in allKnowledgeVaults)
            {
                // Permissions are ensured on every vault's filestore root. The backup path is
                // rejected with IllegalPath when IOUtil reports it under that root.
                SecurityUtil.EnsureFilestorePermissions(vault.NTFSRoot, SecurityUtil.EnsureOptions.EnsurePermissionsSet);
                if (IOUtil.IsDestDirASubOfSourceDir(new DirectoryInfo(vault.NTFSRoot), new DirectoryInfo(backupPath)))
                    throw new CoreException(CoreErrCodes.IllegalPath);
            }

            // -1 marks a full backup and produces no "_Inc" suffix in CreateBackupPath.
            var incrBackupCount = Incremental
                ? KnowledgeMasters.GetIncrementalBackupRestoreInfo().IncrementalBackupsCount
                : -1;
            // Runs last, so the folder is created only after all the checks above have passed.
            var actualBackupPath = CreateBackupPath(backupPath, incrBackupCount);
            backupDir = new DirectoryInfo(actualBackupPath);
        }
        /// <summary>
        /// Throws when incremental backup is off, no full backup exists, admin data has changed, or
        /// no user data has changed.
        /// </summary>
        private void ValidateIncrementalBackup()
        {
            if (!KnowledgeMasters.IncrementalBackupRestore.Enabled)
                throw new CoreException(CoreErrCodes.IncrementTurnedOff);

            var info = KnowledgeMasters.GetBackupRestoreInfo();
            if (!info.IsFullBackupDone)
                throw new CoreException(CoreErrCodes.IncBackupInEligibleForFullBackupUndone);
            if (info.IsAdminMadeChanges)
                throw new CoreException(CoreErrCodes.IncBackupInEligibleForAdminDataDirty);
            if (!info.IsUserMadeChanges)
                throw new CoreException(CoreErrCodes.IncBackupInEligibleForUserDataNotdirty);
        }
        public string ActualBackupPath { get { return backupDir.FullName; } }
        /// <summary>
        /// Bit tests on the options: Incremental | OrphansAllowed makes both properties true, and
        /// either flag alone makes only that one true.
        /// </summary>
        public bool Incremental { get { return ((int)backupOptions & (int)BackupOptions.Incremental) > 0; } }
        public bool OrphansAllowed { get { return ((int)backupOptions & (int)BackupOptions.OrphansAllowed) > 0; } }
        /// <summary>
        /// Executes the backup. This involves doing the following things
        /// a] backing up the file system for the filestore of each vault
        /// b] backing up the vault, library and master databases
        /// c] recording the backup contents and, where incremental backup is enabled, the backup history
        /// </summary>
        public void Execute()
        {
            try
            {
                // Databases holds the "_dbbak" files; FileStores holds one subfolder per vault.
                DirectoryInfo subDirDB = backupDir.CreateSubdirectory("Databases"),
                              subDirFS = backupDir.CreateSubdirectory("FileStores");

                var contents = new BackupContents();
                contents.FullPath = backupDir.FullName;
                contents.Version = LegacyVersions.GetLatestSchemaVersion(KnowledgeDatabaseType.KnowledgeVaultMaster);
                contents.BackupDate = backupTime.ToString("dd-MMM-yyyy hh:mm:ss tt");

                BackupKnowledgeVaults(subDirDB, subDirFS, contents);
                BackupKnowledgeLibraries(subDirDB, contents);
                BackupKnowledgeVaultMaster(subDirDB, contents);

                FinalizeBackup(contents);

            }
            catch
            {
                // Removes the whole folder, including any parts already written, then rethrows the
                // original exception with its stack intact.
                if (backupDir.Exists)
                {
                    backupDir.Delete(true);
                }
                throw;
            }
        }
        /// <summary>
        /// Adds to Total rather than setting it. For example, 2 vaults and 1 library add 1 + 6 + 1
        /// = 8 steps. Without this call no progress is reported.
        /// </summary>
        public void SetProgressListener(ProgressState progressstate)
        {
            progressState  = progressstate;
            progressState.Total += 1 + (allKnowledgeVaults.Count * 3) + allKnowledgeLibraries.Count;
        }

        private void BackupKnowledgeVaults(DirectoryInfo databasesDir, DirectoryInfo filestoresDir, BackupContents contents)
        {
            // Gets entries only on incremental runs, and is saved only then.
            var replicationLog = new ResourceChangeLogs();
            //sync up all the missing changes between the vaults
            using (Replicator replicator = new Replicator(OrphansAllowed ? ReplicationOptions.StubOrphans : ReplicationOptions.Empty))
            {
                // A single Replicator, with StubOrphans when orphans are allowed, serves every
                // vault and is disposed after the loop.
                foreach(KnowledgeVault vault in allKnowledgeVaults)
                {
                    var allowable = BackupAllowable(vault.DatabaseName);

                    if (allowable)
                    {
                        replicator.ReplicateVault(vault.VaultGuid);
                    }

                    // Each vault advances progress three times, allowed or not, so the count
                    // matches the total set in SetProgressListener.
                    if(progressState != null)
                    {
                        progressState.IncrementAndNotify();
                    }

                    if (allowable)
                    {
                        BackupKnowledgeVaultFileStore(vault, filestoresDir, replicationLog);
                    }

                    if(progressState != null)
                    {
                        progressState.IncrementAndNotify();
                    }

                    if (allowable)
                    {
                        BackupDatabase(databasesDir, vault.DatabaseName);
                        contents.KnowledgeVaults.Add(vault);
                    }
                    if(progressState != null)
                    {
                        progressState.IncrementAndNotify();
                    }
                }
            }

            // Saved into the backup folder root. Full runs copy filestores whole and collect no
            // change logs.
            if (Incremental)
            {
                Util.DataFile.ResourceChangeLog.Save(replicationLog, backupDir.FullName);
            }
        }
        /// <summary>
        /// Libraries only have a database to back up, and each takes one progress step whether or
        /// not it was allowed.
        /// </summary>
        private void BackupKnowledgeLibraries(DirectoryInfo databasesDir, BackupContents contents)
        {
            foreach(KnowledgeLibrary library in allKnowledgeLibraries)
            {
                if (BackupAllowable(library.DatabaseName))
                {
                    BackupDatabase(databasesDir, library.DatabaseName);
                    contents.KnowledgeLibraries.Add(library);
                }
                if(progressState != null)
                {
                    progressState.IncrementAndNotify();
                }

            }
        }
        /// <summary>
        /// The master database is backed up on every run, incremental or not, and its name is
        /// recorded in the contents.
        /// </summary>
        private void BackupKnowledgeVaultMaster(DirectoryInfo databasesDir, BackupContents contents)
        {
            contents.KnowledgeVaultMasterName = DatabaseConfiguration.Instance().SystemDatabase.Name;
            BackupDatabase(databasesDir, contents.KnowledgeVaultMasterName);
            if(progressState != null)
            {
                progressState.IncrementAndNotify();
            }
        }

        private void BackupKnowledgeVaultFileStore(KnowledgeVault vault, DirectoryInfo backupLocation, ResourceChangeLogs resourceChangeLogs)
        {
            // The per-vault folder is created even when the filestore root is missing, in which
            // case it stays empty.
            DirectoryInfo backupFileStore = backupLocation.CreateSubdirectory(vault.DatabaseName);
            DirectoryInfo filestore = new DirectoryInfo(vault.NTFSRoot);
            if (null != filestore && filestore.Exists)
            {
                if (!Incremental)
                {
                    IOUtil.CopyDirectory(filestore, backupFileStore);
                }
                else
                {
                    var changeLog = CopyChangedResources(backupFileStore, filestore, vault.DatabaseName);
                    if (changeLog != null)
                        resourceChangeLogs.Add(changeLog);
                }

            }
        }

        /// <summary>
        /// Reads the vault's change records inside an AdhocTransaction for vaultName and copies the
        /// file of each C or U record. Every record is logged whatever its action, and the method
        /// returns null when there are none.
        /// </summary>
        private ResourceChangeLog CopyChangedResources(DirectoryInfo destDir, DirectoryInfo sourceDir, string vaultName)
        {
            var logs = new List<ResourceChange>();
            using (new AdhocTransaction(TransactionReqs.RequiresNone, vaultName))
            {
                var changeLogs = ResourceStore.GetResourceChangeLogRecords();
                foreach (ResourceChange changeLog in changeLogs)
                {
                    if (changeLog.Action.Trim() == ResourceAction.C.ToString() ||
                        changeLog.Action.Trim() == ResourceAction.U.ToString())
                    {
                        IOUtil.CopyFile(sourceDir, destDir, changeLog.FilePath);
                    }
                    logs.Add(changeLog);
                }
            }
            return logs.Count == 0 ? null : new ResourceChangeLog(vaultName, logs.ToArray());
        }

        /// <summary>
        /// Produces dbName + "_dbbak" in backupLocation. With a remote server, the backup is first
        /// written into a transient folder under TransferLocation and then moved across.
        /// </summary>
        private void BackupDatabase(DirectoryInfo backupLocation, string dbName)
        {
            DatabaseConfiguration dbconfig = DatabaseConfiguration.Instance();
            if (dbconfig.RemoteServer.Enabled)
            {
                using (IOUtil.TransientFolder transientStore = new IOUtil.TransientFolder(new DirectoryInfo(dbconfig.RemoteServer.TransferLocation)))
                {
                    KnowledgeMasters.BackupDB(dbName,
                                              Path.Combine(transientStore.FullName, dbName + "_dbbak"),
                                              System.DateTime.Now.ToString());

                    // File.Move throws if a file with that name already exists in backupLocation.
                    File.Move(Path.Combine(transientStore.FullName,
                                           dbName + "_dbbak"),
                              Path.Combine(backupLocation.FullName,
                                           dbName + "_dbbak"));
                }
            }
            else
            {
                KnowledgeMasters.BackupDB(dbName,
                                          Path.Combine(backupLocation.FullName, dbName + "_dbbak"),
                                          System.DateTime.Now.ToString());
            }
        }
        

        /// <summary>
        /// Full runs stamp the last-backup date. With incremental backup enabled, a new GUID
        /// becomes PostBackupStateID and the current state, and change flags and resource logs are
        /// cleared. A history record is then added, with earlier history deleted first on full
        /// runs. The contents are always saved.
        /// </summary>
        private void FinalizeBackup(BackupContents contents)
        {
            if (!Incremental)
            {
                KnowledgeMasters.SetDateForLastBackup(DateTime.UtcNow);
            }

            if (KnowledgeMasters.IncrementalBackupRestore.Enabled)
            {
                if (Incremental)
                {
                    // Read before StateID is replaced below; new Guid(string) throws
                    // FormatException if the stored ID isn't a GUID.
                    contents.PreBackupStateID = new Guid(MetadataState.Instance.StateID);
                }

                contents.PostBackupStateID = Guid.NewGuid();

                MetadataState.Instance.StateID = contents.PostBackupStateID.Value.ToString();
                MetadataState.Instance.ResetChangeState();

                ResourceStore.ClearResourceChangeLogs();
                if (!Incremental)
                {
                    KnowledgeMasters.DeleteBackupHistory();
                }

                // Added before CreateBackupHistoryFile so the file lists this folder too.
                KnowledgeMasters.AddBackupHistoryRecord(backupDir.Name, DateTime.UtcNow,
                    contents.PostBackupStateID.Value);

                // calculate and update Backup History in text file
                CreateBackupHistoryFile();
            }

            Util.DataFile.BackupContents.Save(contents);
        }

	    /// <summary>
	    /// Full backups take every database; incremental ones take only those whose user-change
	    /// flag is set.
	    /// </summary>
	    private bool BackupAllowable(string knowledgeDb)
	    {
            return !Incremental || MetadataState.Instance.UserChangeState(knowledgeDb).Flag;
	    }
	    private string CreateBackupPath(string rootPath, int incrBackupCount)
		{
		    // A path IOUtil rejects raises IllegalPath with the path as the inner exception's
		    // message.
		    if (false == IOUtil.IsPathRootedAndValid(rootPath))
                throw new CoreException(CoreErrCodes.IllegalPath, new Exception(rootPath));
            // Appends the capture time as yyyy_MM_dd_hh_mm_ss_tt and, for incremental runs, "_Inc"
            // with the next count padded to two digits. A count of 4 gives "_Inc05".
            var finalPath =
                string.Format("VaultBackup_{0}{1}", backupTime.ToString("yyyy_MM_dd_hh_mm_ss_tt"),
                              incrBackupCount == -1 ? string.Empty : "_Inc" + (incrBackupCount + 1).ToString().PadLeft(2, '0'));
			string newPath = Path.Combine(rootPath, finalPath);
			if (! Directory.Exists(newPath))
			{
				Directory.CreateDirectory(newPath);
			}
			return newPath;		 
		}

        /// <summary>
        /// Writes BackupHistory.txt with one folder name per history record, in the order returned,
        /// or only this folder's name when there are none.
        /// </summary>
        private void CreateBackupHistoryFile()
        {
            using (var backupHistoryFile = File.CreateText(Path.Combine(backupDir.FullName, "BackupHistory.txt")))
            {
                var historyRecs = KnowledgeMasters.GetBackupHistory();

                // we are writing the current folder as the backup history.        
                if (historyRecs.Count == 0)
                    backupHistoryFile.WriteLine(backupDir.Name);
                else
                {
                    foreach (BackupHistory history in historyRecs)
                    {
                        backupHistoryFile.WriteLine(history.BackupFolder);
                    }
                }
            }
        }
    }
}
