/*
 * Starts one throwaway web-service site and gives tests helpers to call its SOAP endpoints. The
 * constructor copies the site and rewrites its web.config so the system database, logins, file
 * store and scripts all carry a random suffix. It then starts the host on a free port, creates the
 * master, signs in, adds a vault, and signs in again to build the vault's security header. Every
 * helper posts through Soap, which loads the reply as XML whatever the status. Call and Doc assert
 * success, while DocFault expects a 500 fault and returns its errorcode. Dispose stops the host
 * and, unless DOCTEST_KEEP is set, drops the suffixed databases and deletes the temp directory.
 */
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

namespace Connectivity.Web.Services.Document.Tests
{
	// A new install of its own on the private MariaDB (BACKEND_DB_PORT, default 3330): a copy of the site
	// whose web.config names a fresh system database (doctest_*), its own logins, file store and a script
	// store holding 008's and 010's scripts; the master made by CreateKnowledgeVaultMaster, a vault by
	// AddKnowledgeVault (which installs the document product into it), and the administrator signed into it.
	public sealed class DocumentServer : IDisposable
	{
		/// <summary>
		/// These namespaces serve both as the XML namespace of a call and, with the method name
		/// appended, as its SOAPAction; Soap adds a "/" only when one is missing, and these already
		/// end in one.
		/// </summary>
		public const string VaultNs = "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/";
		public const string SecurityNs = "http://AutodeskDM/Services/Security/01/02/2007/";
		public const string DocNs = "http://AutodeskDM/Services/Document/01/02/2007/";
		/// <summary>
		/// Database credentials sent as the body of CreateKnowledgeVaultMaster; Connect uses the
		/// same user.
		/// </summary>
		const string DbAdmin = "<dbUser>root</dbUser><dbPassword></dbPassword>";

		readonly SiteServer m_server;
		/// <summary>
		/// Temp directory named after the system database, holding the site copy and the file
		/// store; Dispose deletes it with everything inside.
		/// </summary>
		readonly string m_dir;

		/// <summary>
		/// The suffix keeps this instance's database, logins and vault names apart from any other
		/// run on the same database server, and Dispose drops databases by it.
		/// </summary>
		public string Suffix { get; private set; }
		public string BaseUrl { get; private set; }
		public string DbPort { get; private set; }
		public string VaultName { get; private set; }
		public string Header { get; private set; }
		public string FileStore { get; private set; }

		public DocumentServer()
		{
			string root = SiteServer.Root();
			DbPort = Environment.GetEnvironmentVariable("BACKEND_DB_PORT") ?? "3330";
			// "N" formats the GUID as 32 hex digits with no dashes, and the first 8 are kept, so
			// the system database becomes "doctest_" followed by 8 hex characters.
			Suffix = Guid.NewGuid().ToString("N").Substring(0, 8);
			string systemDatabase = "doctest_" + Suffix;
			m_dir = Path.Combine(Path.GetTempPath(), systemDatabase);
			string site = Path.Combine(m_dir, "site");
			SiteServer.Copy(Path.Combine(root, "022_ConnectivityWebServices", "site"), site);
			// The overwrite flag makes these test-build DLLs replace same-named files already in
			// the site's bin folder.
			foreach (string dll in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
				File.Copy(dll, Path.Combine(site, "bin", Path.GetFileName(dll)), true);
			string config = File.ReadAllText(Path.Combine(site, "web.config"));
			// Each Regex rewrites only the value of an element that already exists in the config;
			// if a pattern finds no match, the copied value stays unchanged without any error.
			config = Regex.Replace(config, "<systemDatabase value=\"[^\"]*\"", "<systemDatabase value=\"" + systemDatabase + "\"");
			config = Regex.Replace(config, "<systemSecurity user=\"[^\"]*\" password=\"[^\"]*\"", "<systemSecurity user=\"docsys_" + Suffix + "\" password=\"pw-" + Suffix + "\"");
			config = Regex.Replace(config, "<siteSecurity user=\"[^\"]*\" password=\"[^\"]*\"", "<siteSecurity user=\"docsite_" + Suffix + "\" password=\"pw-" + Suffix + "\"");
			config = Regex.Replace(config, "<server value=\"127.0.0.1,\\d+\"", "<server value=\"127.0.0.1," + DbPort + "\"");
			// Singleline lets ".*?" cross line breaks, and the lazy match removes the
			// Connectivity.Content product element only up to its first closing tag.
			config = Regex.Replace(config, "<product name=\"Connectivity.Content\".*?</product>", string.Empty, RegexOptions.Singleline);
			FileStore = Path.Combine(m_dir, "filestore");
			config = Regex.Replace(config, "<systemFileStore value=\"[^\"]*\"", "<systemFileStore value=\"" + FileStore + "\"");
			config = Regex.Replace(config, "<systemScripts value=\"[^\"]*\"", "<systemScripts value=\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Scripts") + "\"");
			// Relative paths beginning with "../../ are made absolute under the root, because the
			// site now sits in the temp directory, where they would resolve somewhere else.
			config = config.Replace("\"../../", "\"" + root + "/");
			// When DOCTEST_TRACE is set, a console trace listener and ErrorCodeSwitch at level 4
			// are added, so the host's trace appears in Output.
			if (Environment.GetEnvironmentVariable("DOCTEST_TRACE") != null)
				config = config.Replace("</configuration>", "<system.diagnostics><switches><add name=\"ErrorCodeSwitch\" value=\"4\" /></switches><trace autoflush=\"true\"><listeners><add name=\"c\" type=\"System.Diagnostics.ConsoleTraceListener\" /></listeners></trace></system.diagnostics></configuration>");
			File.WriteAllText(Path.Combine(site, "web.config"), config);

			int port = SiteServer.FreePort();
			m_server = new SiteServer(typeof(WebHost.Program).Assembly.Location, site, port);
			// The host's output goes into the exception, so a failed start shows why it failed.
			if (!m_server.Ready())
				throw new Exception("web host did not start: " + Output);
			// The trailing "/" lets service file names such as "DocumentService.asmx" be appended
			// directly.
			BaseUrl = "http://127.0.0.1:" + port + "/AutodeskDM/Services/";

			XmlDocument answer;
			// Soap is used here instead of Call, because Call asserts and this failure should
			// throw with the reply and host output.
			if (Soap("KnowledgeVaultService.asmx", VaultNs, "CreateKnowledgeVaultMaster", DbAdmin, out answer) != HttpStatusCode.OK)
				throw new Exception("no system database: " + answer.OuterXml + Output);
			// This first sign-in names no vault; its ticket goes into the KnowledgeVault-namespace
			// header that AddKnowledgeVault needs.
			answer = Call("SecurityService.asmx", SecurityNs, "SignIn2", "<userName>Administrator</userName><userPassword></userPassword>");
			string ticket = "<Ticket>" + Text(answer, "Ticket") + "</Ticket><UserId>" + Text(answer, "UserId") + "</UserId>";
			VaultName = "DocVault" + Suffix;
			Call("KnowledgeVaultService.asmx", VaultNs, "AddKnowledgeVault", "<vaultName>" + VaultName + "</vaultName>",
				"<SecurityHeader xmlns=\"" + VaultNs + "\">" + ticket + "</SecurityHeader>");
			// A second sign-in, this time into the new vault; its ticket is wrapped in the
			// Document namespace because Header is sent only with DocumentService calls.
			answer = Call("SecurityService.asmx", SecurityNs, "SignIn", "<userName>Administrator</userName><userPassword></userPassword><knowledgeVault>" + VaultName + "</knowledgeVault>");
			Header = "<SecurityHeader xmlns=\"" + DocNs + "\"><Ticket>" + Text(answer, "Ticket") + "</Ticket><UserId>" + Text(answer, "UserId") + "</UserId></SecurityHeader>";
		}

		public string Output
		{
			get { return m_server.Output; }
		}

		public static string Text(XmlNode doc, string localName)
		{
			// local-name() matches the element whatever its namespace; the first match in document
			// order is taken, and null is returned when there is none.
			XmlNode node = doc.SelectSingleNode("//*[local-name()='" + localName + "']");
			return node == null ? null : node.InnerText;
		}

		public static List<string> Texts(XmlNode doc, string localName)
		{
			List<string> values = new List<string>();
			// Returns an empty list when nothing matches.
			foreach (XmlNode node in doc.SelectNodes("//*[local-name()='" + localName + "']"))
				values.Add(node.InnerText);
			return values;
		}

		public static string Attribute(XmlNode doc, string localName, string attribute)
		{
			// Example: Attribute(doc, "AddFileResult", "MasterId") reads MasterId from the first
			// AddFileResult element, or returns null if it is missing.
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

		public HttpStatusCode Soap(string service, string ns, string method, string bodyXml, out XmlDocument answer, string headerXml = "")
		{
			// Example: ns ".../Document/01/02/2007/" with method "AddFile" gives the action
			// ".../Document/01/02/2007/AddFile".
			HttpWebResponse response = SiteServer.Soap(BaseUrl + service, ns + (ns.EndsWith("/") ? "" : "/") + method, ns, method, bodyXml, headerXml, 300000);
			using (response)
			{
				// The body is loaded as XML for any status, so faults are readable too; the
				// response is disposed once the stream has been read.
				answer = new XmlDocument();
				answer.Load(response.GetResponseStream());
				return response.StatusCode;
			}
		}

		public XmlDocument Call(string service, string ns, string method, string bodyXml, string headerXml = "")
		{
			XmlDocument answer;
			HttpStatusCode status = Soap(service, ns, method, bodyXml, out answer, headerXml);
			// The assert message carries the reply and the host output, so a failing call shows
			// the server-side error.
			Assert.True(status == HttpStatusCode.OK, method + ": " + answer.OuterXml + Output);
			return answer;
		}

		// A DocumentService call, signed into the vault, that must succeed.
		public XmlDocument Doc(string method, string bodyXml)
		{
			return Call("DocumentService.asmx", DocNs, method, bodyXml, Header);
		}

		// The error code of a DocumentService call that must fail.
		public string DocFault(string method, string bodyXml)
		{
			XmlDocument answer;
			HttpStatusCode status = Soap("DocumentService.asmx", DocNs, method, bodyXml, out answer, Header);
			// Faults are expected as HTTP 500, with errorcode found by local name anywhere inside
			// the fault.
			Assert.True(status == HttpStatusCode.InternalServerError, method + ": " + answer.OuterXml);
			string code = Text(answer, "errorcode");
			Assert.True(code != null, method + ": " + answer.OuterXml + Output);
			return code;
		}

		// A new folder below the root, named uniquely; returns its id.
		public string NewFolder(string name)
		{
			// The root id is fetched on every call; six hex digits from a new GUID are appended to
			// the name, so repeated names such as "From" never clash in the shared vault.
			string rootId = Attribute(Doc("GetFolderRoot", ""), "GetFolderRootResult", "Id");
			return Attribute(Doc("AddFolder", "<name>" + name + Guid.NewGuid().ToString("N").Substring(0, 6) + "</name><parentId>" + rootId + "</parentId><isLibrary>false</isLibrary>"), "AddFolderResult", "Id");
		}

		// AddFile's body: the file's bytes, no associations, no BOM.
		public static string AddFileBody(string folderId, string name, string contents)
		{
			// Contents are UTF-8 encoded and then base64'd, and lastWrite is fixed; the empty
			// dependFileIds and dependSources elements are placeholders that AddFile and tests
			// replace by their exact text.
			return "<folderId>" + folderId + "</folderId><fileName>" + name + "</fileName><comment>added</comment><lastWrite>2024-05-01T10:00:00Z</lastWrite>" +
				"<dependFileIds /><dependSources /><attachFileIds /><attachSources /><fileClassification>None</fileClassification><hidden>false</hidden>" +
				"<fileContents>" + Convert.ToBase64String(Encoding.UTF8.GetBytes(contents)) + "</fileContents>";
		}

		// AddFile with the dependencies given (file version ids); returns the new file's answer.
		public XmlDocument AddFile(string folderId, string name, string contents, params string[] dependFileIds)
		{
			string body = AddFileBody(folderId, name, contents);
			if (dependFileIds.Length > 0)
			{
				StringBuilder ids = new StringBuilder(), sources = new StringBuilder();
				foreach (string id in dependFileIds)
				{
					// Example: ids "5" and "7" give <long>5</long><long>7</long>, with sources
					// /w/5 and /w/7, one source per id in the same order.
					ids.Append("<long>").Append(id).Append("</long>");
					sources.Append("<string>/w/").Append(id).Append("</string>");
				}
				// This replacement depends on AddFileBody emitting "<dependFileIds
				// /><dependSources />" exactly; if that text changes, the dependencies are
				// silently dropped.
				body = body.Replace("<dependFileIds /><dependSources />", "<dependFileIds>" + ids + "</dependFileIds><dependSources>" + sources + "</dependSources>");
			}
			return Doc("AddFile", body);
		}

		public string CheckinBody(string masterId, string comment, string contents)
		{
			// keepCheckedOut false means the check-in releases the file; newFileName is left empty
			// and the lastWrite is fixed.
			return "<fileMasterId>" + masterId + "</fileMasterId><comment>" + comment + "</comment><keepCheckedOut>false</keepCheckedOut><lastWrite>2024-05-02T10:00:00Z</lastWrite>" +
				"<dependFileIds /><dependSources /><attachFileIds /><attachSources /><copyBom>false</copyBom><newFileName></newFileName><fileClassification>None</fileClassification><hidden>false</hidden>" +
				"<fileContents>" + Convert.ToBase64String(Encoding.UTF8.GetBytes(contents)) + "</fileContents>";
		}

		// Checks the file out and in again with new contents; returns the new version's answer.
		public XmlDocument NewVersion(string folderId, string masterId, string contents)
		{
			// The checkout comes first, with downloadFile false, so the following CheckinFile has
			// a checked-out master to check in.
			Doc("CheckoutFile", "<folderId>" + folderId + "</folderId><fileMasterId>" + masterId + "</fileMasterId><machine>pc</machine><localPath>/w/f</localPath><comment>edit</comment><downloadFile>false</downloadFile><allowSync>false</allowSync>");
			return Doc("CheckinFile", CheckinBody(masterId, "new", contents));
		}

		public static string Code(System.Enum code)
		{
			// Turns an error enum member into its integer text, the form DocFault returns, so the
			// two can be compared with Assert.Equal.
			return System.Convert.ToInt32(code).ToString();
		}

		public MySqlConnection Connect()
		{
			// The connection is opened at server level with no database named; the caller owns it
			// and must dispose it.
			MySqlConnection connection = new MySqlConnection("Server=127.0.0.1;Port=" + DbPort + ";User ID=root;Password=");
			connection.Open();
			return connection;
		}

		public void Dispose()
		{
			// The host is stopped before the databases and files are removed.
			m_server.Dispose();
			// With DOCTEST_KEEP set, the databases and temp directory stay for inspection.
			if (Environment.GetEnvironmentVariable("DOCTEST_KEEP") != null)
				return;
			try
			{
				using (MySqlConnection connection = Connect())
					SiteDatabases.DropBySuffix(connection, Suffix);
			}
			catch (Exception) { }
			try { Directory.Delete(m_dir, true); } catch (Exception) { }
		}
	}

	/// <summary>
	/// xUnit creates one DocumentServer for every test class in the "document" collection, shares
	/// it across them, and disposes it after the last one.
	/// </summary>
	[CollectionDefinition("document")]
	public class DocumentCollection : ICollectionFixture<DocumentServer>
	{
	}
}
