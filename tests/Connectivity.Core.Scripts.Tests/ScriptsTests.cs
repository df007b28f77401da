/*
 * Checks that the installers build working system and vault databases. The Databases fixture drops
 * and recreates both on the local MariaDB server, installs each one, and drops them after the
 * class's tests. xUnit creates the fixture once, so all five tests share the same databases. Each
 * test assigns one database's principal, opens a transaction, and asserts on seed data, lookups
 * and refused operations.
 */
using System;
using System.Collections;
using System.IO;

using MySqlConnector;
using Xunit;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Scripts.Tests
{
	/// <summary>
	/// A system database and a vault database made by the code's own installers (CoreServiceInstall: the
	/// scripts of Scripts/ through SQLScript, then the seed code) on the private MariaDB; dropped at the end.
	/// </summary>
	public class Databases : IDisposable
	{
		/// <summary>
		/// Both names go unquoted into SQL text, so they must stay plain identifiers.
		/// </summary>
		public const string System = "scriptstest_kvm";
		public const string Vault = "scriptstest_vault";

		public Databases()
		{
			// Relative paths the installers open, such as their script files, then resolve against
			// the test output folder.
			Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
			// Dropping first clears databases left by an interrupted run, which would otherwise
			// make CREATE DATABASE fail.
			Run("DROP DATABASE IF EXISTS " + System + "; DROP DATABASE IF EXISTS " + Vault + ";" +
				"CREATE DATABASE " + System + " CHARACTER SET utf8mb4; CREATE DATABASE " + Vault + " CHARACTER SET utf8mb4");
			Install(System, KnowledgeDatabaseType.KnowledgeVaultMaster);
			Install(Vault, KnowledgeDatabaseType.Vault);
		}

		/// <summary>
		/// Runs schema, stored procedures and seed data in that order, with the principal assigned
		/// to the target database, so the data goes into tables that already exist.
		/// </summary>
		private static void Install(string database, KnowledgeDatabaseType type)
		{
			IServiceInstall install = CoreServiceInstall.CreateServiceInstall(type);
			using (SystemPrincipal.Assign(database))
			using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary))
			{
				install.CreateSchema();
				install.CreateStoredProcedures();
				install.InitializeData();
			}
		}

		public void Dispose()
		{
			Run("DROP DATABASE IF EXISTS " + System + "; DROP DATABASE IF EXISTS " + Vault);
		}

		/// <summary>
		/// Connects as root on the loopback server, outside any principal or transaction, so it can
		/// create and drop whole databases; the port defaults to 3330.
		/// </summary>
		public static void Run(string sql)
		{
			string port = Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330";
			using (MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + port + ";User ID=root;Password="))
			{
				connection.Open();
				new MySqlCommand(sql, connection).ExecuteNonQuery();
			}
		}
	}

	public class ScriptsTests : IClassFixture<Databases>
	{
		/// <summary>
		/// Returns the thrown exception so callers can check its Code; an exception of any other
		/// exact type fails the assertion.
		/// </summary>
		private static T Refused<T>(Action action) where T : Exception
		{
			return Assert.Throws<T>(action);
		}

		[Fact]
		public void SeededAdministratorSignsInWithEveryPermissionAndWrongPasswordIsRefused()
		{
			using (SystemPrincipal.Assign(Databases.System))
			using (new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresLibrary))
			{
				// An empty password signs in the seeded administrator; a wrong one throws below,
				// while TryGetUser returns null for an unknown name.
				User admin = Users.GetUser("Administrator", "");
				Assert.Equal("Administrator", admin.Name);
				Assert.Equal(28, Roles.GetEffectivePermissions(admin.Id).Count);
				Assert.Equal(1, Users.GetActiveAdminUserCount());
				Assert.Equal(SecurityErrCodes.InvalidUserPassword, Refused<EncodableException>(() => Users.GetUser("Administrator", "x")).Code);
				Assert.Null(Users.TryGetUser("nobody"));
			}
		}

		[Fact]
		public void GroupsNestAndRolesFlowDownButCyclesAndTheLastAdministratorAreRefused()
		{
			using (SystemPrincipal.Assign(Databases.System))
			using (new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresLibrary))
			{
				// ann gets admin rights only through nesting: outer carries the administrator
				// role, inner sits in outer, and ann sits in inner.
				User admin = Users.GetUser("Administrator");
				Role adminRole = Roles.GetRoleBySystemName("Administrator");
				User ann = Users.AddUser(admin.Id, "ann", null, "pw", false, true, "Ann", "A", "ann@x", null, null, null);
				Group outer = Groups.AddGroup(admin.Id, "outer", null, true, "o@x", new long[] { adminRole.Id }, null, true);
				Group inner = Groups.AddGroup(admin.Id, "inner", null, true, "", null, null, true);
				Groups.AddMember(inner.Id, outer.Id);
				Groups.AddMember(ann.Id, inner.Id);

				ArrayList parents = Groups.GetEffectiveParentGroupIds(ann.Id);
				Assert.True(parents.Contains(inner.Id));
				Assert.True(parents.Contains(outer.Id));
				// Everyone is a parent even though ann was never added to it.
				Assert.True(parents.Contains(Groups.GetGroup("Everyone").Id));
				// The seeded administrator plus ann, who gets outer's role from two levels up.
				Assert.Equal(2, Users.GetActiveAdminUserCount());
				// Putting outer inside inner would close a loop, so it is refused.
				Assert.Equal(CoreErrCodes.CircularReference, Refused<CoreException>(() => Groups.AddMember(outer.Id, inner.Id)).Code);

				// Taking ann out of inner cuts her path to the role, so the count drops back to
				// one and the role can no longer be deleted.
				Groups.DeleteMember(ann.Id, inner.Id);
				Assert.Equal(1, Users.GetActiveAdminUserCount());
				Assert.Equal(CoreErrCodes.AdministratorCannotBeRemoved, Refused<CoreException>(() => Roles.DeleteRole(admin.Id, adminRole.Id)).Code);
			}
		}

		[Fact]
		public void LibrariesAndPartitionsAreFoundByGuidNameAndPartition()
		{
			using (SystemPrincipal.Assign(Databases.System))
			using (new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresLibrary))
			{
				KnowledgeLibraries.AddLibraryPartition("P1", "Part one");
				KnowledgeLibraries.AddLibraryPartition("P2", "Part two");
				KnowledgeLibraries.AddLibraryPartitionUpdate("P1", "P2");
				Guid guid = Guid.NewGuid();
				KnowledgeLibraries.AddToKnowledgeMaster(Users.GetUser("Administrator").Id, "lib1", guid, "P1");

				Assert.Equal("lib1", KnowledgeLibraries.GetKnowledgeLibrary(guid, "P1").DatabaseName);
				Assert.Equal(guid, KnowledgeLibraries.GetKnowledgeLibraryByName("lib1").LibraryGuid);
				Assert.Single(KnowledgeLibraries.GetKnowledgeLibrariesByPartitionId("P1"));
				// P1's update association to P2 doesn't place lib1 in P2, as this empty lookup
				// shows.
				Assert.Empty(KnowledgeLibraries.GetKnowledgeLibrariesByPartitionId("P2"));
				Assert.Equal("P2", KnowledgeLibraries.GetLibraryPartition("P1").UpdateAssociations[0]);
			}
		}

		[Fact]
		public void NewVaultsCreatorIsItsMemberAndDeletingTheVaultFreesItsFilestorePath()
		{
			using (SystemPrincipal.Assign(Databases.System))
			using (new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresLibrary))
			{
				User admin = Users.GetUser("Administrator");
				User other = Users.AddUser(admin.Id, "vbob", null, "pw", false, true, "Bob", "B", "", null, null, null);
				Guid guid = Guid.NewGuid();
				KnowledgeVaults.AddToKnowledgeMaster(admin.Id, guid, "vault_a");
				KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault("vault_a");
				// A filestore path for the current site, so the removal below can be seen to clear
				// it.
				Sites.SetVaultSite(Sites.GetSiteName(), guid, "/fs/vault_a", VaultSiteOptions.Disable);

				Assert.Equal(guid, vault.VaultGuid);
				Assert.True(KnowledgeVaults.UserIsMember(admin, vault));
				Assert.False(KnowledgeVaults.UserIsMember(other, vault));
				Assert.NotNull(Sites.GetVaultSiteByFSPath(Sites.GetSiteName(), "/fs/vault_a"));

				// Removing the vault also removes its site entry: the path lookup returns null
				// afterwards.
				KnowledgeVaults.RemoveFromKnowledgeMaster(vault);
				Assert.Null(KnowledgeVaults.GetKnowledgeVault("vault_a"));
				Assert.Null(Sites.GetVaultSiteByFSPath(Sites.GetSiteName(), "/fs/vault_a"));
			}
		}

		[Fact]
		public void VaultPropertyDefinitionsKeepTheirTypesAndRefuseDuplicateNames()
		{
			// Property definitions live in the vault database, hence the Vault principal here.
			using (SystemPrincipal.Assign(Databases.Vault))
			using (new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresLibrary))
			{
				long id = PropertyDefinitions.AddCustomPropertyDef(new CustomPropertyDefinition(0, (long)EntityClass.FileIteration, "Approved", "bit", true, true, null));
				PropertyDefinition pd = PropertyDefinitions.GetPropertyDefinition(id);
				Assert.Equal("bit", pd.DataType);
				// The bit default compares equal to the boolean true, so it comes back as a bool
				// rather than as text.
				Assert.Equal(true, pd.DefaultValue);
				// The same name on the same entity class is refused even when the data type
				// differs.
				Assert.Equal(CorePropertyErrCodes.DuplicatePropertyDefName,
					Refused<EncodableException>(() => PropertyDefinitions.AddCustomPropertyDef(new CustomPropertyDefinition(0, (long)EntityClass.FileIteration, "Approved", "int", true, null, null))).Code);
				Assert.Contains(PropertyDefinitions.GetPropertyDefinitions((EntityClass?)EntityClass.FileIteration, null, PropertyDefinitions.GetOptions.CalculateUsage).ToArray(),
					o => ((PropertyDefinition)o).Id == id);
			}
		}
	}
}
