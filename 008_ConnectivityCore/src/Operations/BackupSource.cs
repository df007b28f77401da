using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Core.Security;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;

namespace Connectivity.Core.Operations
{
	/// <summary>
	/// The source of a backup (folder or compressed file) of the KM databases and the Knowledge Vaults
	/// </summary>
	public class BackupSource
	{
		/// <summary>
		/// Nested Class which represents the backup data repository
		/// </summary>
		internal class DataRepository
		{
			/// <summary>
			/// An existing folder is used in place; any other path is treated as an archive and
			/// unpacked into a new temp folder.
			/// </summary>
			public DataRepository(string path)
			{
				// i.e. it's a folder
				if (Directory.Exists(path))
				{
					backupFolder = new DirectoryInfo(path);
				}
					// it's a compressed file
				else
				{
					backupFolder = ExtractData(path);
                    // Set only for an archive; for a folder source CompressedFolder stays null.
                    compressedFolder = new FileInfo(path);
				}
			}
			/// <summary>
			/// Deletes only a folder this object extracted itself, never a folder the caller
			/// supplied. The finalizer runs at no set time, so the temp folder can outlive its use.
			/// </summary>
			~DataRepository()
			{
				if (extracted)
				{
					if (backupFolder.Exists)
						backupFolder.Delete(true);
				}
			}
			public DirectoryInfo BackupFolder { get { return backupFolder; } }
            public FileInfo CompressedFolder { get { return compressedFolder; } }
			public bool Extracted { get { return extracted; } }

			private DirectoryInfo ExtractData(string path)
			{
				FileInfo zipFileToExtract = new FileInfo(path);
				if (!zipFileToExtract.Exists)
					throw new CoreException(CoreErrCodes.IllegalPath, new Exception(path));
				
				// A new GUID gives each extraction its own folder, so two restores never share
				// one.
				DirectoryInfo extractedFolder = SecurityUtil.CreateTempfolder(Guid.NewGuid().ToString());
                ZipUtils.UnzipContents(zipFileToExtract, extractedFolder);
				// Set only after unzipping succeeds, so a failed extract is never cleaned up by
				// the finalizer.
				extracted = true;
				return extractedFolder;
			}

			DirectoryInfo backupFolder;
            FileInfo compressedFolder;
			bool extracted = false;

		}

		public BackupSource(string backuppath)
		{
			// An empty path is rejected here, before Directory.Exists can treat it as a folder.
			if (backuppath == null || backuppath.Length == 0)
				throw new CoreException(CoreErrCodes.IllegalPath, new Exception(backuppath));
			
			repository = new DataRepository(backuppath);
            
            // A backup must have a Databases subfolder; FileStores is checked just below.
            databaseLocation = new DirectoryInfo(Path.Combine(repository.BackupFolder.FullName, "Databases"));
			filestoreLocation = new DirectoryInfo(Path.Combine(repository.BackupFolder.FullName, "FileStores"));

			if (!databaseLocation.Exists)
				throw new CoreException(CoreErrCodes.InvalidBackupDirectory, new Exception(databaseLocation.FullName));
			
			// A missing FileStores folder is allowed only for an extracted archive, where file
			// stores may be absent.
			if ( (!filestoreLocation.Exists) && (!repository.Extracted))
				throw new CoreException(CoreErrCodes.InvalidBackupDirectory, new Exception(filestoreLocation.FullName));
			
			// load backup contents file
            Connectivity.Core.Util.DataFile.BackupContents.Open(backuppath, m_contents);

			// Built to the newest vault master schema version, so opening fails early when the
			// backup cannot be migrated to it.
			Connectivity.Core.Objects.VaultVersion latestVaultVersion = Connectivity.Core.DataAccess.LegacyVersions.GetLatestSchemaVersion(
				KnowledgeDatabaseType.KnowledgeVaultMaster);
			Connectivity.Core.Objects.VaultVersion backupVaultVersion = m_contents.Version;

			if (! MigrationFactory.IsThereAMigrationPath(
				backupVaultVersion,latestVaultVersion, KnowledgeDatabaseType.KnowledgeVaultMaster))
			{
				throw new CoreException(CoreErrCodes.MigrationPathNotFound,
					new string[]{backupVaultVersion.ToString()});
			}
		}

	    public Guid? PostBackupStateID
	    {
            get { return m_contents.PostBackupStateID; }
	    }
        public Guid? PreBackupStateID
        {
            get { return m_contents.PreBackupStateID; }
        }
        public bool IsFullBackup
        {
            // A backup with no pre-backup state ID is a full backup; any value marks an
            // incremental.
            get { return (! m_contents.PreBackupStateID.HasValue); }
        }
        public string LastRestoredBackupDateTime
        {
            get { return m_contents.BackupDate; }
        }
		public string VaultMasterName { get { return m_contents.KnowledgeVaultMasterName; } }


		/// <summary>
		/// Root Location of the Backup folder/compressed file
		/// </summary>
		public DirectoryInfo RootLocation { get { return repository.BackupFolder; } }
		/// <summary>
		/// Location of the KVM/KV databases
		/// </summary>
		/// <value>The Database location</value>
		public DirectoryInfo DatabaseLocation { get { return databaseLocation; } }
		/// <summary>
		/// Location of the KVM filestore
		/// </summary>
		/// <value>The filestore location</value>
		public DirectoryInfo FilestoreLocation { get { return filestoreLocation; } }
        /// <summary>
        /// Location of the Compressed Backup Location
        /// </summary>
        /// <value>The compressed file</value>
	    public FileInfo CompressedFolder { get { return repository.CompressedFolder; } }

		/// <summary>
		/// Vault Collection
		/// Vaults belonging to the KVM
		/// </summary>
		/// <value>The collection of Vaults belonging to the vault master from the backup</value>
		public List<KnowledgeVault> VaultCollection { get { return m_contents.KnowledgeVaults; } }
		/// <summary>
		/// Library Collection
		/// Libraries within the Vaults within the KVM
		/// </summary>
		/// <value>The collection of Libraries within the vault master from the backup</value>
		public List<KnowledgeLibrary> LibraryCollection { get { return m_contents.KnowledgeLibraries; } }

		public string ActualFilestore(KnowledgeVault kv)
		{
			// Returns null when nothing was set for this vault. Keys are database names, so two
			// vaults with the same database name share one entry.
			return actualFilestores[kv.DatabaseName] as string;
		}
		public void SetActualFilestore(KnowledgeVault kv, string path)
		{
			// Replaces an existing entry instead of adding again, since Hashtable.Add throws on a
			// duplicate key.
			if (actualFilestores.Contains(kv.DatabaseName))
			{
				actualFilestores[kv.DatabaseName] = path;
				return;
			}
			actualFilestores.Add(kv.DatabaseName, path);
		}

		private DataRepository repository;
		private DirectoryInfo databaseLocation;
		private DirectoryInfo filestoreLocation;
	
		private Connectivity.Core.Objects.BackupContents m_contents = new Connectivity.Core.Objects.BackupContents();
		private Hashtable actualFilestores = new Hashtable();
	}
}
