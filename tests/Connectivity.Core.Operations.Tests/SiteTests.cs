using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Services.Protocols;
using System.Xml;
using Xunit;

using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Replication.SiteServiceProxy;
using Connectivity.Core.Security;
using Connectivity.Core.Services;
using Connectivity.Core.Util;
using Connectivity.Proxies.Utils;
using static Connectivity.Core.Operations.Tests.OperationsServer;

namespace Connectivity.Core.Operations.Tests
{
	// The site: EntityDataCommandRequest.aspx, the site service as a replicating site calls it (the
	// generated SiteServiceWse, signed with the site's key) and the replication job running a schedule.
	// Multi-Site has no key here, so this server is the only site: replication finds nothing elsewhere.
	[Collection("server")]
	public class SiteTests
	{
		const string ReplicationJob = "d313d634-da61-4d7e-b750-cb07e20998e9";
		readonly OperationsServer m_server;

		public SiteTests(OperationsServer server)
		{
			m_server = server;
		}

		[Fact]
		public void EntityDataCommandRequest_returns_its_acr_document()
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(m_server.BaseUrl + "EntityDataCommandRequest.aspx?Vault=Main&ObjectID=Bracket.ipt&ObjectType=File&Command=Select");
			using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
			{
				Assert.Equal("application/acr", response.ContentType);
				Assert.Contains("filename=EntityDataCommandRequest.acr", response.Headers["content-disposition"]);
				XmlDocument acr = new XmlDocument();
				acr.Load(response.GetResponseStream());
				Assert.Equal("ADM", acr.DocumentElement.LocalName);
				Assert.Equal(new Uri(m_server.BaseUrl).Authority, Text(acr, "Server"));
				Assert.Equal("Main", Text(acr, "Vault"));
				Assert.Equal("File", acr.SelectSingleNode("//*[local-name()='Operation']/@ObjectType").Value);
				Assert.Equal("Bracket.ipt", Text(acr, "ObjectID"));
				Assert.Equal("Select", Text(acr, "Command"));
			}
		}

		[Fact]
		public void A_site_signs_in_with_its_key_downloads_ranges_and_the_replication_job_runs_the_schedule()
		{
			string vault = m_server.Vault("rp");
			KnowledgeVault kv;
			CryptoExchange siteKey;
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				KnowledgeVaultService vaults = new KnowledgeVaultService();
				kv = vaults.GetKnowledgeVaultByName(vault);
				// As Replicator does: the site's key, its public half published on the site's row.
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
					siteKey = Sites.CreateSiteCryptographer();
			}
			using (SystemPrincipal.Assign(SignIn("Administrator", "", vault)))
			using (Transaction transaction = new Transaction(TransactionReqs.Requires, DatabaseReqs.RequiresVault))
			{
				ResourceStore.StoreResource(kv, new MemoryStream(Encoding.ASCII.GetBytes("0123456789")), new Resource(77, 78, 1, "ipt"), DateTime.UtcNow);
				transaction.SetComplete();
			}

			SiteServiceWse site = new SiteServiceWse();
			site.Url = m_server.BaseUrl + "SiteService.asmx";
			byte[] data = Guid.NewGuid().ToByteArray();
			// SecurityErrCodes.UserIsDisabled (304): the site's signature of other data; a signature of
			// another key does not even decrypt (refused too).
			Assert.Equal("304", SoapExceptionParser.GetErrorCode(Assert.Throws<SoapException>(() => site.SignInSite(Environment.MachineName, data, siteKey.Sign(Guid.NewGuid().ToByteArray()), kv.VaultGuid))));
			Assert.Throws<SoapException>(() => site.SignInSite(Environment.MachineName, data, CryptoExchange.Generate().Sign(data), kv.VaultGuid));
			Assert.Null(site.SecurityHeaderValue);

			site.SignInSite(Environment.MachineName, data, siteKey.Sign(data), kv.VaultGuid);
			Assert.False(string.IsNullOrEmpty(site.SecurityHeaderValue.Ticket));
			Assert.Equal("0123", Encoding.ASCII.GetString(site.DownloadResource(77, 78, 1, "ipt", 0, 3)));
			Assert.Equal("89", Encoding.ASCII.GetString(site.DownloadResource(77, 78, 1, "ipt", 8, 11)));
			// Past the end nothing; a range that ends before it starts is CoreErrCodes.ResourcePartInvalidByteRange
			// (203), the code Replicator's part loop ends on.
			Assert.Empty(site.DownloadResource(77, 78, 1, "ipt", 10, 19));
			Assert.Equal("203", SoapExceptionParser.GetErrorCode(Assert.Throws<SoapException>(() => site.DownloadResource(77, 78, 1, "ipt", 5, 3))));

			// A replication due now, run by the job over SOAP: this site holds every resource.
			using (SystemPrincipal.Assign(SignIn("Administrator", "")))
			{
				KnowledgeVaultService vaults = new KnowledgeVaultService();
				vaults.ReplicateNow(Environment.MachineName, kv.VaultGuid, false);
				// The one site holds the stored resource, which no other site has.
				Assert.True(vaults.PossessesUnreplicatedResources(Environment.MachineName, kv.VaultGuid));
			}
			m_server.Call("JobService.asmx", JobNs, "ExecuteJob", "<jobId>" + ReplicationJob + "</jobId>");
			object last = null;
			for (int i = 0; i < 100 && (last == null || last is DBNull); i++, Thread.Sleep(100))
				last = m_server.Scalar("SELECT LastReplication FROM " + m_server.SystemDatabase + ".VaultSite WHERE VaultGuid = '" + kv.VaultGuid + "'");
			Assert.IsType<DateTime>(last);
			Assert.Equal(0L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + m_server.SystemDatabase + ".ReplicationSchedule WHERE VaultGuid = '" + kv.VaultGuid + "'")));
		}

		// Two servers on 127.0.0.1: this one and a second copy of the site on its own port with a system
		// database of its own, made as a fresh server makes it. A site is named by its machine's name
		// (Sites.GetSiteName), so each master holds this machine as its one site, at its own server's
		// port (connectivity.web/server). Multi-Site has no key: a replicating site's signed sign-in at
		// the second server is refused there, and a site that is not in a master can't join it.
		[Fact]
		public void A_second_server_is_its_own_single_site_and_a_site_joining_a_master_is_refused()
		{
			string master = m_server.Prefix + "b_kvm";
			string folder = Path.Combine(Path.GetDirectoryName(m_server.SiteFolder), "b", "site");
			string machine = Environment.MachineName;
			int port;
			using (BackEnd.Tests.SiteServer second = m_server.StartSite(folder, master, 25, out port))
			{
				string url = "http://127.0.0.1:" + port + "/AutodeskDM/Services/";
				using (HttpWebResponse created = BackEnd.Tests.SiteServer.Soap(url + "KnowledgeVaultService.asmx", VaultNs + "CreateKnowledgeVaultMaster", VaultNs, "CreateKnowledgeVaultMaster", "<dbUser>root</dbUser><dbPassword></dbPassword>", "", 300000))
					Assert.True(created.StatusCode == HttpStatusCode.OK, second.Output);
				Assert.Equal(machine + ":" + new Uri(m_server.BaseUrl).Port, m_server.Scalar("SELECT GROUP_CONCAT(CONCAT(Server, ':', Port)) FROM " + m_server.SystemDatabase + ".Site"));
				Assert.Equal(machine + ":" + port, m_server.Scalar("SELECT GROUP_CONCAT(CONCAT(Server, ':', Port)) FROM " + master + ".Site"));

				// Replicator's sign-in (the generated client, signed with this site's key, published in this
				// master) at the second server: the site's row in that master holds no key (the second
				// server publishes its own when it replicates), which doesn't even read as a key: refused
				// (a plain fault, code 0), no ticket.
				string vault = m_server.Vault("rp");
				KnowledgeVault kv;
				CryptoExchange siteKey;
				using (SystemPrincipal.Assign(SignIn("Administrator", "")))
				{
					KnowledgeVaultService vaults = new KnowledgeVaultService();
					kv = vaults.GetKnowledgeVaultByName(vault);
					using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
						siteKey = Sites.CreateSiteCryptographer();
				}
				byte[] data = Guid.NewGuid().ToByteArray();
				Assert.Equal("refused 0", InSite.Apart().SignInSite(url + "SiteService.asmx", machine, data, siteKey.Sign(data), kv.VaultGuid));

				// In the second server's application: the site taken out of its master is a nonmember,
				// and adding it again as a joining site does is refused without the Multi-Site key.
				Assert.Equal(new[] { "Member", "Nonmember", "FeatureNotAvailable", "Multi-Site", "0" },
					InSite.Open(folder).LeaveAndJoin("Administrator", "", "root", ""));
			}
		}
	}
}
