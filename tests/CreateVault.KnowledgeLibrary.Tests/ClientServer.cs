using System;
using System.IO;
using System.Net;
using BackEnd.Tests;
using MySqlConnector;

namespace ClientLibraries.Tests
{
	// A server of its own for the client tests: a copy of the site whose web.config names a fresh
	// system database (clienttest_*) on the private MariaDB (BACKEND_DB_PORT, default 3330) and a
	// temporary file store, served by the web host on a free port; its system database is made
	// through KnowledgeVaultService.CreateKnowledgeVaultMaster. The databases are dropped at the end.
	// BACKEND_SITE names another site folder to copy.
	public sealed class ClientServer : IDisposable
	{
		readonly SiteServer m_server;
		readonly string m_dir;
		readonly string m_dbPort;

		public string Root { get; private set; }
		public string Host { get; private set; }
		public string SystemDatabase { get; private set; }

		public ClientServer()
		{
			string root = SiteServer.Root();
			Root = root;
			m_dbPort = Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330";
			SystemDatabase = "clienttest_" + Guid.NewGuid().ToString("N").Substring(0, 8);
			m_dir = Path.Combine(Path.GetTempPath(), SystemDatabase);
			string site = Path.Combine(m_dir, "site");
			SiteServer.Copy(Environment.GetEnvironmentVariable("BACKEND_SITE") ?? Path.Combine(root, "022_ConnectivityWebServices", "site"), site);
			string config = File.ReadAllText(Path.Combine(site, "web.config"));
			config = config.Replace("\"KnowledgeVaultMaster\"", "\"" + SystemDatabase + "\"")
				.Replace("\"127.0.0.1,3330\"", "\"127.0.0.1," + m_dbPort + "\"")
				.Replace("\"../../.data/filestore\"", "\"" + Path.Combine(m_dir, "filestore") + "\"")
				.Replace("\"../../", "\"" + root + "/")
				// A 5 MB request limit: the server then refuses to send files over 4 MB whole (1101).
				.Replace("maxRequestLength=\"51200\"", "maxRequestLength=\"5120\"");
			File.WriteAllText(Path.Combine(site, "web.config"), config);

			int port = SiteServer.FreePort();
			m_server = new SiteServer(Path.Combine(root, "stubs", "WebHost", "bin", "Debug", "WebHost.exe"), site, port);
			Host = "127.0.0.1:" + port;
			try
			{
				if (!m_server.Ready())
					throw new Exception("web host did not start: " + Output);
				string answer = Soap("KnowledgeVaultService.asmx", "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/", "CreateKnowledgeVaultMaster",
					"<dbUser>root</dbUser><dbPassword></dbPassword>");
				if (answer.Contains("Fault>"))
					throw new Exception("no system database: " + answer + Output);
			}
			catch (Exception)
			{
				// xunit disposes no fixture whose constructor failed.
				Dispose();
				throw;
			}
		}

		// A new vault (its database is named after it, so the name starts with the system database's).
		public string CreateVault(string suffix)
		{
			string name = SystemDatabase + suffix;
			string ticket = Soap("SecurityService.asmx", "http://AutodeskDM/Services/Security/01/02/2007/", "SignIn2",
				"<userName>Administrator</userName><userPassword></userPassword>");
			int start = ticket.IndexOf("<Ticket>"), end = ticket.IndexOf("</Ticket>");
			if (start < 0)
				throw new Exception("no sign-in: " + ticket);
			string header = "<SecurityHeader xmlns=\"http://AutodeskDM/Services/KnowledgeVault/01/02/2007/\">" +
				ticket.Substring(start, end + 9 - start) + "</SecurityHeader>";
			string answer = Soap("KnowledgeVaultService.asmx", "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/", "AddKnowledgeVault",
				"<vaultName>" + name + "</vaultName>", header);
			if (answer.Contains("Fault>"))
				throw new Exception("no vault: " + answer + Output);
			return name;
		}

		public string Output
		{
			get { return m_server.Output; }
		}

		// Posts a SOAP 1.1 request; returns the answer's envelope (a fault too).
		public string Soap(string service, string ns, string method, string bodyXml, string headerXml = "")
		{
			using (HttpWebResponse response = SiteServer.Soap("http://" + Host + "/AutodeskDM/Services/" + service, ns + method, ns, method, bodyXml, headerXml, 300000))
			using (StreamReader reader = new StreamReader(response.GetResponseStream()))
				return reader.ReadToEnd();
		}

		public void Dispose()
		{
			m_server.Dispose();
			try
			{
				using (MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + m_dbPort + ";User ID=root;Database=mysql"))
				{
					connection.Open();
					MySqlCommand list = new MySqlCommand("SELECT Name FROM `" + SystemDatabase + "`.KnowledgeVault", connection);
					System.Collections.Generic.List<string> databases = new System.Collections.Generic.List<string>();
					try
					{
						using (MySqlDataReader reader = list.ExecuteReader())
							while (reader.Read())
								databases.Add(reader.GetString(0));
					}
					catch (MySqlException) { }
					databases.Add(SystemDatabase);
					foreach (string database in databases)
						new MySqlCommand("DROP DATABASE IF EXISTS `" + database + "`", connection).ExecuteNonQuery();
				}
			}
			catch (Exception) { }
			try { Directory.Delete(m_dir, true); } catch (Exception) { }
		}
	}
}
