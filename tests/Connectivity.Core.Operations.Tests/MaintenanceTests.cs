using System;
using System.Collections;
using System.IO;
using System.Security.Principal;
using Xunit;

using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Services;
using Connectivity.Core.Util;
using static Connectivity.Core.Operations.Tests.OperationsServer;

namespace Connectivity.Core.Operations.Tests
{
	// KnowledgeMasterService/KnowledgeVaultService maintenance in-process, as an administrator tool
	// calls it: signed in, with the database administrator's login and the machine's administrator
	// (the current identity) given to the principal where a call requires them.
	[Collection("server")]
	public class MaintenanceTests
	{
		readonly OperationsServer m_server;

		public MaintenanceTests(OperationsServer server)
		{
			m_server = server;
		}

		static SystemPrincipal Administrator()
		{
			SystemPrincipal principal = SystemPrincipal.Assign(SignIn("Administrator", ""));
			principal.AllowWindowsAdmin(WindowsIdentity.GetCurrent());
			principal.AllowDatabaseAdmin(new DatabaseAuth("root", ""));
			return principal;
		}

		[Fact]
		public void A_full_backup_holds_every_database_and_file_store_and_verifies()
		{
			string vault = m_server.Vault("bk");
			string folder = Path.Combine(Path.GetTempPath(), "opstest_backup_" + Guid.NewGuid().ToString("N").Substring(0, 6));
			KnowledgeMasterService master = new KnowledgeMasterService();
			KnowledgeVaultService vaults = new KnowledgeVaultService();
			try
			{
				using (Administrator())
				{
					string store = vaults.GetKnowledgeVaultByName(vault).NTFSRoot;
					Directory.CreateDirectory(Path.Combine(store, "0"));
					File.WriteAllText(Path.Combine(store, "0", "resource.txt"), "content");

					// Through the service the backup holds every database's lock, so its transaction is the
					// database administrator's; the replication pass before each vault's copy signs in as the
					// site, which has no such login: refused (README), and nothing is left behind.
					Assert.Equal(CoreErrCodes.TransactionInvalidPrincipal, Assert.Throws<CoreException>(() => master.Backup(folder, BackupOptions.Normal, null)).Code);
					Assert.Empty(Directory.GetDirectories(folder));

					// The backup operation itself, in a transaction of the site's login.
					string backup;
					int steps = 0;
					using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
					{
						Operations.Backup operation = new Operations.Backup(folder, BackupOptions.Normal);
						operation.SetProgressListener(new ProgressState(progress => steps++));
						operation.Execute();
						backup = operation.ActualBackupPath;
					}
					Assert.True(steps > 1);
					// Databases/ (as restore reads it) with the master's and each vault's file; the file stores.
					Assert.True(File.Exists(Path.Combine(backup, "Databases", m_server.SystemDatabase + "_dbbak")));
					Assert.True(File.Exists(Path.Combine(backup, "Databases", vault + "_dbbak")));
					Assert.Equal("content", File.ReadAllText(Path.Combine(backup, "FileStores", vault, "0", "resource.txt")));
					Assert.Contains("INSERT INTO `knowledgevault` VALUES", File.ReadAllText(Path.Combine(backup, "Databases", m_server.SystemDatabase + "_dbbak")));
					Assert.Equal(0, master.GetNumberOfDaysSinceLastBackup());

					master.VerifyBackup(backup, null);
					// A restore checks the master's file first with the given RESTORE VERIFYONLY, which
					// MariaDB can't run (README): refused before anything is changed.
					Assert.Equal(CoreErrCodes.DatabaseError, Assert.Throws<CoreException>(() => master.Restore(backup, Path.Combine(folder, "restored"), null, null)).Code);
					Assert.Equal(m_server.SystemDatabase, Convert.ToString(m_server.Scalar("SELECT SCHEMA_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = '" + m_server.SystemDatabase + "'")));
					File.WriteAllText(Path.Combine(backup, "Databases", vault + "_dbbak"), "damaged");
					Assert.Equal(CoreErrCodes.DatabaseError, Assert.Throws<CoreException>(() => master.VerifyBackup(backup, null)).Code);

					// An incremental backup needs the IncrementalBackupRestore facility (no key here).
					Assert.Equal(CoreErrCodes.IncrementTurnedOff, Assert.Throws<CoreException>(() => master.Backup(folder, BackupOptions.Incremental, null)).Code);
					// A backup inside a vault's file store would copy itself.
					Assert.Equal(CoreErrCodes.IllegalPath, Assert.Throws<CoreException>(() => master.Backup(Path.Combine(store, "backup"), BackupOptions.Normal, null)).Code);
				}
			}
			finally
			{
				try { Directory.Delete(folder, true); } catch (Exception) { }
			}
		}

		[Fact]
		public void Vaults_are_sized_checked_migrated_and_moved_and_the_database_server_calls_stop_where_MariaDB_cannot()
		{
			string vault = m_server.Vault("mt");
			string moved = Path.Combine(Path.GetTempPath(), "opstest_moved_" + Guid.NewGuid().ToString("N").Substring(0, 6));
			KnowledgeMasterService master = new KnowledgeMasterService();
			KnowledgeVaultService vaults = new KnowledgeVaultService();
			try
			{
				using (Administrator())
				{
					// Sizes (sysfiles pages of 8 KB), SQL logins, sites.
					Assert.True(master.GetKnowledgeMasterDBSize() > 0);
					Assert.True(vaults.GetVaultDatabaseSize(vault) > 0);
					Assert.True(vaults.GetAggregateDatabaseSize() >= vaults.GetVaultDatabaseSize(vault));
					Assert.True(master.IsValidSqllogin("root", ""));
					Assert.False(master.IsValidSqllogin("root", "wrong"));
					Assert.True(master.CheckSQLPermissions());
					Site site = Assert.IsType<Site>(Assert.Single(master.GetAllSites()));
					// Where other sites reach this one (connectivity.web/server).
					Assert.Equal(new Uri(m_server.BaseUrl).Port, site.Port);
					master.SetSiteDescription(site.Server, "Main office");
					Assert.Equal("Main office", master.GetSite(site.Server).Description);

					// The vault's mapping at this site, its replication schedule.
					KnowledgeVault kv = vaults.GetKnowledgeVaultByName(vault);
					VaultSite mapping = vaults.GetVaultSite(site.Server, kv.VaultGuid);
					Assert.Equal(kv.NTFSRoot, mapping.RootPath);
					Assert.Contains(vaults.GetAllVaultSites(site.Server).ToArray(), v => ((VaultSite)v).VaultGuid == kv.VaultGuid);
					DateTime next = DateTime.Now.AddDays(1);
					vaults.SetReplicationSchedule(new ReplicationSchedule(site.Server, kv.VaultGuid, new System.Collections.Generic.List<Schedule> { new Schedule(0, next, 24 * 60, false) }));
					Schedule schedule = Assert.Single(vaults.GetReplicationSchedule(site.Server, kv.VaultGuid).Schedules);
					Assert.Equal(24 * 60, schedule.Frequency);
					Assert.Equal(next.ToString("yyyy-MM-dd HH:mm"), schedule.NextReplicateDate.ToString("yyyy-MM-dd HH:mm"));

					// The file store moves with its files (kept seven folders deep).
					string leaf = Path.Combine("1", "2", "3", "4", "5", "6", "7");
					Directory.CreateDirectory(Path.Combine(kv.NTFSRoot, leaf));
					File.WriteAllText(Path.Combine(kv.NTFSRoot, leaf, "part.txt"), "part");
					int steps = 0;
					KnowledgeVault movedVault = vaults.MoveFileStore(kv.Id, moved, progress => steps++);
					Assert.Equal("part", File.ReadAllText(Path.Combine(movedVault.NTFSRoot, leaf, "part.txt")));
					Assert.Equal(movedVault.NTFSRoot, vaults.GetKnowledgeVaultByName(vault).NTFSRoot);
					Assert.StartsWith(moved, movedVault.NTFSRoot);

					// A vault of 6.0.0 is migrated along Migrations.xml to 6.0.6: the vault step's script and
					// its code (the legacy content indexing options are dropped); 5.5.0 has no path.
					Func<string, object> option = name => m_server.Scalar("SELECT OptionValue FROM `" + vault + "`.KnowledgeOption WHERE OptionName = '" + name + "'");
					m_server.Scalar("UPDATE `" + vault + "`.KnowledgeOption SET OptionValue = '6.0.0' WHERE OptionName = 'Database Version';" +
						"INSERT INTO `" + vault + "`.KnowledgeOption (OptionName, OptionValue) VALUES ('Content Indexing Service', 'False')");
					vaults.MigrateKnowledgeVault(vault, null);
					Assert.Equal("6.0.6", option("Database Version"));
					Assert.Null(option("Content Indexing Service"));
					m_server.Scalar("UPDATE `" + vault + "`.KnowledgeOption SET OptionValue = '5.5.0' WHERE OptionName = 'Database Version'");
					Assert.Equal(CoreErrCodes.MigrationPathNotFound, Assert.Throws<CoreException>(() => vaults.MigrateKnowledgeVault(vault, null)).Code);
					m_server.Scalar("UPDATE `" + vault + "`.KnowledgeOption SET OptionValue = '6.0.6' WHERE OptionName = 'Database Version'");

					// What MariaDB can't run (README): the database server's drives (xp_fixeddrives),
					// attaching a vault's files (sp_configure/xp_cmdshell, before DBCC CHECKPRIMARYFILE).
					Assert.Equal(CoreErrCodes.DatabaseError, Assert.Throws<CoreException>(() => master.GetDBServerFixedDrives()).Code);
					Assert.Equal(CoreErrCodes.DatabaseError, Assert.Throws<CoreException>(() => vaults.AttachKnowledgeVault(m_server.Prefix + "at", "/tmp/opstest_at.mdf", "/tmp/opstest_at.ldf", null)).Code);
				}
				using (SystemPrincipal.Assign(SignIn("Administrator", "", vault)))
				{
					Assert.False(master.IsDBIndexesFragmented());
				}
			}
			finally
			{
				try { Directory.Delete(moved, true); } catch (Exception) { }
			}
		}
	}
}
