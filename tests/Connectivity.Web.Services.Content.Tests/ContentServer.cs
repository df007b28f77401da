/*
 * Gives the content tests their own web site to call over SOAP. The constructor prepares and
 * starts the site and stores the Administrator's ticket and user id. AddLibrary and Content wrap
 * each later call in a SecurityHeader built from those fields, and Content adds a
 * KnowledgeLibraryHeader when a library is named. Fault and Value read answers by local element
 * name, so namespaces do not matter to them. Dispose stops the host, drops every vault and library
 * database the system database lists and the system database itself, and removes the temporary
 * folder, ignoring failures.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;
using MySqlConnector;
using BackEnd.Tests;

namespace Connectivity.Web.Services.Content.Tests
{
	// A server of its own: a copy of the site whose web.config names a fresh system database
	// (contenttest_*) on the private MariaDB (BACKEND_DB_PORT, default 3330), served by the web host
	// on a free port. Its system database is made through CreateKnowledgeVaultMaster, the
	// Administrator signs in (SignIn2), and libraries are made through AddKnowledgeLibrary. The
	// databases are dropped at the end.
	public sealed class ContentServer : IDisposable
	{
		public const string ContentNs = "http://AutodeskDM/Services/ContentService/01/02/2007/";
		const string SecurityNs = "http://AutodeskDM/Services/Security/01/02/2007/";
		const string LibraryNs = "http://AutodeskDM/Services/KnowledgeLibrary/01/02/2007/";

		readonly SiteServer m_server;
		readonly string m_dir;
		readonly string m_dbPort;
		/// <summary>
		/// Set once from the SignIn2 answer; every SecurityHeader built afterwards carries them.
		/// </summary>
		string m_ticket;
		string m_userId;

		public string Host { get; private set; }
		public string SystemDatabase { get; private set; }

		public ContentServer()
		{
			string root = SiteServer.Root();
			m_dbPort = Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330";
			// The first eight hex digits of a new guid give each fixture its own system database
			// and a temp folder of the same name, for example contenttest_ followed by eight hex
			// digits.
			SystemDatabase = "contenttest_" + Guid.NewGuid().ToString("N").Substring(0, 8);
			m_dir = Path.Combine(Path.GetTempPath(), SystemDatabase);
			string site = Path.Combine(m_dir, "site");
			SiteServer.Copy(Path.Combine(root, "022_ConnectivityWebServices", "site"), site);
			string config = File.ReadAllText(Path.Combine(site, "web.config"));
			// Each Replace matches a quoted value, quotes included, so only whole attribute values
			// change. These are the database name, the address with its port, the filestore path,
			// and then any other path starting "../../", which is made absolute under root. The
			// filestore replace must come before the general "../../" one, or it would become a
			// path under root instead of the temp folder.
			config = config.Replace("\"KnowledgeVaultMaster\"", "\"" + SystemDatabase + "\"")
				.Replace("\"127.0.0.1,3330\"", "\"127.0.0.1," + m_dbPort + "\"")
				.Replace("\"../../.data/filestore\"", "\"" + Path.Combine(m_dir, "filestore") + "\"")
				.Replace("\"../../", "\"" + root + "/");
			File.WriteAllText(Path.Combine(site, "web.config"), config);

			// The host gets a free port, and Host is built from that same port once the host is
			// ready.
			int port = SiteServer.FreePort();
			m_server = new SiteServer(Path.Combine(root, "stubs", "WebHost", "bin", "Debug", "WebHost.exe"), site, port);
			// Readiness is checked before any SOAP call; the host's output goes into the message.
			if (!m_server.Ready())
				throw new Exception("web host did not start: " + Output);
			Host = "127.0.0.1:" + port;
			// The master is created as root with an empty password, the same login Dispose uses to
			// drop the databases. A fault here stops the fixture.
			XmlDocument answer = Soap("KnowledgeVaultService.asmx", "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/", "CreateKnowledgeVaultMaster",
				"<dbUser>root</dbUser><dbPassword></dbPassword>", "");
			if (Fault(answer) != null)
				throw new Exception("no system database: " + answer.OuterXml + Output);
			XmlDocument signIn = Soap("SecurityService.asmx", SecurityNs, "SignIn2", "<userName>Administrator</userName><userPassword></userPassword>", "");
			if (Fault(signIn) != null)
				throw new Exception("no sign-in: " + signIn.OuterXml);
			// Ticket and UserId are read by local name from the SignIn2 answer.
			m_ticket = Value(signIn, "Ticket");
			m_userId = Value(signIn, "UserId");
		}

		public string Output
		{
			get { return m_server.Output; }
		}

		// A new library through KnowledgeLibraryService.AddKnowledgeLibrary; its id.
		public long AddLibrary(string name)
		{
			// Each library gets a new guid and an empty partition id.
			XmlDocument answer = Soap("KnowledgeLibraryService.asmx", LibraryNs, "AddKnowledgeLibrary",
				"<libraryName>" + name + "</libraryName><libraryGuid>" + Guid.NewGuid() + "</libraryGuid><partitionId></partitionId>", SecurityHeader(LibraryNs));
			if (Fault(answer) != null)
				throw new Exception("no library: " + answer.OuterXml + Output);
			XmlElement library = (XmlElement)answer.SelectSingleNode("//*[local-name()='AddKnowledgeLibraryResult']");
			return long.Parse(library.GetAttribute("Id"));
		}

		// A ContentService call, signed in, on the library named (null: without the library header).
		public XmlDocument Content(string method, string bodyXml, string library)
		{
			string header = SecurityHeader(ContentNs);
			// A null library leaves the library header out. Tests use this for calls without a
			// library and for calls that name libraries in their body.
			if (library != null)
				header += "<KnowledgeLibraryHeader xmlns=\"" + ContentNs + "\"><KnowledgeLibrary>" + library + "</KnowledgeLibrary></KnowledgeLibraryHeader>";
			return Soap("ContentService.asmx", ContentNs, method, bodyXml, header);
		}

		string SecurityHeader(string ns)
		{
			return "<SecurityHeader xmlns=\"" + ns + "\"><Ticket>" + m_ticket + "</Ticket><UserId>" + m_userId + "</UserId></SecurityHeader>";
		}

		// The fault's error code (null when the answer is no fault).
		public static string Fault(XmlDocument answer)
		{
			// A Fault element anywhere marks the answer as a fault. Without an errorcode element,
			// the whole answer is returned so a failing test still shows it.
			if (answer.SelectSingleNode("//*[local-name()='Fault']") == null)
				return null;
			XmlNode code = answer.SelectSingleNode("//*[local-name()='errorcode']");
			return code == null ? answer.OuterXml : code.InnerText;
		}

		public static string Value(XmlNode answer, string name)
		{
			// The first element of that local name at any depth wins, whatever its namespace; null
			// when there is none.
			XmlNode node = answer.SelectSingleNode("//*[local-name()='" + name + "']");
			return node == null ? null : node.InnerText;
		}

		XmlDocument Soap(string service, string ns, string method, string bodyXml, string headerXml)
		{
			HttpWebResponse response = SiteServer.Soap("http://" + Host + "/AutodeskDM/Services/" + service, ns + method, ns, method, bodyXml, headerXml, 300000);
			XmlDocument doc = new XmlDocument();
			// The response is read to its end and disposed before the parsed document is returned.
			using (response)
			using (StreamReader reader = new StreamReader(response.GetResponseStream()))
				doc.LoadXml(reader.ReadToEnd());
			return doc;
		}

		public void Dispose()
		{
			// The web host is stopped before any of its databases are dropped.
			m_server.Dispose();
			try
			{
				using (MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + m_dbPort + ";User ID=root;Database=mysql"))
				{
					connection.Open();
					System.Collections.Generic.List<string> databases = new System.Collections.Generic.List<string>();
					// Both tables list database names in Name. If a table is missing, for example
					// when the master was never made, the inner catch skips it and the system
					// database is still dropped.
					foreach (string table in new[] { "KnowledgeVault", "KnowledgeLibrary" })
					{
						try
						{
							using (MySqlDataReader reader = new MySqlCommand("SELECT Name FROM `" + SystemDatabase + "`." + table, connection).ExecuteReader())
								while (reader.Read())
									databases.Add(reader.GetString(0));
						}
						catch (MySqlException) { }
					}
					// The system database is dropped last, after the vault and library databases
					// it listed.
					databases.Add(SystemDatabase);
					foreach (string database in databases)
						new MySqlCommand("DROP DATABASE IF EXISTS `" + database + "`", connection).ExecuteNonQuery();
				}
			}
			catch (Exception) { }
			// The temp folder with the site copy and filestore goes last; failures here are
			// ignored.
			try { Directory.Delete(m_dir, true); } catch (Exception) { }
		}
	}
}
