using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using MySqlConnector;
using Xunit;
using BackEnd.Tests;

namespace Connectivity.Web.Services.Admin.Tests
{
	// A new install of its own: a copy of the site whose web.config names a fresh system database
	// (admintest_*), its own system and site logins and a temporary file store on the private MariaDB
	// (BACKEND_DB_PORT, default 3330), with the site's products, served by the web host on a free port. The master is made as a new install makes it:
	// KnowledgeVaultService.CreateKnowledgeVaultMaster with the database administrator's login.
	// Databases and logins whose names hold the suffix are dropped at the end.
	public sealed class AdminServer : IDisposable
	{
		public const string VaultNs = "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/";
		public const string SecurityNs = "http://AutodeskDM/Services/Security/01/02/2007/";
		public const string AdminNs = "http://AutodeskDM/Services/AdminService/01/02/2007/";
		public const string LibraryNs = "http://AutodeskDM/Services/KnowledgeLibrary/01/02/2007/";
		public const string InformationNs = "http://AutodeskDM/Services/InformationService";
		public const string DbAdmin = "<dbUser>root</dbUser><dbPassword></dbPassword>";

		readonly SiteServer m_server;
		readonly string m_dir;

		public string Suffix { get; private set; }
		public string SystemDatabase { get; private set; }
		public string SystemUser { get; private set; }
		public string SiteUser { get; private set; }
		public string SiteFolder { get; private set; }
		public string BaseUrl { get; private set; }
		public string DbPort { get; private set; }
		public bool ExistedBeforeCreate { get; private set; }

		public AdminServer()
		{
			string root = SiteServer.Root();
			DbPort = Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330";
			Suffix = Guid.NewGuid().ToString("N").Substring(0, 8);
			SystemDatabase = "admintest_" + Suffix;
			SystemUser = "admsys_" + Suffix;
			SiteUser = "admsite_" + Suffix;
			m_dir = Path.Combine(Path.GetTempPath(), SystemDatabase);
			SiteFolder = Path.Combine(m_dir, "site");
			SiteServer.Copy(Path.Combine(root, "022_ConnectivityWebServices", "site"), SiteFolder);
			string config = File.ReadAllText(Path.Combine(SiteFolder, "web.config"));
			config = Regex.Replace(config, "<systemDatabase value=\"[^\"]*\"", "<systemDatabase value=\"" + SystemDatabase + "\"");
			config = Regex.Replace(config, "<systemSecurity user=\"[^\"]*\" password=\"[^\"]*\"", "<systemSecurity user=\"" + SystemUser + "\" password=\"pw-" + Suffix + "\"");
			config = Regex.Replace(config, "<siteSecurity user=\"[^\"]*\" password=\"[^\"]*\"", "<siteSecurity user=\"" + SiteUser + "\" password=\"pw-" + Suffix + "\"");
			config = Regex.Replace(config, "<server value=\"127.0.0.1,\\d+\"", "<server value=\"127.0.0.1," + DbPort + "\"");
			config = Regex.Replace(config, "<systemFileStore value=\"[^\"]*\"", "<systemFileStore value=\"" + Path.Combine(m_dir, "filestore") + "\"");
			config = config.Replace("\"../../", "\"" + root + "/");
			File.WriteAllText(Path.Combine(SiteFolder, "web.config"), config);

			int port = SiteServer.FreePort();
			m_server = new SiteServer(typeof(WebHost.Program).Assembly.Location, SiteFolder, port);
			BaseUrl = "http://127.0.0.1:" + port + "/AutodeskDM/Services/";
			try
			{
				if (!m_server.Ready())
					throw new Exception("web host did not start: " + Output);
				XmlDocument answer;
				ExistedBeforeCreate = Soap("KnowledgeVaultService.asmx", VaultNs, "DoesKnowledgeVaultMasterExist", DbAdmin, out answer) == HttpStatusCode.OK &&
					Text(answer, "DoesKnowledgeVaultMasterExistResult") == "true";
				if (Soap("KnowledgeVaultService.asmx", VaultNs, "CreateKnowledgeVaultMaster", DbAdmin, out answer) != HttpStatusCode.OK)
					throw new Exception("no system database: " + answer.OuterXml + Output);
			}
			catch (Exception)
			{
				// xunit does not dispose a fixture whose constructor failed.
				Dispose();
				throw;
			}
		}

		public string Output
		{
			get { return m_server.Output; }
		}

		public static string Text(XmlNode doc, string localName)
		{
			XmlNode node = doc.SelectSingleNode("//*[local-name()='" + localName + "']");
			return node == null ? null : node.InnerText;
		}

		public static string Attribute(XmlNode doc, string localName, string attribute)
		{
			XmlNode node = doc.SelectSingleNode("//*[local-name()='" + localName + "']/@" + attribute);
			return node == null ? null : node.Value;
		}

		public static List<string> Attributes(XmlNode doc, string localName, string attribute)
		{
			List<string> values = new List<string>();
			foreach (XmlNode node in doc.SelectNodes("//*[local-name()='" + localName + "']/@" + attribute))
				values.Add(node.Value);
			return values;
		}

		public static string Longs(params long[] values)
		{
			StringBuilder xml = new StringBuilder();
			foreach (long value in values)
				xml.Append("<long>").Append(value).Append("</long>");
			return xml.ToString();
		}

		public static string Strings(params string[] values)
		{
			StringBuilder xml = new StringBuilder();
			foreach (string value in values)
				xml.Append("<string>").Append(value).Append("</string>");
			return xml.ToString();
		}

		// Posts a SOAP 1.1 request (with a header when given) and returns the status and the envelope.
		public HttpStatusCode Soap(string service, string ns, string method, string bodyXml, out XmlDocument answer, string headerXml = "")
		{
			HttpWebResponse response = SiteServer.Soap(BaseUrl + service, ns + (ns.EndsWith("/") ? "" : "/") + method, ns, method, bodyXml, headerXml, 300000);
			using (response)
			{
				answer = new XmlDocument();
				answer.Load(response.GetResponseStream());
				return response.StatusCode;
			}
		}

		// The answer of a call that must succeed.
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

		// Signs in (SignIn2, or SignIn into a vault) and returns the returned ticket and user id
		// as the inner XML of a SecurityHeader.
		public string SignIn(string user, string password, string vault = null)
		{
			XmlDocument answer = vault == null
				? Call("SecurityService.asmx", SecurityNs, "SignIn2", "<userName>" + user + "</userName><userPassword>" + password + "</userPassword>")
				: Call("SecurityService.asmx", SecurityNs, "SignIn", "<userName>" + user + "</userName><userPassword>" + password + "</userPassword><knowledgeVault>" + vault + "</knowledgeVault>");
			return "<Ticket>" + Text(answer, "Ticket") + "</Ticket><UserId>" + Text(answer, "UserId") + "</UserId>";
		}

		// The SecurityHeader of a service (each service declares it in its own namespace).
		public static string Header(string ns, string ticketAndUser)
		{
			return "<SecurityHeader xmlns=\"" + ns + "\">" + ticketAndUser + "</SecurityHeader>";
		}

		public MySqlConnection Connect()
		{
			MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + DbPort + ";User ID=root;Password=");
			connection.Open();
			return connection;
		}

		public object Scalar(string sql)
		{
			using (MySqlConnection connection = Connect())
				return new MySqlCommand(sql, connection).ExecuteScalar();
		}

		public void Dispose()
		{
			m_server.Dispose();
			try
			{
				using (MySqlConnection connection = Connect())
					SiteDatabases.DropBySuffix(connection, Suffix);
			}
			catch (Exception) { }
			try { Directory.Delete(m_dir, true); } catch (Exception) { }
		}
	}

	[CollectionDefinition("server")]
	public class ServerCollection : ICollectionFixture<AdminServer>
	{
	}
}
