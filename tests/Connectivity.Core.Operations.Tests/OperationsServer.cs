using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web.Hosting;
using System.Web.Services.Protocols;
using System.Xml;
using MySqlConnector;
using Xunit;
using BackEnd.Tests;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Replication.SiteServiceProxy;
using Connectivity.Core.Security;
using Connectivity.Core.Services;
using Connectivity.Proxies.Utils;

namespace Connectivity.Core.Operations.Tests
{
	// A server of the tests' own: a copy of the site whose web.config names the system database of
	// App.config (opstest_<suffix>_kvm, set in this process too), a temporary file store, the site's products and resource handler, and outgoing mail to a
	// loopback SMTP listener of the tests (Mails); served by the web host on a free port. The master
	// is made through KnowledgeVaultService.CreateKnowledgeVaultMaster. The tests call the services
	// in-process too (the same system database). Its databases are dropped at the end.
	public sealed class OperationsServer : IDisposable
	{
		// opstest_<suffix>_*: the system database, its vaults.
		public readonly string Prefix = "opstest_" + Guid.NewGuid().ToString("N").Substring(0, 6) + "_";
		public string SystemDatabase { get { return Prefix + "kvm"; } }
		public const string VaultNs = "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/";
		public const string SecurityNs = "http://AutodeskDM/Services/Security/01/02/2007/";
		public const string JobNs = "http://AutodeskDM/Services/Job/01/02/2007/";
		public const string SiteNs = "http://AutodeskDM/Services/Site/01/02/2007/";

		readonly SiteServer m_server;
		readonly string m_dir;
		readonly TcpListener m_smtp;
		readonly List<string> m_mails = new List<string>();

		public string SiteFolder { get; private set; }
		public string BaseUrl { get; private set; }
		public string DbPort { get; private set; }
		public string Root { get; private set; }

		public OperationsServer()
		{
			Root = SiteServer.Root();
			DbPort = Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330";
			// App.config's scripts store (Scripts, with Migration/) is taken from the current folder.
			Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
			// In this process too (App.config names a placeholder).
			Connectivity.Core.Util.DatabaseConfiguration.Instance().SystemDatabase.Name = SystemDatabase;
			// The resource handlers (App.config's, the site's) are read once, here.
			Connectivity.Core.Util.ResourceConfig.Instance();
			m_smtp = new TcpListener(IPAddress.Loopback, 0);
			m_smtp.Start();
			new Thread(ServeSmtp) { IsBackground = true }.Start();

			m_dir = Path.Combine(Path.GetTempPath(), SystemDatabase);
			SiteFolder = Path.Combine(m_dir, "site");
			int port;
			m_server = StartSite(SiteFolder, SystemDatabase, ((IPEndPoint)m_smtp.LocalEndpoint).Port, out port);
			BaseUrl = "http://127.0.0.1:" + port + "/AutodeskDM/Services/";

			XmlDocument answer;
			if (Soap("KnowledgeVaultService.asmx", VaultNs, "CreateKnowledgeVaultMaster", "<dbUser>root</dbUser><dbPassword></dbPassword>", out answer) != HttpStatusCode.OK)
				throw new Exception("no system database: " + answer.OuterXml + Output);
		}

		// A copy of the site in the folder, its web.config naming the system database, this MariaDB,
		// the file store beside it, the SMTP port and the site's own port; served by the web host.
		public SiteServer StartSite(string folder, string systemDatabase, int smtpPort, out int port)
		{
			SiteServer.Copy(Path.Combine(Root, "022_ConnectivityWebServices", "site"), folder);
			port = SiteServer.FreePort();
			string config = File.ReadAllText(Path.Combine(folder, "web.config"));
			config = Regex.Replace(config, "<systemDatabase value=\"[^\"]*\"", "<systemDatabase value=\"" + systemDatabase + "\"");
			config = Regex.Replace(config, "<server value=\"127.0.0.1,\\d+\"", "<server value=\"127.0.0.1," + DbPort + "\"");
			config = Regex.Replace(config, "<systemFileStore value=\"[^\"]*\"", "<systemFileStore value=\"" + Path.Combine(Path.GetDirectoryName(folder), "filestore") + "\"");
			config = Regex.Replace(config, "<smtpserver name=\"127.0.0.1\" port=\"\\d+\"", "<smtpserver name=\"127.0.0.1\" port=\"" + smtpPort + "\"");
			// The site's port (connectivity.web/server, kept on the site's row): where other sites reach it.
			config = Regex.Replace(config, "<server port=\"\\d+\"", "<server port=\"" + port + "\"");
			config = config.Replace("\"../../", "\"" + Root + "/");
			File.WriteAllText(Path.Combine(folder, "web.config"), config);

			SiteServer server = new SiteServer(typeof(WebHost.Program).Assembly.Location, folder, port);
			if (!server.Ready())
				throw new Exception("web host did not start: " + server.Output);
			return server;
		}

		public string Output
		{
			get { return m_server.Output; }
		}

		// The mails the SMTP listener took (headers and body as sent).
		public List<string> Mails
		{
			get { lock (m_mails) return new List<string>(m_mails); }
		}

		// A plain SMTP server on the loopback: takes every mail, keeps its DATA.
		void ServeSmtp()
		{
			while (true)
			{
				TcpClient client;
				try { client = m_smtp.AcceptTcpClient(); }
				catch (Exception) { return; }
				using (client)
				using (NetworkStream stream = client.GetStream())
				{
					StreamReader reader = new StreamReader(stream, Encoding.ASCII);
					StreamWriter writer = new StreamWriter(stream, Encoding.ASCII) { AutoFlush = true, NewLine = "\r\n" };
					writer.WriteLine("220 localhost");
					StringBuilder data = null;
					string line;
					while ((line = reader.ReadLine()) != null)
					{
						if (data != null)
						{
							if (line == ".")
							{
								lock (m_mails) m_mails.Add(data.ToString());
								data = null;
								writer.WriteLine("250 ok");
							}
							else
								data.AppendLine(line);
							continue;
						}
						string command = line.ToUpperInvariant();
						if (command.StartsWith("DATA"))
						{
							data = new StringBuilder();
							writer.WriteLine("354 go on");
						}
						else if (command.StartsWith("QUIT"))
						{
							writer.WriteLine("221 bye");
							break;
						}
						else
							writer.WriteLine("250 ok");
					}
				}
			}
		}

		public static string Text(XmlNode doc, string localName)
		{
			XmlNode node = doc.SelectSingleNode("//*[local-name()='" + localName + "']");
			return node == null ? null : node.InnerText;
		}

		public static List<string> Attributes(XmlNode doc, string localName, string attribute)
		{
			List<string> values = new List<string>();
			foreach (XmlNode node in doc.SelectNodes("//*[local-name()='" + localName + "']/@" + attribute))
				values.Add(node.Value);
			return values;
		}

		// Posts a SOAP 1.1 request (with a header when given) and returns the status and the envelope.
		public HttpStatusCode Soap(string service, string ns, string method, string bodyXml, out XmlDocument answer, string headerXml = "")
		{
			HttpWebResponse response = SiteServer.Soap(BaseUrl + service, ns + method, ns, method, bodyXml, headerXml, 300000);
			using (response)
			{
				answer = new XmlDocument();
				answer.Load(response.GetResponseStream());
				return response.StatusCode;
			}
		}

		public XmlDocument Call(string service, string ns, string method, string bodyXml, string headerXml = "")
		{
			XmlDocument answer;
			HttpStatusCode status = Soap(service, ns, method, bodyXml, out answer, headerXml);
			Assert.True(status == HttpStatusCode.OK, method + ": " + answer.OuterXml);
			return answer;
		}

		// The error code (ExceptionEncoder's sl:errorcode) of a call that must fail.
		public string Fault(string service, string ns, string method, string bodyXml, string headerXml = "")
		{
			XmlDocument answer;
			HttpStatusCode status = Soap(service, ns, method, bodyXml, out answer, headerXml);
			Assert.True(status == HttpStatusCode.InternalServerError, method + ": " + answer.OuterXml);
			return Text(answer, "errorcode");
		}

		// A SecurityHeader (in the service's namespace) with the ticket of a SOAP sign-in.
		public string Header(string ns, string user, string password, string vault = null)
		{
			XmlDocument answer = vault == null
				? Call("SecurityService.asmx", SecurityNs, "SignIn2", "<userName>" + user + "</userName><userPassword>" + password + "</userPassword>")
				: Call("SecurityService.asmx", SecurityNs, "SignIn", "<userName>" + user + "</userName><userPassword>" + password + "</userPassword><knowledgeVault>" + vault + "</knowledgeVault>");
			return "<SecurityHeader xmlns=\"" + ns + "\"><Ticket>" + Text(answer, "Ticket") + "</Ticket><UserId>" + Text(answer, "UserId") + "</UserId></SecurityHeader>";
		}

		// An in-process sign-in as the code makes it (SecurityService under an anonymous principal);
		// the token is then assigned to the thread by the caller.
		public static Token SignIn(string user, string password, string vault = null)
		{
			SecurityService security = new SecurityService();
			using (SystemPrincipal.Assign())
				return vault == null ? security.SignIn(user, password) : security.SignIn(user, password, vault);
		}

		// Adds a vault over SOAP (as the administrator) once; its name is opstest_<name>.
		public string Vault(string name)
		{
			string vault = Prefix + name;
			if (Convert.ToInt64(Scalar("SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = '" + vault + "'")) == 0)
				Call("KnowledgeVaultService.asmx", VaultNs, "AddKnowledgeVault", "<vaultName>" + vault + "</vaultName>", Header(VaultNs, "Administrator", ""));
			return vault;
		}

		public object Scalar(string sql)
		{
			using (MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + DbPort + ";User ID=root;Password="))
			{
				connection.Open();
				return new MySqlCommand(sql, connection).ExecuteScalar();
			}
		}

		void DropDatabases()
		{
			List<string> names = new List<string>();
			using (MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + DbPort + ";User ID=root;Password="))
			{
				connection.Open();
				using (MySqlDataReader reader = new MySqlCommand("SELECT SCHEMA_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME LIKE '" + Prefix.Replace("_", "\\_") + "%'", connection).ExecuteReader())
					while (reader.Read())
						names.Add(reader.GetString(0));
				foreach (string name in names)
					new MySqlCommand("DROP DATABASE IF EXISTS `" + name + "`", connection).ExecuteNonQuery();
			}
		}

		public void Dispose()
		{
			m_server.Dispose();
			m_smtp.Stop();
			try { DropDatabases(); } catch (Exception) { }
			try { Directory.Delete(m_dir, true); } catch (Exception) { }
		}
	}

	// Calls made in a site's application (ASP.NET's domain over the site's folder, as the web host
	// makes it), where the code's web services' folder is the site's: a caller inside the site.
	public class InSite : MarshalByRefObject
	{
		public static InSite Open(string siteFolder)
		{
			string assembly = typeof(InSite).Assembly.Location;
			File.Copy(assembly, Path.Combine(siteFolder, "bin", Path.GetFileName(assembly)), true);
			return Apart().Create(siteFolder);
		}

		// One in a plain domain of its own, for calls that take over the configuration system of
		// their domain (ASP.NET's start-up, a SOAP client's first call: Mono's web configuration then
		// answers, and the tests' in-process calls would no longer read App.config).
		public static InSite Apart()
		{
			AppDomain domain = AppDomain.CreateDomain("InSite", null, AppDomain.CurrentDomain.SetupInformation);
			return (InSite)domain.CreateInstanceAndUnwrap(typeof(InSite).Assembly.FullName, typeof(InSite).FullName);
		}

		public InSite Create(string siteFolder)
		{
			return (InSite)ApplicationHost.CreateApplicationHost(typeof(InSite), "/AutodeskDM/Services", siteFolder);
		}

		// A site's signed sign-in at a server through the generated client, as Replicator signs in:
		// the ticket, or the error code of the refusal.
		public string SignInSite(string url, string site, byte[] data, byte[] signature, Guid vaultGuid)
		{
			SiteServiceWse service = new SiteServiceWse();
			service.Url = url;
			try
			{
				service.SignInSite(site, data, signature, vaultGuid);
				return service.SecurityHeaderValue.Ticket;
			}
			catch (SoapException e)
			{
				return "refused " + SoapExceptionParser.GetErrorCode(e);
			}
		}

		// ConfigService: reads the execution timeout (web.config's httpRuntime), sets another, reads it back.
		public string[] SetExecutionTimeout(string user, string password, string seconds)
		{
			ConfigService config = new ConfigService();
			using (SystemPrincipal.Assign(OperationsServer.SignIn(user, password)))
			{
				string before = config.GetConnectionParameter().ExecutionTimeout;
				config.SetConnectionParameter(new ConnectionParameter(seconds));
				return new[] { before, config.GetConnectionParameter().ExecutionTimeout };
			}
		}

		// KnowledgeMasterService as the site's administrator (with the database administrator's
		// login): this machine's membership, then the site taken out of the master, then the site
		// added again as a joining site adds itself. The membership before and after, and the
		// refusal's code and arguments.
		public string[] LeaveAndJoin(string user, string password, string dbUser, string dbPassword)
		{
			KnowledgeMasterService master = new KnowledgeMasterService();
			using (SystemPrincipal principal = SystemPrincipal.Assign(OperationsServer.SignIn(user, password)))
			{
				principal.AllowDatabaseAdmin(new DatabaseAuth(dbUser, dbPassword));
				string before = master.GetSiteMembership().ToString();
				master.RemoveSite(Sites.GetSiteName());
				string after = master.GetSiteMembership().ToString();
				try
				{
					master.AddSite();
					return new[] { before, after, "added" };
				}
				catch (EncodableException e)
				{
					return new[] { before, after, e.Code.ToString(), string.Join(",", e.Params), master.GetAllSites().Count.ToString() };
				}
			}
		}
	}

	[CollectionDefinition("server")]
	public class ServerCollection : ICollectionFixture<OperationsServer>
	{
	}
}
