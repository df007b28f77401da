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
					Assert.True(File.Exists(Path.Combine(backup, "Databases", OperationsServer.SystemDatabase + "_dbbak")));
					Assert.True(File.Exists(Path.Combine(backup, "Databases", vault + "_dbbak")));
					Assert.Equal("content", File.ReadAllText(Path.Combine(backup, "FileStores", vault, "0", "resource.txt")));
					Assert.Contains("INSERT INTO `knowledgevault` VALUES", File.ReadAllText(Path.Combine(backup, "Databases", OperationsServer.SystemDatabase + "_dbbak")));
					Assert.Equal(0, master.GetNumberOfDaysSinceLastBackup());

					master.VerifyBackup(backup, null);
					// A restore checks the master's file first with the given RESTORE VERIFYONLY, which
					// MariaDB can't run (README): refused before anything is changed.
					Assert.Equal(CoreErrCodes.DatabaseError, Assert.Throws<CoreException>(() => master.Restore(backup, Path.Combine(folder, "restored"), null, null)).Code);
					Assert.Equal(OperationsServer.SystemDatabase, Convert.ToString(m_server.Scalar("SELECT SCHEMA_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = '" + OperationsServer.SystemDatabase + "'")));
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
	}
}
