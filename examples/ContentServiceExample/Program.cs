/*
 * Signs in, creates a library with the generated library client, then drives the content service
 * with SOAP 1.1 envelopes built by hand and posted over HTTP. Main sets the shared static host and
 * header fragment, which every Call reuses, so they must be set before the first Call. The calls
 * run in a fixed order: library info, category domain, category tree, families, search and table
 * of contents. The library is then deleted. Call prints each answer's body, or its fault string.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;
using CreateVault.KnowledgeLibrary;
using Connectivity.Proxies.Security;
using Connectivity.Proxies.Utils;

// 021's ContentService against the running server (scripts/server.sh): signs in, makes a library
// (024's client), fills it with a category tree and two families, searches, and prints the table
// of contents. There is no ContentService client in the repo: its calls are plain SOAP 1.1.
//   mono ContentServiceExample.exe [host:port] [user] [password]
class Program
{
	const string ContentNs = "http://AutodeskDM/Services/ContentService/01/02/2007/";
	/// <summary>
	/// Both are written once in Main and read by every Call; a Call made before the header is built
	/// would concatenate null, which C# turns into an empty SOAP header.
	/// </summary>
	static string s_host, s_header;

	static int Main(string[] args)
	{
		// Each argument is positional, so a password can only be given after a host and a user.
		s_host = args.Length > 0 ? args[0] : "127.0.0.1:8280";
		string user = args.Length > 1 ? args[1] : "Administrator";
		string password = args.Length > 2 ? args[2] : "";

		SecurityContext context = SecurityServiceMethods.SignIn(s_host, user, password, null);
		Console.WriteLine("Signed in as user " + context.UserID);
		KnowledgeLibraryService libraries = new KnowledgeLibraryService();
		// The library client is pointed at the same host as the sign-in, and it carries the same
		// ticket and user id in its security header.
		libraries.Url = SecurityUtilities.AdjustWebMethodUrlHostName(libraries.Url, s_host);
		libraries.SecurityHeaderValue = new SecurityHeader();
		libraries.SecurityHeaderValue.UserId = context.UserID;
		libraries.SecurityHeaderValue.Ticket = context.Ticket;
		// The time stamp keeps runs apart: a run at 14:05:09 creates "Content140509", so two runs
		// in the same second would ask for the same name.
		string name = "Content" + DateTime.Now.ToString("HHmmss");
		KnowledgeLibrary library = libraries.AddKnowledgeLibrary(name, Guid.NewGuid(), "");
		Console.WriteLine("Library " + library.Name + " (id " + library.Id + ")");
		// The ticket, user id and library name are inserted as they stand. The second header
		// element names the library, which scopes every content call that follows.
		s_header = "<SecurityHeader xmlns=\"" + ContentNs + "\"><Ticket>" + context.Ticket + "</Ticket><UserId>" + context.UserID + "</UserId></SecurityHeader>" +
			"<KnowledgeLibraryHeader xmlns=\"" + ContentNs + "\"><KnowledgeLibrary>" + name + "</KnowledgeLibrary></KnowledgeLibraryHeader>";

		Call("UpdateLibraryInfo", "<info DisplayName=\"Fasteners\" Publisher=\"Example\" Version=\"1\" />");
		Call("AddCategoryDomain", "<domainName>Parts</domainName><hidden>false</hidden>");
		Call("AddCategory", "<domainName>Parts</domainName><wsCat Name=\"Fasteners\"><DisplayNames><LocalizedName LanguageId=\"de\" Name=\"Befestiger\" /></DisplayNames>" +
			"<Parameters><CategoryParameter DisplayName=\"Diameter\" UnitType=\"mm\" /></Parameters><SubCategories><Category Name=\"Bolts\" /><Category Name=\"Nuts\" /></SubCategories></wsCat>" +
			"<parentCatName>" + Guid.Empty + "</parentCatName>");
		AddFamily("Hex bolt M8", "Bolts", "8");
		AddFamily("Hex nut M8", "Nuts", "8");
		// This third family declares a text/xml Properties aspect but sends the bytes of plain
		// text; whatever the server returns, result or fault, is printed like the others.
		Call("AddFamily", "<lang>en</lang><id>" + Guid.NewGuid() + "</id><aspects><FamilyAspect AspectName=\"Properties\" Format=\"text/xml\" /></aspects>" +
			"<aspectBlobs><base64Binary>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("not xml")) + "</base64Binary></aspectBlobs>");

		// The search asks for at most 10 families whose Category is Fasteners, recursing into
		// subcategories, and returns their Diameter.
		Call("Search2", "<query maxResults=\"10\"><constraint property=\"Category\"><value>Fasteners</value></constraint>" +
			"<return property=\"Diameter\" /></query><recurse>true</recurse>");
		// German is asked for, the language of the localized display name given to the Fasteners
		// category above.
		Call("GetTableOfContents", "<lang>de</lang>");
		libraries.DeleteLibraryById(library.Id);
		Console.WriteLine("Library " + library.Name + " deleted");
		return 0;
	}

	/// <summary>
	/// Builds a Properties XML from the arguments and sends it base64-encoded as the first blob,
	/// and a preview text as the second, in the same order as the aspects. For "Hex bolt M8", the
	/// second blob holds the UTF-8 bytes of "preview of Hex bolt M8".
	/// </summary>
	static void AddFamily(string name, string category, string diameter)
	{
		string properties = "<Properties><Property name=\"Name\" value=\"" + name + "\"/><Property name=\"Category\" value=\"" + category + "\"/>" +
			"<Property name=\"Diameter\" value=\"" + diameter + "\"/></Properties>";
		Call("AddFamily", "<lang>en</lang><id>" + Guid.NewGuid() + "</id><aspects><FamilyAspect AspectName=\"Properties\" Format=\"text/xml\" />" +
			"<FamilyAspect AspectName=\"Preview\" Format=\"text/plain\" /></aspects><aspectBlobs>" +
			"<base64Binary>" + Convert.ToBase64String(Encoding.UTF8.GetBytes(properties)) + "</base64Binary>" +
			"<base64Binary>" + Convert.ToBase64String(Encoding.UTF8.GetBytes("preview of " + name)) + "</base64Binary></aspectBlobs>");
	}

	// Posts the call and prints its answer's body (a fault as its error code).
	static void Call(string method, string body)
	{
		// The method element, in the content namespace, wraps the caller's body. The shared header
		// fragment goes into soap:Header.
		string envelope = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
			"<soap:Header>" + s_header + "</soap:Header><soap:Body><" + method + " xmlns=\"" + ContentNs + "\">" + body + "</" + method + "></soap:Body></soap:Envelope>";
		HttpWebRequest request = (HttpWebRequest)WebRequest.Create("http://" + s_host + "/AutodeskDM/Services/ContentService.asmx");
		request.Method = "POST";
		request.ContentType = "text/xml; charset=utf-8";
		// The SOAPAction is the quoted namespace followed by the method name, matching the body's
		// element.
		request.Headers.Add("SOAPAction", "\"" + ContentNs + method + "\"");
		byte[] bytes = Encoding.UTF8.GetBytes(envelope);
		using (Stream s = request.GetRequestStream())
			s.Write(bytes, 0, bytes.Length);
		HttpWebResponse response;
		// An error status that still carries a response, such as a SOAP fault, is read like a
		// success; a failure with no response propagates.
		try { response = (HttpWebResponse)request.GetResponse(); }
		catch (WebException e) when (e.Response != null) { response = (HttpWebResponse)e.Response; }
		XmlDocument answer = new XmlDocument();
		using (response)
		using (StreamReader reader = new StreamReader(response.GetResponseStream()))
			answer.LoadXml(reader.ReadToEnd());
		// local-name() matches the elements whatever prefix the answer uses for the SOAP
		// namespace.
		XmlNode fault = answer.SelectSingleNode("//*[local-name()='Fault']/*[local-name()='faultstring']");
		XmlNode result = answer.SelectSingleNode("//*[local-name()='Body']/*");
		// A fault takes precedence over the result; an empty response element prints "done".
		Console.WriteLine(method + ": " + (fault != null ? "fault " + fault.InnerText : result.InnerXml.Length > 0 ? result.InnerXml : "done"));
	}
}
