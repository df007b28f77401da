/*
 * Deletes a vault: stops pending indexing, lets the base class remove it from the knowledge master
 * and drop its database, then deletes its NTFS file store, reporting progress along the way.
 */
using System.Diagnostics;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	public class DeleteVault : DeleteBase
	{
		private IndexingControl indexingControl;

		public DeleteVault(KnowledgeDatabase vault) : base(vault)
		{
			// Any failure here is swallowed and leaves indexingControl null, so Execute skips
			// stopping indexing.
			try
			{
				if (KnowledgeMasters.DoesDbExist(knowledgeDatabase.DatabaseName))
				{
					indexingControl = new IndexingControl(vault as KnowledgeVault, IndexingControl.Status.None);
				}
			}
			catch {}
		}

		protected override void RemoveFromKnowledgeMaster(KnowledgeDatabase knowledgedb)
		{
			KnowledgeVaults.RemoveFromKnowledgeMaster(knowledgedb as KnowledgeVault);
		}

		public override void SetProgressListener(ProgressState state)
		{
			base.SetProgressListener(state);
			KnowledgeVault vault = knowledgeDatabase as KnowledgeVault;
			// Adds one step for stopping indexing plus one per file store object; with 10 objects
			// the total grows by 12, counting the base step.
			progressState.Total += 1 + ResourceStore.GetTotalFileStoreObjectCount(vault.NTFSRoot);
		}

		public override void Execute()
		{
			//stop any pending index jobs
			if (indexingControl != null)
			{
				indexingControl.Execute();
			}

			if (progressState != null)
			{
				progressState.IncrementAndNotify();
			}
			
			base.Execute();			
			
			// A file store failure is only traced, since the database is already dropped and the
			// delete carries on.
			try
			{
				KnowledgeVault vault = knowledgeDatabase as KnowledgeVault;
				if (vault.NTFSRoot != null)
				{
					ResourceStore.DeleteFileStore(new System.IO.DirectoryInfo(vault.NTFSRoot),0,progressState);
				}
			}
			catch
			{
				System.Diagnostics.Trace.WriteLine(string.Format("Encountered a problem while deleting {0}.  The filestore was not deleted. The delete operation will continue.",knowledgeDatabase.DatabaseName));
			}
		}
	}
}
