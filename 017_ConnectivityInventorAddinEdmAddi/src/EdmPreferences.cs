/*
 * Keeps add-in preferences as a two-level table, from category ID to property name to string
 * value. The table is read from and written to an XML file beside the add-in assembly. Load
 * rebuilds the table from Category elements, taking their ID attributes, and the Property elements
 * under them, taking Name and Value attributes. The typed Get overloads look values up and parse
 * them. Save writes the whole table back as Category and Property elements under a namespaced
 * Categories root.
 */
using System.Xml;
using System.IO;
using Connectivity.Common;
using System.Reflection;
using System.Collections;

namespace Connectivity.InventorAddin.EdmAddin
{
	internal class EdmPreferences
	{
		const string m_fileName = "EdmPreferences.xml";
		/// <summary>
		/// Keys are category IDs. Each value is a Hashtable mapping a property name to its stored
		/// string.
		/// </summary>
		private Hashtable m_categories = new Hashtable();

		public EdmPreferences()
		{
		}

		public string GetPersistentFileName
		{
			get{return m_fileName;}
		}

		/// <summary>
		/// For example, an assembly at C:\Addins\x.dll gives C:\Addins\EdmPreferences.xml.
		/// </summary>
		internal static string PersistentPath
		{
			get
			{
				Assembly asm = Assembly.GetExecutingAssembly();
				string addinFilePath = Path.GetDirectoryName(asm.Location);
				return Path.Combine(addinFilePath, m_fileName);
			}
		}

		/// <summary>
		/// True only when the entry exists and is a Hashtable.
		/// </summary>
		public bool CategoryExists(string name)
		{
			Hashtable HT =  m_categories[name] as Hashtable;
			if (HT == null)
				return false;
			else
				return true;
		}

		/// <summary>
		/// retValue is left untouched when the category or name is missing, so the caller's default
		/// stands. bool.Parse accepts "True" or "false" in any case, and text such as "1" throws
		/// FormatException out of this method.
		/// </summary>
		public bool Get(string categoryName, string prefName, ref bool retValue)
		{
			bool found = false;
			Hashtable HT =  m_categories[categoryName] as Hashtable;
			if ( (HT!= null)  && (HT.ContainsKey(prefName)) )
			{
				retValue = bool.Parse(HT[prefName].ToString());
				found = true;
			}

			return found;
		}

		/// <summary>
		/// "12" yields 12. Non-numeric text throws FormatException, and values beyond the Int32
		/// range throw OverflowException.
		/// </summary>
		public bool Get(string categoryName, string prefName, ref int retValue)
		{
			bool found = false;
			Hashtable HT =  m_categories[categoryName] as Hashtable;
			if ( (HT!= null)  && (HT.ContainsKey(prefName)) )
			{
				retValue = int.Parse(HT[prefName].ToString());
				found = true;
			}

			return found;
		}

		public bool Get(string categoryName, string prefName, ref string retValue)
		{
			bool found = false;
			Hashtable HT =  m_categories[categoryName] as Hashtable;
			if ( (HT!= null)  && (HT.ContainsKey(prefName)) )
			{
				retValue = HT[prefName].ToString();
				found = true;
			}

			return found;
		}

		public void Load()
		{
			try
			{
				// Clearing first means a missing or unreadable file leaves no preferences.
				m_categories.Clear();

				XmlDocument xmlDoc = new XmlDocument();                
				// With no resolver, external DTDs and entities referenced by the file are not
				// fetched.
				xmlDoc.XmlResolver = null;
                string fileName = PersistentPath;                    
                try
                {
                    //Only try to load the file if it exists.  That
                    //way we won't get an exception every time...
                    if (File.Exists(fileName) == false)
                    {
                        return;
                    }
                    xmlDoc.Load(fileName);
                	XmlNode rootNode = xmlDoc.DocumentElement;                
                    if (rootNode == null)    
                        return;

                    XmlNodeList categoryNodes = rootNode.SelectNodes("Category");				
                    foreach(XmlNode categoryNode in categoryNodes)
                    {
                        Hashtable categoryHT = new Hashtable();
                        // A repeated category ID replaces the earlier category's table, and a
                        // repeated property name keeps the last value. A missing attribute throws,
                        // which ends loading with the earlier entries kept, since every error is
                        // swallowed.
                        m_categories[categoryNode.Attributes["ID"].Value] =(object) categoryHT;
					
                        XmlNodeList propertyNodes = categoryNode.SelectNodes("Property");
                        foreach(XmlNode propertyNode in propertyNodes)
                        {
                            categoryHT[propertyNode.Attributes["Name"].Value] = propertyNode.Attributes["Value"].Value;
                        }
                    }
                }
                catch{}                
			}
			catch{}
		}

		/// <summary>
		/// Rebuilds the whole file from the table and overwrites it. Hashtable enumeration order
		/// decides element order, and any error is swallowed.
		/// </summary>
		private void Save(string identifier)
		{
			try
			{
				XmlDocument xmlDoc = new XmlDocument();

				// Add the declaration statement                
				XmlNode node = xmlDoc.CreateXmlDeclaration("1.0", null, null);
				xmlDoc.InsertBefore(node, null);

				// Add initial node
				XmlNode rootNode = xmlDoc.CreateElement(null, "Categories", 
					"http://schemas.autodesk.com/msd/edm/Preferences/2005-09-29");
				xmlDoc.AppendChild(rootNode);			

				IDictionaryEnumerator    ide         = m_categories.GetEnumerator();
				while (ide.MoveNext())
				{
					XmlNode categoryNode = XmlUtils.AddAttribNode(rootNode, "Category", "ID", ide.Key);
					Hashtable categoryHT = ide.Value as Hashtable;
					if (categoryHT != null)
					{
						IDictionaryEnumerator    HTEnum      = categoryHT.GetEnumerator();
						while (HTEnum.MoveNext())
						{
							XmlNode propertyNode = XmlUtils.AddNode(categoryNode, "Property");
							XmlUtils.AddAttribValue(propertyNode, "Name", HTEnum.Key);
							XmlUtils.AddAttribValue(propertyNode, "Value", HTEnum.Value);
						}
					}
				}
			
				xmlDoc.Save(EdmPreferences.PersistentPath);
			}
			catch{}
		}
	}
}
