using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Operations;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using static Connectivity.Core.Util.IOUtil;
using Connectivity.Core.Database;

namespace Connectivity.Core.Operations
{
	/// <summary>
	/// Restore Utility functions
	/// </summary>
	public class RestoreUtil
	{
		public static void CheckDBBackup(BackupSource source)
		{
			// The database backup file is expected at Databases/<VaultMasterName>_dbbak.
			string fileName = Path.Combine(source.DatabaseLocation.ToString(),
				source.VaultMasterName + "_dbbak");
			FileInfo backupFile = new FileInfo(fileName);

		    DatabaseConfiguration configFile = DatabaseConfiguration.Instance();

            if (configFile.RemoteServer.Enabled)
		    {
                // With a remote server, the file is copied to its transfer location so the server
                // can read it; the temporary folder is removed when the using block ends.
                using (TransientFolder folder = new TransientFolder(new DirectoryInfo(configFile.RemoteServer.TransferLocation)))
                {
                    FileInfo copyBackupFile = backupFile.CopyTo(Path.Combine(folder.FullName, backupFile.Name), true);
                    // do this just to check whether its a valid backup
                    KnowledgeMasters.RestoreCheck(copyBackupFile.FullName);
                }
		    }
		    else
		    {
		        // do this just to check whether its a valid backup
		        KnowledgeMasters.RestoreCheck(backupFile.FullName);
		    }
		}

		/// <summary>
		/// Validate destination folders for attached KVs can be empty
		/// </summary>
		/// <param name="source">BackupSource that has the KV list</param>
		/// <param name="destinationFolder">destinationFolder for all (non-attached) KV filestores</param>
		/// <param name="attachedKnowledgeVaults">List of KVs being attached</param>
		/// <remarks>If in case a filestore path has already been allocated for an attached
		/// KV then the filestore path will not be validated during restore</remarks>
		public static void ValidateEmptyFileStorePaths(
			BackupSource source, string destinationFolder, ArrayList attachedKnowledgeVaults)
		{
			// those checks aren't required for KV filestore paths specified in the attachKVarray
			KnowledgeVault[] attachedKVs = attachedKnowledgeVaults.ToArray(typeof(KnowledgeVault)) as KnowledgeVault[];
			List<KnowledgeVault> attachedKVList = new List<KnowledgeVault>(attachedKVs);

			foreach (KnowledgeVault kv in source.VaultCollection)
			{
				// Without a destination folder each vault keeps its own NTFS root; with one, it
				// goes to <destination>\<DatabaseName>.
				string folder = kv.NTFSRoot;
				if ((destinationFolder != null) && (destinationFolder.Trim().Length > 0))
				{
					folder = Path.Combine(destinationFolder, kv.DatabaseName);
				}
				if (attachedKVList.Find( 
					delegate(KnowledgeVault attachedKV)
					{
						// Paths are compared case-insensitively as plain strings, so the same
						// folder written two ways is not seen as attached.
						return (String.Compare(attachedKV.NTFSRoot, folder, true) == 0);
					}) == null)
				{
					// this KV is NOT being attached - we need to check the filestore path!!
					Validation.CheckFilestorePath(folder, Validation.FilestoreChecks.ValidateEmptiness);
				}
			}
		}
		/// <summary>
		/// Validate destination folders for ALL KV filestores can be empty
		/// </summary>
		/// <param name="source">BackupSource that has the KV list</param>
		/// <param name="destinationFolder">destinationFolder for all (non-attached) KV filestores</param>
		/// <remarks>If you're attaching KVs then call the 3-parameter version of this method!!</remarks>
		public static void ValidateEmptyFileStorePaths(
			BackupSource source, string destinationFolder)
		{
			ValidateEmptyFileStorePaths(source, destinationFolder, new ArrayList());
		}

		public static Hashtable DeserializeResourceChangeLog(string backuppath)
		{
			// load resource changelog file
            Connectivity.Core.Objects.ResourceChangeLogs arrayOfLogs = new Connectivity.Core.Objects.ResourceChangeLogs();
			Connectivity.Core.Util.DataFile.ResourceChangeLog.Open(backuppath, arrayOfLogs);

			Hashtable arr = new Hashtable();

			if (arrayOfLogs.ResourceChangeLogArray != null)
			{
				foreach (Connectivity.Core.Objects.ResourceChangeLog log  in arrayOfLogs.ResourceChangeLogArray)
				{
					// Hashtable.Add throws if two logs share a vault name.
					arr.Add(log.VaultName, log.ChangeArray);
				}
			}
			return arr;
		}
        /// <summary>
        /// Copies updated files from the source folder to the destination folder and deletes files from destination folder
        /// </summary>
        /// <param name="vaultName">Name of the Knowledge Vault</param>
        /// <param name="sourceDir">Source Folder</param>
        /// <param name="destDir">Destination Folder</param>
        /// <param name="resourceChangeLogTable">hashtable of files with the corresponding action to be performed</param>
		public static void CopyAndDeleteFiles(string vaultName, DirectoryInfo sourceDir,
			DirectoryInfo destDir, Hashtable resourceChangeLogTable)
		{
            // If resourceChangeLogTable is null, this represents single transaction oriented incremental restore
			if (resourceChangeLogTable == null)
				return;
            
			// Vaults with no entry return null here and are skipped.
			ResourceChange[] changes = resourceChangeLogTable[vaultName] as ResourceChange[];

            // If change is null, this represents restore on data changes during increment
            if (changes == null)
            {                
                return;
            }
			foreach(ResourceChange change in changes)
			{
				FileInfo restoreFile =  new FileInfo(Path.Combine(sourceDir.FullName, change.FilePath));
				FileInfo destFile =  new FileInfo(Path.Combine(destDir.FullName, change.FilePath));

				// Each change path must resolve inside both roots, so a path with ".." cannot read
				// or write outside them.
				if (!IsWithinFolder(sourceDir, restoreFile) || !IsWithinFolder(destDir, destFile))
					throw new CoreException(CoreErrCodes.IllegalPath, new Exception(change.FilePath));
				
				// Only C and U copy a file; any other action deletes the destination file if it
				// exists.
				if (change.Action.Trim() == ResourceAction.C.ToString() ||
					change.Action.Trim() == ResourceAction.U.ToString() )
				{
					if (!restoreFile.Exists)
						throw new CoreException(CoreErrCodes.FileDoesNotExist, new string[]{restoreFile.FullName});
					
					// create dir if required
					if (! Directory.Exists(destFile.DirectoryName))
						Directory.CreateDirectory(destFile.DirectoryName);
					
					// Overwrites an existing destination file.
					File.Copy(restoreFile.FullName, destFile.FullName, true);
				}
				else if (destFile.Exists)
					File.Delete(destFile.FullName);
			}
		}

		private static bool IsWithinFolder(DirectoryInfo folder, FileInfo file)
		{
			// A trailing separator is added so a sibling like "store2" does not match the root
			// "store".
			string root = folder.FullName.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
				+ Path.DirectorySeparatorChar;
			return file.FullName.StartsWith(root, StringComparison.OrdinalIgnoreCase);
		}
		/// <summary>
		/// Validates whether the backup can be used for incremental restore in the given environment
		/// </summary>
		/// <param name="source">backupsource that has the pre and post backup state ids</param>
		/// <remarks>
		/// logic defining incremental restore eligibility:
		/// is the user modifyied? 
		/// are the workspace admin's modified? 
		/// is the backup's prebackup stateid same as current state id?
		/// </remarks>
		/// <returns>true if the incremental restore is possible</returns>
		public static bool EnsureIncrementalIsRestoreable(BackupSource source)
		{
            // Admin changes are checked before user changes, so when both apply the admin error is
            // the one reported.
            BackupRestoreInfo info = KnowledgeMasters.GetBackupRestoreInfo();

			if (info.IsAdminMadeChanges)
			{
				throw new CoreException(CoreErrCodes.IncRestoreInEligibleForAdminDataDirty,
					new string[]{info.IncrementalRestoreRestriction});
			}
			if (info.IsUserMadeChanges)
			{
				throw new CoreException(CoreErrCodes.IncRestoreInEligibleForUserDataDirty,
					new string[]{info.VaultName, info.IncrementalRestoreRestriction});
			}
			// now ensure that its an incremental correspondence
			string stateid = MetadataState.Instance.StateID;
			// With no current state ID, Guid.Empty is compared. It never equals a full backup's
			// null pre-backup ID, so that case throws.
			Guid currentStateId = (stateid.Length > 0) ?  new Guid(stateid) : Guid.Empty;
			if (! currentStateId.Equals(source.PreBackupStateID))
			{
				// was there a previous incremental restore (to make this one invalid)
				string lastRestoredBackup = KnowledgeMasters.GetKnowledgeOption("LastRestoredBackupDateTime");
				
				// If no backup has been restored yet, the state is treated as a bad state ID.
				// Otherwise this backup is the wrong increment, and the last restore date is
				// reported.
				if (lastRestoredBackup == null || lastRestoredBackup.Length == 0)
				{
					throw new CoreException(CoreErrCodes.IncRestoreInEligibleForBadStateId);
				}
				throw new CoreException(CoreErrCodes.IncRestoreInEligibleForWrongIncrement,
					new string[]{lastRestoredBackup});
			}		
			return true;
		}
	}
}
