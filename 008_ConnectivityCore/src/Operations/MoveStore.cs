using System;
using System.IO;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Database;
using Connectivity.Core.Util;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;

namespace Connectivity.Core.Operations
{
	/// <summary>
	/// moves a resourcecontext store layout to a different root
	/// </summary>
	public class MoveStore
	{
		private ProgressState progressState = null;
        private KnowledgeVault Vault;
		private string NewLocation;
		private IndexingControl.Status IndexStatus;

		/// <summary>
		/// ctor
		/// </summary>
        public MoveStore(KnowledgeVault vault, string location)
		{
			Vault = vault;
			NewLocation = location;
			if (NewLocation == null || NewLocation.Length == 0)
			{
				// An empty or null location is rejected before any status reads or file system
				// changes take place.
				throw new CoreException(CoreErrCodes.IllegalPath, new Exception(NewLocation));
			}

			// remember current indexing status
			IndexStatus = IndexingControl.GetCurrentStatus(vault);

			// Ensure the destination path is in a good state
            Connectivity.Core.DataAccess.Validation.CheckFilestorePath(NewLocation,
                Connectivity.Core.DataAccess.Validation.FilestoreChecks.ValidateAvailability
                | Connectivity.Core.DataAccess.Validation.FilestoreChecks.ValidateRooting
                | Connectivity.Core.DataAccess.Validation.FilestoreChecks.ValidateEmptiness);

			// Ensure both paths have localsystem full control
			SecurityUtil.EnsureFilestorePermissions(vault.NTFSRoot, SecurityUtil.EnsureOptions.EnsurePermissionsSet);
			SecurityUtil.EnsureFilestorePermissions(NewLocation,
				SecurityUtil.EnsureOptions.EnsureFolderExists
				| SecurityUtil.EnsureOptions.EnsurePermissionsSet);

            // Ensure that the Vault's ResourceStore will not be moved into 
            // itself (eg. if the destination Directory is an immediate descendant of 
            // the source Directory).

            DirectoryInfo destDir = new DirectoryInfo(NewLocation);

            // This compares the destination's parent with the source root, rejecting destinations
            // that would place the copy inside the store being moved.
            if (IOUtil.IsDestDirASubOfSourceDir(new DirectoryInfo(vault.NTFSRoot),
                                                destDir.Parent))
            {
                 // Abort.
                 throw new CoreException(CoreErrCodes.IllegalPath);
            }
		}

		/// <summary>
		/// sets the progress state
		/// </summary>
		/// <param name="progressstate"></param>
		public void SetProgressListener(ProgressState progressstate)
		{
			progressState = progressstate;

			// set the progress counter / total
			int objectCount = ResourceStore.GetTotalFileStoreObjectCount(Vault.NTFSRoot);

			if (progressState != null)
			{
				// Each step advances progress once, so the total is 3 + 2 × objectCount. For
				// example, 10 files adds 23.
				progressState.Total = progressState.Total
										+ 1	// stop indexing
										+ objectCount // copy the files
										+ 1	// update kv obj (best guess)
										+ objectCount // del the source store
										+ 1;	// restart indexing
			}
		}

		/// <summary>
		/// stops the indexing
		/// </summary>
		private void StopIndexing()
		{
			// make sure that indexing is stopped
			if (IndexStatus != IndexingControl.Status.None)
			{
				// Indexing is stopped so that files do not change while they are being copied.
				IndexingControl s = new IndexingControl(Vault, IndexingControl.Status.None);
				s.Execute();
			}

			if (progressState != null)
			{
				progressState.IncrementAndNotify();
			}
		}

		/// <summary>
		/// restarts indexing
		/// </summary>
		private void RestartIndexing()
		{
			// set index status back to what it was
			if (IndexStatus == IndexingControl.Status.Enabled)
			{
				IndexingControl s = new IndexingControl(Vault, IndexingControl.Status.Enabled);
				s.Execute();
			}

			if (progressState != null)
			{
				progressState.IncrementAndNotify();
			}
		}

		/// <summary>
		/// moves the store to the new location
		/// returns the updated knowledge vault
		/// </summary>
        public KnowledgeVault Execute()
		{
            DirectoryInfo currentStore = new DirectoryInfo(Vault.NTFSRoot);
			DirectoryInfo newStore = new DirectoryInfo(NewLocation);

			// stop indexing
			StopIndexing();

			// relocate the store
			try
			{
				RelocateResourcestore(currentStore, newStore);
			}
			finally
			{
				// restart indexing, also when the move failed and was rolled back
				try
				{
					// Failures are swallowed: after a move the vault already points at the new
					// store and the move has succeeded; after a failed move its error is passed on.
					RestartIndexing();
				}
				catch
				{
					// ignore
				}
			}

			// delete the old files store
			try
			{
				if (currentStore.Exists == true)
				{
					// The old store is deleted only after the vault record points at the new
					// location.
					ResourceStore.DeleteFileStore(currentStore, 0, progressState);
				}
			}
			catch
			{
				// ignore
			}

            return Vault;
		}

        /// <summary>
        /// Rebuild the store in the new location
        /// </summary>
        private void RelocateResourcestore(DirectoryInfo sourceDir, DirectoryInfo destDir)
        {

            // The database stays locked throughout the copy and record update so the store cannot
            // change while it is moved.
            using (DatabaseLocking.DatabaseLock dblock = DatabaseLocking.LockDatabaseLocal(Vault.DatabaseName))
            {
                try
                {
                    // copy over the files if they really exist
                    if (sourceDir.Exists)
                    {
                        ResourceStore.CopyFileStore(sourceDir, destDir, 0, progressState);
                    }


                    // update the knowledgevault with the new name
                    using (Transaction trans = new Transaction(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem))
                    {
                        // If the transaction does not complete, the new location is not committed
                        // and the partial copy is removed below.
                        Sites.SetVaultSite(Sites.GetSiteName(), Vault.VaultGuid, NewLocation, VaultSiteOptions.Enable);
                        if (progressState != null)
                        {
                            progressState.IncrementAndNotify();
                        }

                        // Vault is reloaded so that NTFSRoot and the returned object reflect the
                        // new location.
                        Vault = KnowledgeVaults.GetKnowledgeVault(Vault.Id);
                        trans.SetComplete();
                    }
                }
                catch (Exception)
                {
                    try
                    {

                        // delete the store
                        if (destDir.Exists)
                        {
                            // Only the destination is deleted on failure; the source store stays
                            // untouched, so the vault still has its files.
                            destDir.Delete(true);
                        }
                    }
                    catch
                    {
                        // ignore it
                    }

                    throw;
                }
            }
        }
	}
}
