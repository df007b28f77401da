using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

using CD = Connectivity.Core.DataAccess;
using Connectivity.Core.Security;
using System.Security.AccessControl;
using System.Security;

using KL = Connectivity.Core.DataAccess.KnowledgeLibraries;
using KM = Connectivity.Core.DataAccess.KnowledgeMasters;
using KV = Connectivity.Core.DataAccess.KnowledgeVaults;

namespace Connectivity.Core.Operations
{
	/// <summary>
	/// Base for full and incremental restores. m_backupSources[0] is the source the restore starts
	/// from, and the last entry is the one whose vault and library lists drive the restore.
	/// </summary>
	public abstract class Restore : IRestore
	{
		protected ProgressState m_progressState;
		//
		// Overwrites the database location column with a new value
		// Copies the filestore to new value
		// Both are copies so backups are preserved
		//
		private string m_destinationDatabaseFolder;
		private string m_destinationFilestoreFolder;
		//
		// A lock when doing master restore
		//
		private CD.DatabaseLocking.DatabaseLock m_databaselock;

		/// <summary>
		/// Index 0 is always the source passed to the constructor; subclasses append later sources
		/// through GetAdditionalBackupSources.
		/// </summary>
		protected List<BackupSource> m_backupSources = new List<BackupSource>();

        /// <summary>
        /// When the backuplocation is for an incremental backup it needs to gather a list of all
        /// incremental backups between the start and end. Presumably each incremental backup
        /// is a delta to the previous backup. No sanity checking occurs.
        /// </summary>
		public Restore(BackupSource source)
		{
			// The passed source must go in first, because Execute treats index 0 as the emergency
			// source.
			m_backupSources.Add(source);
			// This is a virtual call from the base constructor, so a subclass override runs before
			// the subclass constructor body and its field initialisers have run.
			m_backupSources.AddRange(GetAdditionalBackupSources(source));
		}

		/// <summary>
		/// The order is fixed: the master is restored before the vaults and libraries. Any
		/// exception rolls back against the emergency source and is rethrown.
		/// </summary>
		public void Execute()
		{
            //  In an incremntal restore each backupsource needs to be restored in the proper 
            //  order.  Each source has a master and a collection of vaults and libraries. It is
            //  assumed that the emergency source will have all the vaults and if a vault is not found
            //  in the current source it will look back historically thought the sources till it finds one
            BackupSource restoreSourceData = m_backupSources[m_backupSources.Count - 1];
            // With one source, this and restoreSourceData are the same object.
            BackupSource emergencySource = m_backupSources[0];

            try
            {
                // Runs first and swallows its own errors, so a missing FilterConfig.xml never
                // aborts the restore.
                RestoreLegacyData(emergencySource);

                // Leaves m_databaselock set; it is released at the end of the try block, or in the
                // catch before the rollback.
                RestoreKnowledgeVaultMaster(emergencySource);

                //
                // From here down we don't need a lock on master.  This
                // is in place to just match the behavior from V12
                //
                using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.Admin ))
                {

                    //
                    // Restore all databases and upgrade them one by one
                    //
                    RestoreKnowledgeVaults(restoreSourceData);

                    // The file stores come from the emergency source, while the vault databases
                    // come from the last source.
                    RestoreKnowledgeVaultFileStore(emergencySource);

                    //
                    // Restore all vlibraries and upgrade in process
                    //
                    RestoreKnowledgeLibraries(restoreSourceData);
 
                    // DateTime.MaxValue is written here instead of a real backup date.
                    KM.SetDateForLastBackup(DateTime.MaxValue);
                    CD.LegacyVersions.SetOptionValue( "LastRestoredBackupDateTime", emergencySource.LastRestoredBackupDateTime );

                    //
                    // Purge all old backup history
                    //
                    KM.DeleteBackupHistory();

                    CD.MetadataState.Instance.ResetChangeState();
                    // When PostBackupStateID has no value, StateID is set to an empty string.
                    CD.MetadataState.Instance.StateID = emergencySource.PostBackupStateID != null ? emergencySource.PostBackupStateID.Value.ToString() : string.Empty;

                    // Reached only on success; on an exception the catch below releases the lock.
                    m_databaselock.Dispose();
                    m_databaselock = null;
                }
            }
            catch (Exception)
            {
                if (m_databaselock != null)
                {
                    m_databaselock.Dispose();
                    m_databaselock = null;
                }
                // Rollback uses the emergency source's vault and library lists, or in
                // IncrementalRestore the lists captured at construction.
                RollbackRestore(emergencySource);
                throw;
            }
		}

		/// <summary>
		/// Call this before Execute to get progress. It adds to Total rather than replacing it, so
		/// calling it twice double-counts.
		/// </summary>
		public void SetProgressListener(ProgressState state)
		{
            BackupSource restoreSourceData = m_backupSources[m_backupSources.Count - 1];
			m_progressState = state;

			// Example: 3 vaults, 2 libraries and 2 sources give 1 + 3 + 3 + 2 + 2 = 11 steps.
			m_progressState.Total +=
				1 															// Master
                + restoreSourceData.VaultCollection.Count					// Vaults
                + restoreSourceData.VaultCollection.Count					// File Store
                + restoreSourceData.LibraryCollection.Count				// Libraries
				+ m_backupSources.Count;								// Legacy restore of the _mdproperties table.
		}

		/// <summary>
		/// A null or empty databaseFolder is stored as given, which lets RestoreDB use its own
		/// default location. A null or empty filestoreFolder leaves the previous value unchanged.
		/// </summary>
		protected void SetDestinationFolders(string databaseFolder, string filestoreFolder)
		{
            // Disallow use of this feature remotely. This class is meant to be used locally on the
            // server. Do not allow users to specify a remote database that we can't
            // check permissions on.
            if ((databaseFolder != null) && (databaseFolder.Length > 0) && IOUtil.IsPathRemote(databaseFolder))
            {
                // The path is wrapped in the inner exception so it reaches the error report.
                throw new CoreException(CoreErrCodes.IllegalRestoreDBLocation, new Exception(databaseFolder));
            }
            
            m_destinationDatabaseFolder = databaseFolder;

			if ( filestoreFolder != null && filestoreFolder.Length > 0 )
			{
				m_destinationFilestoreFolder = filestoreFolder;
                // Permissions are set here, up front, before any file store is copied into the
                // folder.
                SecurityUtil.EnsureFilestorePermissions(m_destinationFilestoreFolder, SecurityUtil.EnsureOptions.EnsurePermissionsSet);
			}
		}

		/// <summary>
		/// The backup file is expected at &lt;DatabaseLocation&gt;\&lt;VaultMasterName&gt;_dbbak.
		/// </summary>
		public void RestoreKnowledgeVaultMaster(BackupSource source)
		{
			string backupPath = Path.Combine(source.DatabaseLocation.FullName, source.VaultMasterName + "_dbbak");
			RestoreDatabase(source.VaultMasterName, backupPath, true);
			CheckSupportedProduct( source.VaultMasterName, KnowledgeDatabaseType.KnowledgeVaultMaster );
			MigrateMaster migrate = new MigrateMaster();
			migrate.Execute();
			CD.Sites.AddSite( true );
			// The lock is taken only after migration and site registration, so those steps run
			// without it.
			m_databaselock = CD.DatabaseLocking.LockAllDatabases();
			if ( m_progressState != null )
				m_progressState.IncrementAndNotify();
		}

		public void RestoreKnowledgeVaults(BackupSource source)
		{
            // This is declared outside the loop, so a vault found in no source reuses the previous
            // vault's source, or the passed source if it is the first.
            BackupSource currentSource = source;
            //
            //  Extremely ineffecient iteration, but saves time and most possibly
            //  the run is with few vaults to restore. Optimal solution would be
            //  to get only the vaults which are not in current database and retrieve 
            //  them from the backup source history
            //
			foreach (KnowledgeVault kv in source.VaultCollection)
			{
                // Sources are scanned from index 0, so the earliest source that contains the vault
                // wins.
                for(int iIdx = 0; iIdx < m_backupSources.Count; iIdx++)
                {
                    BackupSource backup = m_backupSources[iIdx];
                    List<KnowledgeVault> assocKVs = backup.VaultCollection;

                    if (assocKVs.Find(priorKv => priorKv.DatabaseName == kv.DatabaseName) != null)
                    {
                        currentSource = backup;
                        break;
                    }

                }

                //
                // Build databackup location, this will be the file to restore
                //
                string backupPath = Path.Combine(currentSource.DatabaseLocation.FullName, kv.DatabaseName + "_dbbak");

                RestoreKnowledgeVault(kv, backupPath);
            }
		}

		/// <summary>
		/// The product check runs after the restore, so an unsupported vault is already on disk
		/// when the exception is thrown and rollback has to drop it.
		/// </summary>
		private void RestoreKnowledgeVault(KnowledgeVault kv, string backupPath)
		{
			RestoreDatabase(kv.DatabaseName, backupPath, false);
			CheckSupportedProduct( kv.DatabaseName, KnowledgeDatabaseType.Vault );
			if ( m_progressState != null )
				m_progressState.IncrementAndNotify();
		}

        public void RestoreKnowledgeLibraries(BackupSource source)
        {
            // Same lookup as for vaults: the earliest matching source wins, and a miss keeps the
            // previous match.
            BackupSource currentSource = source;
            //
            //  Extremely ineffecient iteration, but saves time and most possibly
            //  the run is with few libraries to restore. Optimal solution would be
            //  to get only the libraries which are not in current database and retrieve 
            //  them from the backup source history
            //
            foreach (KnowledgeLibrary kl in source.LibraryCollection)
            {
                for (int iIdx = 0; iIdx < m_backupSources.Count; iIdx++)
                {
                    BackupSource backup = m_backupSources[iIdx];
                    List<KnowledgeLibrary> assocKLs = backup.LibraryCollection;

                    if (assocKLs.Find(priorLib => priorLib.DatabaseName == kl.DatabaseName) != null)
                    {
                        currentSource = backup;
                        break;
                    }

                }
            
                //
                // Build databackup location, this will be the file to restore
                //
                string backupPath = Path.Combine(currentSource.DatabaseLocation.FullName, kl.DatabaseName + "_dbbak");

                RestoreKnowledgeLibrary(kl, backupPath);
            }
        }

        private void RestoreKnowledgeLibrary(KnowledgeLibrary kl, string backupPath)
        {
            RestoreDatabase(kl.DatabaseName, backupPath, false);

			// Don't allow the user to restore the system database as a library
			KnowledgeLibrary library = KL.GetKnowledgeLibraryByName(kl.DatabaseName);
			if (library == null)
				throw new CoreException(CoreErrCodes.KnowledgeLibraryDoesNotExist);

			CheckSupportedProduct( kl.DatabaseName, KnowledgeDatabaseType.Library );
			if ( m_progressState != null )
				m_progressState.IncrementAndNotify();
        }

		/// <summary>
		/// One progress step per vault; the database must already be restored, because
		/// UpdateVaultSite reads it.
		/// </summary>
		public virtual void RestoreKnowledgeVaultFileStore(BackupSource source)
		{
			foreach (KnowledgeVault kv in source.VaultCollection)
			{
				if (kv.NTFSRoot == null || kv.NTFSRoot.Length == 0)
				{
					if (m_progressState != null)
						m_progressState.IncrementAndNotify();
					// Only this vault is skipped; later vaults are still processed.
					continue;
				}

				// With no destination override, the store goes back to its original root;
				// otherwise it goes to <destination>\<DatabaseName>.
				string newFilestoreLocation = m_destinationFilestoreFolder == null ? kv.NTFSRoot : Path.Combine(m_destinationFilestoreFolder, kv.DatabaseName);

				// The target must be empty, so an existing store is never overwritten.
				CD.Validation.CheckFilestorePath(newFilestoreLocation, CD.Validation.FilestoreChecks.ValidateEmptiness);

				//
				// Create new filestore location
				//
				DirectoryInfo destinationDir = Directory.CreateDirectory(newFilestoreLocation);
				// Recorded before copying, so a rollback can delete a partly copied store.
				source.SetActualFilestore(kv, destinationDir.FullName);

				DirectoryInfo sourceDir = new DirectoryInfo(Path.Combine(source.FilestoreLocation.FullName, kv.DatabaseName));
				if (sourceDir.Exists == true)
				{
					// Copying into a subfolder of the source would recurse into its own output.
					if (IOUtil.IsDestDirASubOfSourceDir(sourceDir, destinationDir))
						throw new CoreException(CoreErrCodes.IllegalPath);

					//
					// copy the entire file store directory over to allow the
					// user to restore in-place
					//
                    IOUtil.CopyDirectory(sourceDir, destinationDir);
					// Files copied from backup media can keep the read-only flag.
					IOUtil.ResetReadOnlyBits(destinationDir);
				}

				//
				// Reset file-store database
				//
				UpdateVaultSite(kv, source.ActualFilestore(kv));

				if (m_progressState != null)
					m_progressState.IncrementAndNotify();
			}
		}

        // This file (FilterConfig.xml) is opened via the web services, so it is copied into the
        // web services directory. While copying, the current user is given transient access to
        // that directory, which is relaxed back afterwards.
        public void RestoreLegacyData(BackupSource source)
        {
            // An empty result means no web services directory was found, and this step is skipped.
            string targetFolder = Utilities.FindWebServicesDirectory();
            
            if( targetFolder.Length > 0 )
            {
                try
                {
                    const string c_fileName = "FilterConfig.xml";
                    string backupFilterFileName = Path.Combine(source.RootLocation.FullName, c_fileName);
                    
                    if( File.Exists(backupFilterFileName) )
                    {
                        // Access is granted only for the duration of the copy and is undone on
                        // dispose.
                        using (SecurityUtil.TransientPathPermission everyone =
                            SecurityUtil.TransientPathPermission.AllowCurrentUser
                                (targetFolder,
                                FileSystemRights.ReadAndExecute | FileSystemRights.Write |
                                FileSystemRights.DeleteSubdirectoriesAndFiles | FileSystemRights.Synchronize))
                        {
                            File.Copy
                                (backupFilterFileName,
                                Path.Combine(targetFolder, c_fileName), true);
                        }
                    }
                }
                catch( System.Exception )
                {
                    // This is not a fatal error
                }
            }
        }

		/// <summary>
		/// Each drop is tried on its own, so one failure does not stop the rest. File stores are
		/// removed only where SetActualFilestore was recorded.
		/// </summary>
		public virtual void RollbackRestore(BackupSource source)
		{
			// There are cases where _mdproperties does not exist in the middle of a corrupted
			// restore. There could also be other instances. 
			// Adding a check here to validate the system database before roll back
			if (!KM.DoesDbExist(DatabaseConfiguration.Instance().SystemDatabase.Name))
			{
				// Without the system database there is nothing to roll back against, so nothing is
				// dropped.
				return;
			}

			//
			// All databases that were created are deleted
			//
			foreach (KnowledgeVault kv in source.VaultCollection)
			{
				try
				{
					KM.DropDatabase(kv.DatabaseName);
				}
				catch (Exception e) { }

				try
				{
					string fileStorePath = source.ActualFilestore(kv);
					if ( fileStorePath != null && fileStorePath.Length > 0 )
					{
						DirectoryInfo di = new DirectoryInfo( fileStorePath );
						if ( di.Exists )
							di.Delete( true );
					}
				}
				catch (Exception e) { }
			}


			foreach (KnowledgeLibrary kl in source.LibraryCollection)
			{
				try
				{
					KM.DropDatabase(kl.DatabaseName);
				}
				catch (Exception e) { }
			}

			try
			{
				// The system database is dropped last.
				KM.DropDatabase(DatabaseConfiguration.Instance().SystemDatabase.Name);
			}
			catch (Exception e) { }
		}

		/// <summary>
		/// Returns the sources to restore after the first one, in order. Each is meant to be a
		/// delta on the one before it.
		/// </summary>
		public virtual List<BackupSource> GetAdditionalBackupSources(BackupSource source)
		{
			return new List<BackupSource>();
		}

		/// <summary>
		/// Any existing database with this name is dropped first, so the restore always lands on a
		/// fresh database.
		/// </summary>
		protected void RestoreDatabase(string databaseName, string backupLocation, bool isMaster)
		{
			//
			// New load creates a default database first
			// so
			// drop it (irrespective of whether we are restoring a master or a vault that destroys a vault
			// without master)
			//
			if ( KM.DoesDbExist( databaseName ) )
				KM.DropDatabase( databaseName );

			DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();

			// If the remote database flag is set, then we need to copy the backup to the transfer
			// location so that the database can see it.
			if (dbConfig.RemoteServer.Enabled)
			{
				// The remote server reads the backup from the transfer share; the temporary folder
				// is removed on dispose after RestoreDB.
				using (IOUtil.TransientFolder remoteBackup = new IOUtil.TransientFolder(new DirectoryInfo(dbConfig.RemoteServer.TransferLocation)))
				{
					// Copy the backup file.
					FileInfo copiedBackup = new FileInfo(backupLocation);
					// The copy overwrites any file of the same name left in the transfer folder.
					FileInfo remoteRestoreData = copiedBackup.CopyTo(Path.Combine(remoteBackup.FullName, copiedBackup.Name), true);

					KM.RestoreDB( databaseName, remoteRestoreData.FullName, m_destinationDatabaseFolder, isMaster );
				}
			}
			else
			{
				KM.RestoreDB( databaseName, backupLocation, m_destinationDatabaseFolder, isMaster );
			}
		}

		protected static void CheckSupportedProduct( string databaseName, KnowledgeDatabaseType databaseType )
		{
			// Reads the products recorded in the restored database itself.
			ArrayList products = CD.LegacyDatabases.GetProducts( databaseName, databaseType );
			if ( ! CD.ProductFactory.IsSupported( products ) )
				throw new CoreException( CoreErrCodes.UnsupportedProduct );
		}


		/// <summary>
		/// Sets this site's file-store path for the vault and enables it. Throws if the master has
		/// no site entry for the vault.
		/// </summary>
		protected void UpdateVaultSite(KnowledgeVault vault, string fsPath)
		{
			VaultSite vs = CD.Sites.GetVaultSiteByName(CD.Sites.GetSiteName(), vault.DatabaseName);
			if (vs == null)
				throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);

			//
			// Do not alter extracted vault
			//
            string _vaultIdStr;
            using (AdhocTransaction txn = new AdhocTransaction(TransactionReqs.RequiresNone, vault.DatabaseName))
            {
                // An existing _VaultId is kept, so a vault extracted elsewhere keeps its identity.
                _vaultIdStr = CD.LegacyVersions.GetOptionValue("_VaultId");
                if (_vaultIdStr == null)
                    CD.LegacyVersions.SetOptionValue("_VaultId", vs.VaultGuid.ToString());
            }

			//
			// kill off all _v_itersite's
			//
			CD.LegacyDatabases.DeleteItersites(vs.DatabaseName);

			//
			//	delete any previous v12 vaultsite entries.
			//
			CD.Sites.DisableVaultSites(vs.VaultGuid);

			//
			//	add in the updated entry.
			//
			CD.Sites.SetVaultSite( CD.Sites.GetSiteName(), vs.VaultGuid, fsPath, CD.VaultSiteOptions.Enable | CD.VaultSiteOptions.Validate );
		}
	}
}
