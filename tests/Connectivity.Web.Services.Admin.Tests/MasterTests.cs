using System;
using System.IO;
using System.Threading;
using System.Xml;
using MySqlConnector;
using Xunit;
using static Connectivity.Web.Services.Admin.Tests.AdminServer;

namespace Connectivity.Web.Services.Admin.Tests
{
	// The master (system) database of a new install, made through KnowledgeVaultService.
	[Collection("server")]
	public class MasterTests
	{
		readonly AdminServer m_server;

		public MasterTests(AdminServer server)
		{
			m_server = server;
		}

		[Fact]
		public void CreateKnowledgeVaultMaster_makes_the_master_with_its_logins_and_seed()
		{
			Assert.False(m_server.ExistedBeforeCreate);
			XmlDocument answer = m_server.Call("KnowledgeVaultService.asmx", VaultNs, "DoesKnowledgeVaultMasterExist", DbAdmin);
			Assert.Equal("true", Text(answer, "DoesKnowledgeVaultMasterExistResult"));
			// The system login of web.config was made by the create (and owns the master), the site login by the site's entry.
			Assert.Equal(1L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM mysql.user WHERE User = '" + m_server.SystemUser + "' AND Host = '%'")));
			Assert.Equal(1L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM mysql.user WHERE User = '" + m_server.SiteUser + "' AND Host = '%'")));
			Assert.Equal("Administrator", m_server.Scalar("SELECT Name FROM `" + m_server.SystemDatabase + "`.Role"));
			// CreateSQLLogin grants the SQL Server permissions VIEW SERVER STATE / VIEW ANY DEFINITION as PROCESS / SHOW VIEW.
			Assert.Equal(2L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM information_schema.USER_PRIVILEGES WHERE GRANTEE = \"'" + m_server.SystemUser + "'@'%'\" AND PRIVILEGE_TYPE IN ('PROCESS', 'SHOW VIEW')")));
		}

		[Fact]
		public void Master_calls_refuse_a_wrong_admin_password_and_a_second_create()
		{
			// CoreErrCodes.InvalidAdminDbLogin (131): the refused login is MariaDB's 1045, SQL Server's 18456.
			Assert.Equal("131", m_server.Fault("KnowledgeVaultService.asmx", VaultNs, "DoesKnowledgeVaultMasterExist", "<dbUser>root</dbUser><dbPassword>wrong</dbPassword>"));
			Assert.Equal("131", m_server.Fault("KnowledgeVaultService.asmx", VaultNs, "CreateKnowledgeVaultMaster", "<dbUser>root</dbUser><dbPassword>wrong</dbPassword>"));
			// CoreErrCodes.CreateSystemMasterDatabase (114): the database exists.
			Assert.Equal("114", m_server.Fault("KnowledgeVaultService.asmx", VaultNs, "CreateKnowledgeVaultMaster", DbAdmin));
		}

		[Fact]
		public void UpdateDatabaseLogins_gives_the_logins_their_configured_passwords_again()
		{
			foreach (string host in new[] { "%", "localhost", "127.0.0.1" })
				m_server.Scalar("ALTER USER '" + m_server.SystemUser + "'@'" + host + "' IDENTIFIED BY 'changed'");
			m_server.Call("KnowledgeVaultService.asmx", VaultNs, "UpdateDatabaseLogins", DbAdmin);

			// The configured password (web.config) opens the master again.
			using (MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + m_server.DbPort + ";User ID=" + m_server.SystemUser +
				";Password=pw-" + m_server.Suffix + ";Database=" + m_server.SystemDatabase))
			{
				connection.Open();
			}
			Assert.Contains("<UserId>", m_server.SignIn("Administrator", ""));
		}

		// The master records every product of the site's web.config, as its compatibility check counts them.
		[Fact]
		public void Compatibility_with_the_master_is_equal_to_the_system()
		{
			XmlDocument answer = m_server.Call("KnowledgeVaultService.asmx", VaultNs, "GetSiteCompatibilityWithKnowledgeMaster", "");
			Assert.Equal("EqualToSystem", Attribute(answer, "GetSiteCompatibilityWithKnowledgeMasterResult", "Status"));
			answer = m_server.Call("InformationService.asmx", InformationNs, "GetSystemProducts", "");
			Assert.Equal(new[] { "Connectivity.Content", "Connectivity.Document" }, Attributes(answer, "Product", "ProductName").ToArray());
		}

		[Fact]
		public void Global_enables_the_current_site_when_the_application_starts()
		{
			string site = "`" + m_server.SystemDatabase + "`.Site";
			m_server.Scalar("UPDATE " + site + " SET Enabled = 0");
			// A changed web.config makes ASP.NET start the application again (Application_Start).
			File.SetLastWriteTimeUtc(Path.Combine(m_server.SiteFolder, "web.config"), DateTime.UtcNow);
			for (int i = 0; i < 60 && Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + site + " WHERE Enabled = 1")) == 0; i++)
			{
				Thread.Sleep(500);
				XmlDocument answer;
				m_server.Soap("InformationService.asmx", InformationNs, "GetServerName", "", out answer);
			}
			Assert.Equal(1L, Convert.ToInt64(m_server.Scalar("SELECT COUNT(*) FROM " + site + " WHERE Enabled = 1")));
		}
	}
}
