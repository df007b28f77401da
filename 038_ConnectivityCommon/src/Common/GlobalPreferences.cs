using System;
using System.Collections;
using System.IO;
using System.Xml;

namespace Connectivity.Common
{
	/// <summary>
	/// The user's preferences: values grouped by category and name, held in memory and kept in one
	/// XML file per user (and per vault, when a vault name is given). Get returns the default until
	/// a value has been Set; Save writes the file and Load replaces the values in memory with the
	/// file's, so values Set since the last Save are dropped by a Load.
	/// </summary>
	public class GlobalPreferences
	{
		private const string FILE_NAME = "GlobalPreferences";
		private Hashtable m_categories = new Hashtable();
		private string m_vaultName = String.Empty;

		public GlobalPreferences()
		{
		}

		/// <summary>
		/// The folder holding the preference files: "Connectivity" in the user's application
		/// data folder.
		/// </summary>
		public static string PreferencesFolder
		{
			get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Connectivity"); }
		}

		/// <summary>
		/// The file for a vault; an empty vault name gives the user's global file.
		/// </summary>
		public static string GetFileName(string vaultName)
		{
			string name = (vaultName == null || vaultName.Length == 0) ? FILE_NAME : FILE_NAME + "." + vaultName;
			return Path.Combine(PreferencesFolder, name + ".xml");
		}

		public bool Get(string categoryName, string prefName, bool defaultValue)
		{
			string value = Lookup(categoryName, prefName);
			bool result;
			if (value == null || !Boolean.TryParse(value, out result))
				return defaultValue;
			return result;
		}

		public string Get(string categoryName, string prefName, string defaultValue)
		{
			string value = Lookup(categoryName, prefName);
			return (value == null) ? defaultValue : value;
		}

		public void Set(string categoryName, string prefName, bool prefValue)
		{
			Set(categoryName, prefName, prefValue.ToString());
		}

		public void Set(string categoryName, string prefName, string prefValue)
		{
			Hashtable category = m_categories[categoryName] as Hashtable;
			if (category == null)
			{
				category = new Hashtable();
				m_categories[categoryName] = category;
			}
			category[prefName] = (prefValue == null) ? String.Empty : prefValue;
		}

		/// <summary>
		/// Saves under the vault name of the last Load or Save.
		/// </summary>
		public void Save()
		{
			Save(m_vaultName);
		}

		public void Save(string vaultName)
		{
			m_vaultName = (vaultName == null) ? String.Empty : vaultName;

			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.AppendChild(xmlDoc.CreateXmlDeclaration("1.0", null, null));
			XmlNode rootNode = XmlUtils.AddNode(xmlDoc, "Categories");

			ArrayList categoryNames = new ArrayList(m_categories.Keys);
			categoryNames.Sort();
			foreach (string categoryName in categoryNames)
			{
				XmlNode categoryNode = XmlUtils.AddAttribNode(rootNode, "Category", "ID", categoryName);
				Hashtable category = (Hashtable)m_categories[categoryName];
				ArrayList prefNames = new ArrayList(category.Keys);
				prefNames.Sort();
				foreach (string prefName in prefNames)
				{
					XmlNode propertyNode = XmlUtils.AddNode(categoryNode, "Property");
					XmlUtils.AddAttribValue(propertyNode, "Name", prefName);
					XmlUtils.AddAttribValue(propertyNode, "Value", category[prefName]);
				}
			}

			string fileName = GetFileName(m_vaultName);
			Directory.CreateDirectory(Path.GetDirectoryName(fileName));
			xmlDoc.Save(fileName);
		}

		/// <summary>
		/// Loads under the vault name of the last Load or Save.
		/// </summary>
		public void Load()
		{
			Load(m_vaultName);
		}

		/// <summary>
		/// Replaces the values in memory with those of the vault's file. A missing or unreadable
		/// file leaves no values, so every Get returns its default.
		/// </summary>
		public void Load(string vaultName)
		{
			m_vaultName = (vaultName == null) ? String.Empty : vaultName;
			m_categories.Clear();

			string fileName = GetFileName(m_vaultName);
			if (!File.Exists(fileName))
				return;

			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.XmlResolver = null;
			try
			{
				xmlDoc.Load(fileName);
			}
			catch (XmlException)
			{
				return;
			}

			foreach (XmlNode categoryNode in xmlDoc.DocumentElement.SelectNodes("Category"))
			{
				XmlAttribute id = categoryNode.Attributes["ID"];
				if (id == null)
					continue;
				foreach (XmlNode propertyNode in categoryNode.SelectNodes("Property"))
				{
					XmlAttribute name = propertyNode.Attributes["Name"];
					XmlAttribute value = propertyNode.Attributes["Value"];
					if (name != null && value != null)
						Set(id.Value, name.Value, value.Value);
				}
			}
		}

		private string Lookup(string categoryName, string prefName)
		{
			Hashtable category = m_categories[categoryName] as Hashtable;
			if (category == null)
				return null;
			return category[prefName] as string;
		}
	}
}
