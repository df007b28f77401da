/*
 * Runs the shared migration logic against the vault master database, which requires system access
 * and takes its name from LegacySystems.DetermineKVMName.
 */
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.Operations
{
	public class MigrateMaster : Migrate
	{
		public MigrateMaster() : base() 
		{ 
			// The things in these methods have to be called
			// without holding the j-lock.
			LoadMigrations();
		}

		protected override string GetDatabaseName()
		{
			return LegacySystems.DetermineKVMName();
		}

		protected override KnowledgeDatabaseType GetDatabaseType()
		{
			return KnowledgeDatabaseType.KnowledgeVaultMaster;
		}

		protected override DatabaseReqs GetDatabaseReqs()
		{
			return DatabaseReqs.RequiresSystem;
		}

		/// <summary>
		/// Holds the legacy lock from DatabaseLocking only for the run itself; the chain is loaded
		/// in the constructor without it.
		/// </summary>
		public override void Execute()
		{
			using (DatabaseLocking.LockLegacyKVM())
			{
				base.Execute();
			}
		}
	}
}
