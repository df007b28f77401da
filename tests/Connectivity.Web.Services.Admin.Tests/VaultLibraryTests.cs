/*
 * Drives vault and library administration over SOAP on the collection's AdminServer. Vaults are
 * added, looked up by id, by name and by lists of both, and checked in the MariaDB catalog.
 * Libraries are added into a new partition, found in several ways, and deleted by id and by name,
 * with the catalog confirming that their databases are gone. Names carry the server's suffix so
 * that runs against the same database server do not collide. Faults are compared by their error
 * code.
 */
using System;
using System.Xml;
using Xunit;
using static Connectivity.Web.Services.Admin.Tests.AdminServer;

namespace Connectivity.Web.Services.Admin.Tests
{
	// KnowledgeVaultService's vault jobs and KnowledgeLibraryService over SOAP.
	[Collection("server")]
	public class VaultLibraryTests
	{
		const string Vaults = "KnowledgeVaultService.asmx";
		const string Libraries = "KnowledgeLibraryService.asmx";
		readonly AdminServer m_server;
		/// <summary>
		/// The sign-in answer's Ticket and UserId elements. Header wraps them into a SecurityHeader
		/// of whichever service namespace a call needs.
		/// </summary>
		readonly string m_signedIn;

		public VaultLibraryTests(AdminServer server)
		{
			m_server = server;
			// xUnit builds a new instance for each test, so each test signs in afresh.
			m_signedIn = server.SignIn("Administrator", "");
		}

		[Fact]
		public void AddKnowledgeVault_creates_the_vault_database_and_the_vault_is_found()
		{
			string header = Header(VaultNs, m_signedIn);
			string v1 = "va_" + m_server.Suffix, v2 = "vb_" + m_server.Suffix;
			// The Id attribute of AddKnowledgeVaultResult is the new vault's id, kept for the
			// lookups by id below.
			long id1 = long.Parse(Attribute(m_server.Call(Vaults, VaultNs, "AddKnowledgeVault", "<vaultName>" + v1 + "</vaultName>", header), "AddKnowledgeVaultResult", "Id"));
			long id2 = long.Parse(Attribute(m_server.Call(Vaults, VaultNs, "AddKnowledgeVault", "<vaultName>" + v2 + "</vaultName>", header), "AddKnowledgeVaultResult", "Id"));
			// The vault scripts ran in the new database, which knows its vault (by guid).
			Guid.Parse((string)m_server.Scalar("SELECT OptionValue FROM `" + v1 + "`.KnowledgeOption WHERE OptionName = '_VaultId'"));
			// The second vault is checked through the catalog, so the entity table itself must
			// exist in that schema.
			Assert.Equal(1L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA = '" + v2 + "' AND TABLE_NAME = 'entity'")));
			// CoreErrCodes.KnowledgeVaultExists (102).
			Assert.Equal("102", m_server.Fault(Vaults, VaultNs, "AddKnowledgeVault", "<vaultName>" + v1 + "</vaultName>", header));

			// Subset rather than Equal: other tests on the same server add vaults of their own, so
			// only these two must be present.
			Assert.Subset(new System.Collections.Generic.HashSet<string>(Attributes(m_server.Call(Vaults, VaultNs, "GetAllKnowledgeVaults", ""), "KnowledgeVault", "Name")),
				new System.Collections.Generic.HashSet<string> { v1, v2 });
			// Each lookup crosses over: the id of the second vault must give its name, and the
			// name of the first must give its id.
			Assert.Equal(v2, Attribute(m_server.Call(Vaults, VaultNs, "GetKnowledgeVaultById", "<id>" + id2 + "</id>"), "GetKnowledgeVaultByIdResult", "Name"));
			Assert.Equal(id1.ToString(), Attribute(m_server.Call(Vaults, VaultNs, "GetKnowledgeVaultByName", "<name>" + v1 + "</name>"), "GetKnowledgeVaultByNameResult", "Id"));
			// The answer follows the order of the ids sent, so id1, id2 comes back as v1, v2.
			Assert.Equal(new[] { v1, v2 }, Attributes(m_server.Call(Vaults, VaultNs, "GetKnowledgeVaultsByIds", "<ids>" + Longs(id1, id2) + "</ids>"), "KnowledgeVault", "Name").ToArray());
			// Likewise, the names v1, v2 come back as id1, id2 in that order.
			Assert.Equal(new[] { id1.ToString(), id2.ToString() }, Attributes(m_server.Call(Vaults, VaultNs, "GetKnowledgeVaultsByNames", "<names>" + Strings(v1, v2) + "</names>"), "KnowledgeVault", "Id").ToArray());
			// CoreErrCodes.KnowledgeVaultDoesNotExist (133).
			Assert.Equal("133", m_server.Fault(Vaults, VaultNs, "GetKnowledgeVaultById", "<id>999999</id>"));
			// A freshly made vault, compared with the site's products, reports EqualToSystem.
			Assert.Equal("EqualToSystem", Attribute(m_server.Call(Vaults, VaultNs, "GetSiteCompatibilityWithKnowledgeVault", "<vaultName>" + v1 + "</vaultName>"),
				"GetSiteCompatibilityWithKnowledgeVaultResult", "Status"));
			// httpRuntime/@maxRequestLength of the site's web.config (KB).
			Assert.Equal("51200", Text(m_server.Call(Vaults, VaultNs, "GetMaximumFileSize", ""), "GetMaximumFileSizeResult"));
		}

		[Fact]
		public void Libraries_added_found_in_their_partition_and_deleted()
		{
			// Library calls carry the header in the library service's namespace.
			string header = Header(LibraryNs, m_signedIn);
			string partition = "p_" + m_server.Suffix, l1 = "la_" + m_server.Suffix, l2 = "lb_" + m_server.Suffix;
			Guid g1 = Guid.NewGuid(), g2 = Guid.NewGuid();
			// Two partitions are made, the second named as the first with an "n" appended. The
			// update association then runs from the first to the second.
			m_server.Call(Libraries, LibraryNs, "AddLibraryPartition", "<partitionId>" + partition + "</partitionId><partitionDisplayName>Parts</partitionDisplayName>", header);
			m_server.Call(Libraries, LibraryNs, "AddLibraryPartition", "<partitionId>" + partition + "n</partitionId><partitionDisplayName>New parts</partitionDisplayName>", header);
			m_server.Call(Libraries, LibraryNs, "AddLibraryPartitionUpdateAssociation", "<fromPartitionId>" + partition + "</fromPartitionId><toPartitionId>" + partition + "n</toPartitionId>", header);
			XmlDocument partitions = m_server.Call(Libraries, LibraryNs, "GetAllLibraryPartitions", "", header);
			// Partitions are picked out by their Id attribute, since the list also holds
			// partitions made by other tests.
			Assert.Equal("Parts", partitions.SelectSingleNode("//*[local-name()='LibraryPartition'][@Id='" + partition + "']/@DispName").Value);
			// After the association, the source partition's UpdateAssocArray holds the target
			// partition's id.
			Assert.Equal(partition + "n", partitions.SelectSingleNode("//*[local-name()='LibraryPartition'][@Id='" + partition + "']/@UpdateAssocArray").Value);
			// CoreErrCodes.IllegalNullParam (155): a partition needs a display name.
			Assert.Equal("155", m_server.Fault(Libraries, LibraryNs, "AddLibraryPartition", "<partitionId>" + partition + "x</partitionId><partitionDisplayName> </partitionDisplayName>", header));
			// The answer's Id is kept as text, because DeleteLibraryById and
			// FindKnowledgeLibrariesByIds below both take it.
			string added = Attribute(m_server.Call(Libraries, LibraryNs, "AddKnowledgeLibrary", "<libraryName>" + l1 + "</libraryName><libraryGuid>" + g1 + "</libraryGuid><partitionId>" + partition + "</partitionId>", header),
				"AddKnowledgeLibraryResult", "Id");
			// The second library goes into the same partition, so the partition lookup below must
			// find both.
			m_server.Call(Libraries, LibraryNs, "AddKnowledgeLibrary", "<libraryName>" + l2 + "</libraryName><libraryGuid>" + g2 + "</libraryGuid><partitionId>" + partition + "</partitionId>", header);
			// CoreErrCodes.KnowledgeVaultExists (102): the name is taken.
			Assert.Equal("102", m_server.Fault(Libraries, LibraryNs, "AddKnowledgeLibrary", "<libraryName>" + l2 + "</libraryName><libraryGuid>" + Guid.NewGuid() + "</libraryGuid><partitionId>" + partition + "</partitionId>", header));

			// Subset for the same reason as with vaults: other tests add libraries too.
			Assert.Subset(new System.Collections.Generic.HashSet<string>(Attributes(m_server.Call(Libraries, LibraryNs, "GetAllKnowledgeLibraries", "", header), "KnowledgeLibrary", "Name")),
				new System.Collections.Generic.HashSet<string> { l1, l2 });
			// Only these two libraries live in the new partition. They come back as l1, l2, which
			// is both the order they were added in and the order of their names.
			Assert.Equal(new[] { l1, l2 }, Attributes(m_server.Call(Libraries, LibraryNs, "FindKnowledgeLibrariesByPartitionId", "<partitionId>" + partition + "</partitionId>", header), "KnowledgeLibrary", "Name").ToArray());
			Assert.Equal(new[] { l1, l2 }, Attributes(m_server.Call(Libraries, LibraryNs, "FindKnowledgeLibrariesByNames", "<libnames>" + Strings(l1, l2) + "</libnames>", header), "KnowledgeLibrary", "Name").ToArray());
			Assert.Equal(new[] { l1 }, Attributes(m_server.Call(Libraries, LibraryNs, "FindKnowledgeLibrariesByIds", "<ids>" + Longs(long.Parse(added)) + "</ids>", header), "KnowledgeLibrary", "Name").ToArray());
			// Asking for g2 alone within the partition returns only that library's guid.
			Assert.Equal(new[] { g2.ToString() }, Attributes(m_server.Call(Libraries, LibraryNs, "FindKnowledgeLibraries", "<libguids><guid>" + g2 + "</guid></libguids><partitionId>" + partition + "</partitionId>", header),
				"KnowledgeLibrary", "LibraryGuid").ToArray());
			// A freshly made library reports EqualToSystem like the vault above.
			Assert.Equal("EqualToSystem", Attribute(m_server.Call(Libraries, LibraryNs, "GetSiteCompatibilityWithKnowledgeLibrary", "<libName>" + l1 + "</libName>", header),
				"GetSiteCompatibilityWithKnowledgeLibraryResult", "Status"));

			// One library is deleted by id and the other by name, so both delete paths are
			// covered.
			m_server.Call(Libraries, LibraryNs, "DeleteLibraryById", "<libraryId>" + added + "</libraryId>", header);
			m_server.Call(Libraries, LibraryNs, "DeleteLibraryByName", "<libraryName>" + l2 + "</libraryName>", header);
			// With both deleted, the partition lists no library at all.
			Assert.Empty(Attributes(m_server.Call(Libraries, LibraryNs, "FindKnowledgeLibrariesByPartitionId", "<partitionId>" + partition + "</partitionId>", header), "KnowledgeLibrary", "Name"));
			// The library databases are dropped.
			Assert.Equal(0L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME IN ('" + l1 + "', '" + l2 + "')")));
			// CoreErrCodes.KnowledgeLibraryDoesNotExist (165).
			Assert.Equal("165", m_server.Fault(Libraries, LibraryNs, "DeleteLibraryByName", "<libraryName>" + l2 + "</libraryName>", header));
		}
	}
}
