using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	/// <summary>
	/// Restores the full backup's file store, then replays each incremental package's file changes
	/// on top of it, oldest first.
	/// </summary>
	public class FullIncrementalRestore : Restore
	{
		#region Constructors
		public FullIncrementalRestore(BackupSource source, string destinationDbFolder, string destinationFsFolder)
			: base(source)
		{
			// if the setting is off, we don't want to let this operation proceed
			using (Connectivity.Core.Database.Transaction tx = new Connectivity.Core.Database.Transaction(Connectivity.Core.Objects.TransactionReqs.RequiresNone, Connectivity.Core.Objects.DatabaseReqs.RequiresSystem))
			{
				// The setting is read under a system-database transaction. When it is off,
				// construction throws, so no restore object is ever created.
				if (!DataAccess.KnowledgeMasters.IncrementalBackupRestore.Enabled)
					throw new CoreException(CoreErrCodes.IncrementTurnedOff);
			}

			// set up the destination folders
			SetDestinationFolders(destinationDbFolder, destinationFsFolder);
		}
		#endregion Constructors

		#region Base class virtual override methods
		public override List<BackupSource> GetAdditionalBackupSources(BackupSource source)
		{
			List<BackupSource> backupSourceCollection = new List<BackupSource>();

			#region Find all other backup packages
			// populate log files for package differentials
			DirectoryInfo parentDir = source.RootLocation.Parent;
			string sourceFullName = source.RootLocation.FullName;
			// if the backup was originally a compressed source, the root location may not be accurate, use the compressed folder instead
			if (source.CompressedFolder != null)
			{
				parentDir = source.CompressedFolder.Directory;
				sourceFullName = source.CompressedFolder.FullName;
			}
			// Keyed by PostBackupStateID. It holds packages read before their place in the chain
			// was reached, so a later package can link to them through its pre-state id.
			Hashtable postStateTable = new Hashtable();
			// The chain is walked backward. A package is next when its post-state id equals this
			// value.
			Guid? currentStateId = source.PreBackupStateID;
			bool isComplete = false;
			foreach(DirectoryInfo current in parentDir.GetDirectories())
			{
				// skip the source directory
				if (sourceFullName.Equals(current.FullName))
					continue;
				backupSourceCollection.AddRange(CheckBackupPackage(current.FullName, postStateTable, ref currentStateId, ref isComplete));
			}
			// Loose files are scanned only when the folders did not already close the chain.
			if (!isComplete)
			{
				foreach (FileInfo current in parentDir.GetFiles())
				{
					// skip the source package
					if (sourceFullName.Equals(current.FullName))
						continue;
					backupSourceCollection.AddRange(CheckBackupPackage(current.FullName, postStateTable, ref currentStateId, ref isComplete));
				}
			}

			if (!isComplete)
				throw new CoreException(CoreErrCodes.MissingBackupPackages);		// can't find the completion record, bail

			// return all the package data back, in chain order (from the latest back to the full backup)
			return backupSourceCollection;
			#endregion Find all other backup packages
		}

		/// <summary>
		/// Adds the matching package and any already-seen packages it links to, moving
		/// currentStateId to each one's pre-state id. isComplete is set once that id becomes null.
		/// After that, or when currentStateId is null, every call returns an empty list.
		/// </summary>
		private List<BackupSource> CheckBackupPackage(string packagePath, Hashtable postStateTable, ref Guid? currentStateId, ref bool isComplete)
		{
			List<BackupSource> backupSourceCollection = new List<BackupSource>();
			// if we've already been completed, exit
			if (!currentStateId.HasValue || isComplete)
				return backupSourceCollection;

			// try to open the package
			try
			{
				// first, open the BackupContents to see if this package is valid for the chain
				BackupContents contents = new BackupContents();
				Util.DataFile.BackupContents.Open(packagePath, contents);
				// skip if the package is a full package (ie. both id's are null) or
				// if the post->pre match doesn't match
				if (currentStateId != contents.PostBackupStateID)
				{
					// Packages with no post-state id are never indexed, so they can only enter the
					// chain by matching directly.
					if (contents.PostBackupStateID != null)
						postStateTable.Add(contents.PostBackupStateID, contents);
					return backupSourceCollection;
				}

				// keep going until we find the full
				do
				{
					// open the package and add it to our backup sources
					BackupSource fullBackupPackage = new BackupSource(contents.FullPath);
					backupSourceCollection.Add(fullBackupPackage);
				
					// track the current state id for our matching purposes
					currentStateId = contents.PreBackupStateID;

					// open the next diff package in reverse chain order
					contents = postStateTable[currentStateId ?? Guid.Empty] as BackupContents;
				}
				while (contents != null && currentStateId != null);

				// if our id is null, it's either the completed or the full backup, either way we are done
				if (currentStateId == null)
					isComplete = true;
			}
			catch (Exception ex)
			{
				// Only CoreException escapes. Any other failure, such as an unreadable package or
				// a post-state id already in the table, skips this package and keeps whatever was
				// already added.
				if (ex is CoreException)
					throw;
			}

			return backupSourceCollection;
		}

		public override void RestoreKnowledgeVaultFileStore(BackupSource source)
		{
			// retrieve the full backup package
			BackupSource bottomSource = m_backupSources[m_backupSources.Count - 1];
			// The last entry is taken as the full backup. The entries before it are replayed from
			// the end toward index 0.
			base.RestoreKnowledgeVaultFileStore(bottomSource);

			// now run through each one from the base of the restore chain, restoring the vaults
			for (int i = m_backupSources.Count - 2; i >= 0; i--)
			{
				BackupSource restoreSource = m_backupSources[i];
				RestoreFilesFromIncremental(restoreSource);
			}
		}

		private void RestoreFilesFromIncremental(BackupSource source)
		{
			// retrieve the resource logs
			Hashtable sourceLogTable = RestoreUtil.DeserializeResourceChangeLog(source.RootLocation.FullName);
			// Without a change log, this package changes no files and reports no progress for its
			// vaults.
			if (sourceLogTable == null)
				return;

			// go through all the source vaults running the incremental logs
			foreach (KnowledgeVault kVault in source.VaultCollection)
			{
				// obtain the actual filestore from the base backup package
				string actualFilestore = GetVaultActualFilestore(kVault.DatabaseName);
				// Vaults missing from the full backup, or with no NTFS root, get no file changes
				// but still count toward progress.
				if (actualFilestore != null && actualFilestore.Length > 0 && kVault.NTFSRoot != null && kVault.NTFSRoot.Length > 0)
				{
					DirectoryInfo ntfsSource = new DirectoryInfo(actualFilestore);
					DirectoryInfo fsSource = new DirectoryInfo(Path.Combine(source.FilestoreLocation.FullName, kVault.DatabaseName));
					// catch empty backup packages
					if (fsSource.Exists)
					{
						// make sure we are not copying into our own source
						if (IOUtil.IsDestDirASubOfSourceDir(fsSource, ntfsSource))
							throw new CoreException(CoreErrCodes.IllegalPath);

						// copy the files...
						RestoreUtil.CopyAndDeleteFiles(kVault.DatabaseName, fsSource, ntfsSource, sourceLogTable);
						// ... and fix permissions on the actual location for purge
						IOUtil.ResetReadOnlyBits(ntfsSource);
					}
				}

				// update progress status
				if (m_progressState != null)
					m_progressState.IncrementAndNotify();
			}
		}

		/// <summary>
		/// Matches DatabaseName exactly (case-sensitive) against the full backup's vaults and
		/// returns null when none matches.
		/// </summary>
		private string GetVaultActualFilestore(string vaultName)
		{
			BackupSource fullSource = m_backupSources[m_backupSources.Count - 1];
			foreach(KnowledgeVault kVault in fullSource.VaultCollection)
			{
				if (kVault.DatabaseName == vaultName)
					return fullSource.ActualFilestore(kVault);
			}
			return null;
		}
		#endregion Base class virtual override methods
	}
}
