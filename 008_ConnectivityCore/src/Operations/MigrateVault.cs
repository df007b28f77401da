using System;
using System.IO;

using Connectivity.Core.Util;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Security;

namespace Connectivity.Core.Operations
{
	/// <summary>
	/// Vault upgrade that also clears read-only bits in the file store and restores content
	/// indexing afterwards.
	/// </summary>
	public class MigrateVault : Migrate
	{
		private KnowledgeVault knowledgeDatabase = null;

		protected override string GetDatabaseName()
		{
			return knowledgeDatabase.DatabaseName;
		}

		protected override KnowledgeDatabaseType GetDatabaseType()
		{
			return knowledgeDatabase.DatabaseType;
		}
		
		protected override DatabaseReqs GetDatabaseReqs()
		{
			return DatabaseReqs.RequiresVault;
		}

		public MigrateVault(KnowledgeVault database) : base() 
		{
			knowledgeDatabase = database;

			// The things in these methods have to be called
			// without holding the j-lock.
			LoadMigrations();
			// Permissions are set at construction, even when no migrations are pending.
			SecurityUtil.EnsureFilestorePermissions(database.NTFSRoot, SecurityUtil.EnsureOptions.EnsurePermissionsSet);
		}

		public override void SetProgressListener(ProgressState state)
		{
			base.SetProgressListener(state);			

			// Vault only additional steps
			progressState.Total ++; // Set all files read-only flags to false
			if (migrations.Count > 0)
			{
				// Only counted when migrations exist, but ResetContentIndexingService ticks on
				// every Execute, so with no migrations the ticks exceed Total by one.
				progressState.Total ++; //Turn off indexing services (restored after all migrations are complete)
			}		
		}
		
		private void ResetReadOnlyBits()
		{
			if (knowledgeDatabase.NTFSRoot != null)
			{
				DirectoryInfo filestoreroot = new DirectoryInfo(knowledgeDatabase.NTFSRoot);
				IOUtil.ResetReadOnlyBits(filestoreroot);
			}
			if (progressState != null)
			{
				progressState.IncrementAndNotify();
			}
		}
		
		private void ResetContentIndexingService()
		{
			// Any failure is ignored, and the progress tick still follows.
			try		// its ok not to do this if it fails
			{
				FullContentInfo info = KnowledgeVaults.GetFullContentInfo(knowledgeDatabase);
				if (info.Enabled)
				{
					// This re-enables indexing only when the stored settings say it was enabled.
					IndexingControl disablecontentindexer = new IndexingControl(knowledgeDatabase, IndexingControl.Status.Enabled);
					disablecontentindexer.Execute();
				}
			}
			catch (Exception) {}

			if (progressState != null)
			{
				progressState.IncrementAndNotify();
			}
		}

		public override void Execute()
		{
			// Read-only bits are only reset when at least one migration will run.
			if (migrations.Count > 0)
			{
				ResetReadOnlyBits();
			}
			base.Execute();
			ResetContentIndexingService();
		}
	}
}
