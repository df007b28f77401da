/*
 * Drives the schema upgrade of one database through a chain of configured migrations; subclasses
 * supply the database name, type and access requirements. A subclass constructor calls
 * LoadMigrations, which rejects unsupported or corrupted databases and builds the ordered chain.
 * SetProgressListener may then size a progress total. Execute marks the database
 * MigrateRecoverable, runs each migration, then runs ExecuteB2bMigration, which rebuilds stored
 * procedures, initializes data and clears the state, and finally tries to shrink the database. The
 * state is kept in the MigrationState option, so an interrupted run is detected on the next load.
 */
using System;
using System.Collections;
using System.Diagnostics;

using Connectivity.Core.Util;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Database;

namespace Connectivity.Core.Operations
{
	public abstract class Migrate
	{
		/// <summary>
		/// Stored as its integer value in the MigrationState option. 1 is never stored, because
		/// NoMigrationState is represented by the option being absent.
		/// </summary>
		public enum MigrationState
		{
			NoMigrationState = 1,
			MigrateRecoverable = 2,
			MigrateNonRecoverable = 3
		}

		#region "Private Members"

			private const string MIGRATION_STATE_OPTION_NAME = "MigrationState";
			/// <summary>
			/// These five phase weights each add one to the progress total. They match the five
			/// IncrementAndNotify calls outside the per-migration loop: four in ExecuteB2bMigration
			/// and one after the shrink.
			/// </summary>
			private const int INITIAL_PROCESSING = 1;
			private const int PROCESSING_UNINSTALLED_PRODUCT = 1;
			private const int PROCESSING_STOREDPROCEDURES = 1;
			private const int PROCESSING_DATA = 1;
			private const int FINAL_PROCESSING = 1;
            /// <summary>
            /// Stays null unless SetProgressListener is called, which is why every notification
            /// checks it first.
            /// </summary>
            protected ProgressState progressState = null;
			private static TraceSwitch migrationSwitch = new TraceSwitch("MigrationTraceSwitch", "MigrationTraceSwitch");
		
		#endregion

		#region "Protected Members"

			/// <summary>
			/// Ordered migration chain filled by LoadMigrations; null until then.
			/// </summary>
			protected ArrayList  migrations        = null;
			/// <summary>
			/// Products installed in the database being migrated. Step product lists are checked
			/// against it, and ExecuteB2bMigration uses it to find services not yet installed.
			/// </summary>
			protected ArrayList	 m_dbProducts      = null;

			protected abstract string						GetDatabaseName();
			protected abstract KnowledgeDatabaseType	GetDatabaseType();
			protected abstract DatabaseReqs GetDatabaseReqs();

		#endregion

		#region "Static Methods"

			public static MigrationState GetMigrationState()
			{
				// A missing option reads as NoMigrationState. A non-numeric value makes
				// Int32.Parse throw.
				string migState = LegacyVersions.GetOptionValue(MIGRATION_STATE_OPTION_NAME);
				if (migState == null)
				{
					return MigrationState.NoMigrationState;
				}
				else
				{
					return (MigrationState) Int32.Parse(migState);
				}
			}

			public static void SetMigrationState(MigrationState state)
			{
				// NoMigrationState deletes the option instead of storing 1, so both mean the same
				// thing to GetMigrationState.
				if (state == MigrationState.NoMigrationState)
				{
					LegacyVersions.DeleteOptionValue(MIGRATION_STATE_OPTION_NAME);
				}
				else
				{
					int st = (int) state;
					LegacyVersions.SetOptionValue(MIGRATION_STATE_OPTION_NAME, st.ToString());
				}				
			}

			/// <summary>
			/// Reads the option inside an AdhocTransaction opened on the named database.
			/// </summary>
			public static MigrationState GetMigrationState(string databaseName)
			{
				MigrationState migrationState;
				using (new AdhocTransaction(TransactionReqs.RequiresNone, databaseName))
				{
					migrationState = GetMigrationState();
				}
				return migrationState;
			}

			public static void SetMigrationState(string databaseName, MigrationState state)
			{
				using (new AdhocTransaction(TransactionReqs.RequiresNone, databaseName))
				{
					SetMigrationState(state);
				}
			}
		#endregion

		#region "Private Methods"

			/// <summary>
			/// Called from subclass constructors. Throws UnsupportedProduct when the installed
			/// products are not supported, and CorruptedDatabase when an earlier non-transacted
			/// migration left the state at MigrateNonRecoverable. Otherwise it asks
			/// MigrationFactory for the chain from the database's schema version to the latest,
			/// which throws if no chain exists.
			/// </summary>
			protected void LoadMigrations()
			{
				string databaseName       = GetDatabaseName();
				KnowledgeDatabaseType kdbType		  = GetDatabaseType();

				m_dbProducts              = LegacyDatabases.GetProducts(databaseName, kdbType);
				if (!ProductFactory.IsSupported(m_dbProducts))
				{
					throw new CoreException(CoreErrCodes.UnsupportedProduct);
				}

				if (GetMigrationState(databaseName) == MigrationState.MigrateNonRecoverable)
				{
					throw new CoreException(CoreErrCodes.CorruptedDatabase,new string[]{databaseName});
				}

				VaultVersion fromVersion = LegacyDatabases.GetSchemaVersion(databaseName, kdbType);
				VaultVersion toVersion   = LegacyVersions.GetLatestSchemaVersion(kdbType);

				migrations = MigrationFactory.GetMigrations(fromVersion, toVersion, kdbType);
			}

			/// <summary>
			/// Needs migrations already loaded. It adds to Total rather than assigning it, so one
			/// ProgressState can sum several migrators. With 3 migrations it adds 3 + 5 = 8.
			/// </summary>
			public virtual void SetProgressListener(ProgressState progressstate)
			{
				progressState = progressstate;
				progressState.Total += migrations.Count + INITIAL_PROCESSING + PROCESSING_UNINSTALLED_PRODUCT + PROCESSING_STOREDPROCEDURES + PROCESSING_DATA + FINAL_PROCESSING;				
			}
			
			/// <summary>
			/// A step with no product list always applies. Otherwise it applies when any listed
			/// product name equals an installed product's name. Example: installed A and B, step
			/// lists C and B, result true.
			/// </summary>
			private bool ValidateStepProducts(ArrayList migrationproducts)
			{
				if (migrationproducts.Count == 0) { return true; }
				foreach (Product installedproduct in m_dbProducts)
				{
					foreach (ApplyTo migproduct in migrationproducts)
					{
						if (installedproduct.ProductName == migproduct.ProductName)
						{
							return true;
						}
					}
				}
				return false;
			}
		
			/// <summary>
			/// Runs every applicable step, then records the new Database Version, all in one
			/// RequiresNew transaction as the system user. If a step throws, SetComplete is never
			/// reached.
			/// </summary>
			private void ExecuteTransactedMigration(Migration currentmigration)
			{
				using (Transaction trx = new Transaction(TransactionReqs.RequiresNew,GetDatabaseReqs(), DatabaseUser.System))
				{
					// all migration step operations will be done with the system user id
					// rather than the user you are logged in as.
					foreach (Step step in currentmigration.Steps)
					{
						if (ValidateStepProducts(step.Products))
						{
							if (migrationSwitch.TraceInfo)
							{
								Trace.WriteLine(step);
							}
							MigrationOperation migrationstep = step.LoadOperation(GetDatabaseName());
							migrationstep.Execute();
						}
					}
					LegacyVersions.SetOptionValue("Database Version", currentmigration.ToVersion.ToString());
					trx.SetComplete();
				}
			}
			
			private void ExecuteNontransactedMigration(Migration currentmigration)
			{
				// The database is flagged non-recoverable first, so a failure part way makes later
				// LoadMigrations calls reject it as corrupted.
				Migrate.SetMigrationState(GetDatabaseName(), Migrate.MigrationState.MigrateNonRecoverable);
				foreach (Step step in currentmigration.Steps)
				{
					if (ValidateStepProducts(step.Products))
					{
						// Transactable steps get their own transaction and the others run with
						// none. The finally block disposes the transaction whether or not the step
						// succeeded.
						Transaction trx = step.IsTransactable 
							? new Transaction(TransactionReqs.RequiresNew, GetDatabaseReqs(), DatabaseUser.System)
							: null;
						try
						{
							if (migrationSwitch.TraceInfo)
							{
								Trace.WriteLine(step);
							}
							MigrationOperation migrationstep = step.LoadOperation(GetDatabaseName());
							migrationstep.Execute();
							if (trx != null) { trx.SetComplete(); }
						}
						finally
						{
							if (trx != null) { trx.Dispose(); }
						}
					}
				}
				// The version is recorded, and the state lowered back to MigrateRecoverable, only
				// after every step has run.
				using (new Transaction(TransactionReqs.RequiresNone, GetDatabaseReqs(), DatabaseUser.System))
				{
					LegacyVersions.SetOptionValue("Database Version", currentmigration.ToVersion.ToString());
					Migrate.SetMigrationState(Migrate.MigrationState.MigrateRecoverable);
				}
			}
		
			/// <summary>
			/// Runs after the chain, even when the chain is empty, inside one RequiresNew
			/// transaction. In order it creates schemas for services not yet installed, deletes the
			/// master accessors, recreates every service's stored procedures, initializes data,
			/// records the installed products and clears the migration state. Each phase reports
			/// one progress tick.
			/// </summary>
			private void ExecuteB2bMigration()
			{
				using (Transaction trx = new Transaction(TransactionReqs.RequiresNew, GetDatabaseReqs(), DatabaseUser.System))
				{
					ProductFactory productfactory = new ProductFactory(GetDatabaseType());
					
					// Create any new services which are installed in this release
					foreach (IServiceInstall serviceinstall in productfactory.GetUninstalledServiceInstalls(m_dbProducts))
					{
						serviceinstall.CreateSchema();
					}

					if (progressState != null)
					{
						progressState.IncrementAndNotify();
					}
					
					// The Knowledge Master stored procedures are preloaded with an alternate function
					KnowledgeMasters.DeleteDatabaseAccessors();

					if (progressState != null)
					{
						progressState.IncrementAndNotify();
					}
					
					System.Collections.Generic.List<IServiceInstall> services = productfactory.GetServiceInstalls();

					// Drop / Recreate all stored procedures
					foreach (IServiceInstall serviceinstall in services)
					{
						serviceinstall.CreateStoredProcedures();
					}

					if (progressState != null)
					{
						progressState.IncrementAndNotify();
					}

					// Update any new columns in the Option table and User admin proprties on the first install
					foreach (IServiceInstall serviceinstall in services)
					{
						serviceinstall.InitializeData();
					}

					if (progressState != null)
					{
						progressState.IncrementAndNotify();
					}

					productfactory.SetInstalledProducts();
			
					// Migration complete so clear the progress option
					Migrate.SetMigrationState(MigrationState.NoMigrationState);
					
					trx.SetComplete();
				}

			}
		#endregion

		#region "Public Methods"

			/// <summary>
			/// Sets MigrateRecoverable before any migration runs. An exception therefore leaves
			/// that state behind, or MigrateNonRecoverable if it comes from a non-transacted
			/// migration; only ExecuteB2bMigration clears it. A failed shrink is swallowed, and its
			/// progress tick is then never reported.
			/// </summary>
			public virtual void Execute()
			{
				Migrate.SetMigrationState(GetDatabaseName(), Migrate.MigrationState.MigrateRecoverable);
				foreach (Migration currentmigration in migrations)
				{
					if (currentmigration.IsTransactable)
					{	
						ExecuteTransactedMigration(currentmigration);
					}
					else
					{
						ExecuteNontransactedMigration(currentmigration);
					}
					if (progressState != null)
					{
						progressState.IncrementAndNotify();
					}
				}
				ExecuteB2bMigration();
				try
				{
					using (new Transaction(TransactionReqs.RequiresNone, GetDatabaseReqs(), DatabaseUser.System))
					{
						// After we are sure everything was migrated correctly,
						// we can try to shrink the database
						KnowledgeMasters.DBShrink();
						if (progressState != null)
						{
							progressState.IncrementAndNotify();
						}
					}
				}
				catch { }// It's ok not to shrink on migration error
			}

            /// <summary>
            /// Zero until LoadMigrations has filled the list.
            /// </summary>
            public int MigrationsCount
            {
                get
                {
                    if (this.migrations != null)
                        return this.migrations.Count;
                    return 0;
                }
            }

		#endregion
	}
}
