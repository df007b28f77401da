/*
 * Loads and saves a user's sign-in values as one XML file in the global preferences folder. The
 * file has a CurrentLogin element and a DefaultLogin element, and each value is an attribute of
 * its element. Create reads the file into a new instance and keeps the empty starting values when
 * the file is missing or is not well-formed XML. Save rebuilds the whole document from the values
 * in memory and overwrites the file. Missing attributes load as empty strings or false.
 */
using System;
using System.IO;
using System.Xml;

namespace Connectivity.Common.Vault
{
	/// <summary>
	/// The sign-in values the login dialog starts with: the current login (the last one used,
	/// password kept encrypted with Security.Encrypt) and the default login. Kept in
	/// LoginPreferences.xml beside the global preferences.
	/// </summary>
	public class LoginPreferences
	{
		private const string FILE_NAME = "LoginPreferences.xml";

		public class AppLoginPreference
		{
			public string UserName = String.Empty;
			/// <summary>
			/// The password as Security.Encrypt gives it.
			/// </summary>
			public string Password = String.Empty;
			public string Server = String.Empty;
			public string VaultName = String.Empty;
			public bool Autologin = false;
			public bool LoginAssist = false;
			public bool Options = false;
			public bool Anonymous = false;
			/// <summary>
			/// The file these values were read from or saved to; null before either.
			/// </summary>
			public FileInfo FileInfo = null;
		}

		public class DefaultLoginPreference
		{
			public string UserName = String.Empty;
			public string Server = String.Empty;
			public string VaultName = String.Empty;
			public bool Options = false;
		}

		/// <summary>
		/// Both objects exist from construction, so CurrentLogin and DefaultLogin never return
		/// null. Callers change them in place and then call Save.
		/// </summary>
		private AppLoginPreference m_currentLogin = new AppLoginPreference();
		private DefaultLoginPreference m_defaultLogin = new DefaultLoginPreference();

		public AppLoginPreference CurrentLogin
		{
			get { return m_currentLogin; }
		}

		public DefaultLoginPreference DefaultLogin
		{
			get { return m_defaultLogin; }
		}

		public static string FileName
		{
			// Worked out on each access, so it follows any change to the preferences folder.
			get { return Path.Combine(GlobalPreferences.PreferencesFolder, FILE_NAME); }
		}

		/// <summary>
		/// The user's stored login preferences; empty ones when none are stored.
		/// </summary>
		public static LoginPreferences Create()
		{
			LoginPreferences preferences = new LoginPreferences();
			string fileName = FileName;
			// No file yet: all values stay empty or false, and CurrentLogin.FileInfo stays null.
			if (!File.Exists(fileName))
				return preferences;

			XmlDocument xmlDoc = new XmlDocument();
			// With no resolver, Load does not fetch external resources such as DTDs or entities
			// that the file refers to.
			xmlDoc.XmlResolver = null;
			try
			{
				xmlDoc.Load(fileName);
			}
			catch (XmlException)
			{
				// Malformed XML gives the empty preferences. Other failures, such as an unreadable
				// file, are not caught here and reach the caller.
				return preferences;
			}

			// A plain name matches only a direct child of the root. A missing element leaves that
			// login's empty values.
			XmlNode current = xmlDoc.DocumentElement.SelectSingleNode("CurrentLogin");
			if (current != null)
			{
				AppLoginPreference login = preferences.m_currentLogin;
				login.UserName = Read(current, "UserName");
				login.Password = Read(current, "Password");
				login.Server = Read(current, "Server");
				login.VaultName = Read(current, "VaultName");
				login.Autologin = ReadBool(current, "Autologin");
				login.LoginAssist = ReadBool(current, "LoginAssist");
				login.Options = ReadBool(current, "Options");
				login.Anonymous = ReadBool(current, "Anonymous");
				// Set only when a CurrentLogin element was found.
				login.FileInfo = new FileInfo(fileName);
			}
			XmlNode defaults = xmlDoc.DocumentElement.SelectSingleNode("DefaultLogin");
			if (defaults != null)
			{
				preferences.m_defaultLogin.UserName = Read(defaults, "UserName");
				preferences.m_defaultLogin.Server = Read(defaults, "Server");
				preferences.m_defaultLogin.VaultName = Read(defaults, "VaultName");
				preferences.m_defaultLogin.Options = ReadBool(defaults, "Options");
			}
			return preferences;
		}

		public void Save()
		{
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.AppendChild(xmlDoc.CreateXmlDeclaration("1.0", null, null));
			XmlNode rootNode = XmlUtils.AddNode(xmlDoc, "LoginPreferences");

			XmlNode current = XmlUtils.AddNode(rootNode, "CurrentLogin");
			XmlUtils.AddAttribValue(current, "UserName", m_currentLogin.UserName);
			XmlUtils.AddAttribValue(current, "Password", m_currentLogin.Password);
			XmlUtils.AddAttribValue(current, "Server", m_currentLogin.Server);
			XmlUtils.AddAttribValue(current, "VaultName", m_currentLogin.VaultName);
			XmlUtils.AddAttribValue(current, "Autologin", m_currentLogin.Autologin);
			XmlUtils.AddAttribValue(current, "LoginAssist", m_currentLogin.LoginAssist);
			XmlUtils.AddAttribValue(current, "Options", m_currentLogin.Options);
			XmlUtils.AddAttribValue(current, "Anonymous", m_currentLogin.Anonymous);

			XmlNode defaults = XmlUtils.AddNode(rootNode, "DefaultLogin");
			XmlUtils.AddAttribValue(defaults, "UserName", m_defaultLogin.UserName);
			XmlUtils.AddAttribValue(defaults, "Server", m_defaultLogin.Server);
			XmlUtils.AddAttribValue(defaults, "VaultName", m_defaultLogin.VaultName);
			XmlUtils.AddAttribValue(defaults, "Options", m_defaultLogin.Options);

			string fileName = FileName;
			// Creates the whole folder chain when it is missing and does nothing when it exists,
			// so the first Save works.
			Directory.CreateDirectory(Path.GetDirectoryName(fileName));
			xmlDoc.Save(fileName);
			// Points at the file just written, even when no file was read before.
			m_currentLogin.FileInfo = new FileInfo(fileName);
		}

		private static string Read(XmlNode node, string name)
		{
			XmlAttribute attrib = node.Attributes[name];
			// Attribute names match case-sensitively; an absent attribute reads as an empty
			// string.
			return (attrib == null) ? String.Empty : attrib.Value;
		}

		private static bool ReadBool(XmlNode node, string name)
		{
			bool value;
			// TryParse ignores case and surrounding spaces, so "TRUE" gives true. "1", an empty
			// string or a missing attribute gives false.
			return Boolean.TryParse(Read(node, name), out value) && value;
		}
	}
}
