/*
 * Checks Properties.Get against a real vault. The test adds a vault over SOAP and inserts three
 * file-iteration entities straight into its Entity table. Then, in this process, it points the
 * configuration at the AdminServer's master and signs in to the vault under the system principal.
 * Under that vault token it defines a custom property, sets it on two of the three entities and
 * reads all three back. The AdminServer of the "server" collection supplies the database, the
 * suffix that keeps names apart and the SOAP helpers.
 */
using System;
using System.Collections;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Xunit;
using static Connectivity.Web.Services.Admin.Tests.AdminServer;

namespace Connectivity.Web.Services.Admin.Tests
{
	// The property read the vault services rest on (Properties.Get: a batch with table variables and
	// uf_TextSplitToBigIntArray, in its MariaDB form), on a vault database made over SOAP.
	[Collection("server")]
	public class PropertiesTests
	{
		readonly AdminServer m_server;

		public PropertiesTests(AdminServer server)
		{
			m_server = server;
		}

		[Fact]
		public void Properties_of_several_entities_are_read_by_their_ids()
		{
			// The suffix keeps this vault's name apart from the vaults other tests of the
			// collection add on the same database server.
			string vault = "propv_" + m_server.Suffix;
			m_server.Call("KnowledgeVaultService.asmx", VaultNs, "AddKnowledgeVault", "<vaultName>" + vault + "</vaultName>", Header(VaultNs, m_server.SignIn("Administrator", "")));
			long[] entities = new long[3];
			for (int i = 0; i < entities.Length; i++)
			{
				m_server.Scalar("INSERT INTO `" + vault + "`.Entity (EntityClassId, CreateDate, CreateUserId) VALUES (" + (long)EntityClass.FileIteration + ", UTC_TIMESTAMP(), 2)");
				// Right after each insert, the largest EntityId is taken as the id that insert
				// just made.
				entities[i] = Convert.ToInt64(m_server.Scalar("SELECT MAX(EntityId) FROM `" + vault + "`.Entity"));
			}

			// In this process: the test server's master, and a vault principal as its sign-in makes it.
			Connectivity.Core.Util.DatabaseConfiguration.Instance().SystemDatabase.Name = m_server.SystemDatabase;
			Token token;
			// The sign-in itself runs as the system principal; the token it returns becomes the
			// principal of the vault transaction below.
			using (SystemPrincipal.Assign())
			{
				Connectivity.Core.Services.SecurityService security = new Connectivity.Core.Services.SecurityService();
				token = security.SignIn("Administrator", "", vault);
			}
			using (SystemPrincipal.Assign(token))
			using (Transaction transaction = new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresVault))
			{
				long title = PropertyDefinitions.AddCustomPropertyDef(new CustomPropertyDefinition(0, (long)EntityClass.FileIteration, "Release Note", "nvarchar", true, null, null));
				Properties.AddProperty(entities[0], title, "First", "nvarchar");
				Properties.AddProperty(entities[1], title, "Second", "nvarchar");

				// The third entity gets no value, so only two values of the title definition are
				// expected. Sorting the "id=value" strings makes the check independent of the
				// order Get returns its rows in.
				ArrayList read = Properties.Get(new[] { entities[0], entities[1], entities[2] }, new[] { title }, EntityClass.FileIteration);
				ArrayList values = new ArrayList();
				foreach (PropertyInstance property in read)
					if (property.PropertyDefinitionId == title)
						values.Add(property.EntityId + "=" + property.Value);
				values.Sort();
				Assert.Equal(new[] { entities[0] + "=First", entities[1] + "=Second" }, values.ToArray());
				// The transaction is marked complete before the using block disposes it.
				transaction.SetComplete();
			}
		}
	}
}
