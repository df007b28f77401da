/*
 * Calls AccessControl directly in the test process against a vault database created over SOAP
 * through the shared AdminServer fixture. A vault is added as Administrator and an Entity row is
 * inserted with plain SQL. Then, under a system principal and one transaction, an ACL is set on
 * that row, read back, checked for update restrictions and deleted.
 */
using System;
using System.Collections;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Xunit;
using static Connectivity.Web.Services.Admin.Tests.AdminServer;

namespace Connectivity.Web.Services.Admin.Tests
{
	// Behind the ObjectBasedSecurity check (SecurityService refuses the ACL calls, SecurityTests): the
	// 008 AccessControl the calls would reach, on a vault database made over SOAP.
	[Collection("server")]
	public class AclTests
	{
		readonly AdminServer m_server;

		public AclTests(AdminServer server)
		{
			m_server = server;
		}

		/// <summary>
		/// Permission ids 1, 2 and 3 carry the read, write and delete flags in that order; Allowed
		/// reads them back by the same ids.
		/// </summary>
		static ACE Ace(long userGroupId, bool read, bool write, bool delete)
		{
			return new ACE(userGroupId, new ArrayList { new AccessPermission(1, read), new AccessPermission(2, write), new AccessPermission(3, delete) });
		}

		/// <summary>
		/// Returns the flag of the first permission with the given id. An id absent from the entry
		/// throws, so a missing permission fails the test instead of reading as denied.
		/// </summary>
		static bool Allowed(ACE ace, long permission)
		{
			foreach (AccessPermission p in ace.Permissions)
				if (p.Id == permission)
					return p.Value;
			throw new InvalidOperationException();
		}

		[Fact]
		public void AccessControl_sets_reads_and_deletes_an_entity_ACL_in_the_vault()
		{
			// The fixture's suffix keeps the name apart from other tests on the same server, and
			// it lets the fixture's Dispose drop this database with the others.
			string vault = "aclv_" + m_server.Suffix;
			m_server.Call("KnowledgeVaultService.asmx", VaultNs, "AddKnowledgeVault", "<vaultName>" + vault + "</vaultName>", Header(VaultNs, m_server.SignIn("Administrator", "")));
			m_server.Scalar("INSERT INTO `" + vault + "`.Entity (EntityClassId, CreateDate, CreateUserId) VALUES (1, UTC_TIMESTAMP(), 2)");
			// Scalar returns no key for an INSERT, so the newest EntityId is taken as the id of
			// the row just added.
			long entity = Convert.ToInt64(m_server.Scalar("SELECT MAX(EntityId) FROM `" + vault + "`.Entity"));

			using (SystemPrincipal.Assign(vault))
			using (Transaction transaction = new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresLibrary))
			{
				ACL set = AccessControl.UpdateAccessControlList(entity, new[] { Ace(2, true, true, true), Ace(1, true, false, false) });
				Assert.True(set.Id > 0);
				ACL read = AccessControl.GetAccessControlList(entity);
				Assert.Equal(set.Id, read.Id);
				Assert.Equal(2, read.Entries.Count);
				// The entry for user/group 1 is expected first, although it was passed second in
				// the update.
				ACE everyone = (ACE)read.Entries[0];
				Assert.Equal(1, everyone.UserGroupId);
				Assert.True(Allowed(everyone, 1));
				Assert.False(Allowed(everyone, 2));
				Assert.True(Allowed((ACE)read.Entries[1], 3));

				// An entity that does not exist: a restriction, and the update refused with it.
				Assert.Null(AccessControl.GetACLUpdateRestrictions(entity, new[] { Ace(1, true, true, true) }));
				// Adding 1000 to the id gives an entity with no row; the same id then makes the
				// update throw.
				Assert.NotNull(AccessControl.GetACLUpdateRestrictions(entity + 1000, new[] { Ace(1, true, true, true) }));
				EncodableSecurityRestrictionsException refused = Assert.Throws<EncodableSecurityRestrictionsException>(
					() => AccessControl.UpdateAccessControlList(entity + 1000, new[] { Ace(1, true, true, true) }));
				Assert.Equal(SecurityErrCodes.RestrictionsOccurred, refused.Code);

				AccessControl.DeleteAccessControlListFromEntity(entity);
				Assert.Null(AccessControl.GetAccessControlList(entity));
				// Reached only when every assertion above has passed.
				transaction.SetComplete();
			}
		}
	}
}
