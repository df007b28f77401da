/*
 * Holds a list of DWG block filter settings and converts it to and from XML shaped as
 * FilterConfig/DWG/Block, with one Block element per entry carrying Name, GUID, InUse and
 * ExtractAttributePrompt attributes. LoadXml replaces the current DWG with one built from the
 * parsed blocks, and ToXml writes the same shape back, so ToXml output can be fed to LoadXml. DWG
 * keeps its blocks in a list and hands out copies as arrays, and each Block is fixed at
 * construction.
 */
using System;
using System.Xml;
using System.IO;
using System.Xml.XPath;
using System.Collections;

namespace Connectivity.Document.Objects
{
	public class FilterConfig
	{
		private DWG m_DWG;

		/// <summary>
		/// Used for creating the empty filterconfigs.
		/// </summary>
		public FilterConfig()
		{
			m_DWG = null;
		}

		public FilterConfig(DWG dwg)
		{
			m_DWG = dwg;
		}

		public void LoadXml(string xmlConfig)
		{
			// Cleared first, so null or empty input leaves Dwg null rather than keeping the
			// previous blocks.
			m_DWG = null;
			if ((xmlConfig != null) && (xmlConfig != string.Empty))
			{
				ArrayList al = new ArrayList();
				try
				{
					// parsing out the "Block" from the filter config xml.
					StringReader sr = new StringReader(xmlConfig);
					XmlReaderSettings settings = new XmlReaderSettings();
					// Input that contains a DTD fails to parse, and the catch below then leaves an
					// empty DWG.
					settings.DtdProcessing = DtdProcessing.Prohibit;
					settings.XmlResolver = null;
					XPathDocument doc = new XPathDocument(XmlReader.Create(sr, settings));
					XPathNavigator nav = doc.CreateNavigator();
					string strexpression = "FilterConfig/DWG/Block";
					XPathNodeIterator iterator = nav.Select(strexpression);
					while (iterator.MoveNext())
					{
						string name = iterator.Current.GetAttribute("Name", "").ToString();
						Guid guid = new Guid(iterator.Current.GetAttribute("GUID", "").ToString());
						// must convert integer string to bool
						bool inUse = (iterator.Current.GetAttribute("InUse", "").ToString() == "0") ? false : true;
						// Convert.ToBoolean accepts only true/false text in any case, so "1" or a
						// missing attribute throws and ends parsing.
						bool extractAttributePrompt = Convert.ToBoolean(iterator.Current.GetAttribute("ExtractAttributePrompt", "").ToString());
						al.Add(new DWG.Block(name, guid, inUse, extractAttributePrompt));
					}
				}
				catch
				{
					// a malformed config must not break everything else
				}
				// Runs even after an exception, so blocks parsed before a bad entry are kept and
				// those after it are dropped.
				m_DWG = new DWG((DWG.Block[])(al.ToArray(typeof(DWG.Block))));
			}
		}

		public string ToXml()
		{
			string xmlConfig = string.Empty;
			// With no blocks the result is an empty string, which LoadXml reads back as a null
			// Dwg.
			if((Dwg != null) && (Dwg.Blocks != null) && (Dwg.Blocks.Length > 0))
			{
				XmlDocument doc = new XmlDocument();
				XmlElement root = doc.CreateElement("FilterConfig");
				doc.AppendChild(root);
				XmlElement dwgConfig = doc.CreateElement("DWG");
				root.AppendChild(dwgConfig);
				foreach(DWG.Block block in Dwg.Blocks)
				{
					XmlElement entry = doc.CreateElement("Block");
					entry.SetAttribute("Name", block.Name);
					entry.SetAttribute("GUID", block.PropertySetGuid.ToString());
					entry.SetAttribute("InUse", Convert.ToInt32(block.InUse).ToString());
					// Written lower-case, for example "true", which Convert.ToBoolean reads back
					// in LoadXml.
					entry.SetAttribute("ExtractAttributePrompt",block.ExtractAttributePrompt.ToString().ToLower());
					dwgConfig.AppendChild(entry);
				}
				xmlConfig = doc.OuterXml;
			}
			return xmlConfig;
		}

		public DWG Dwg 
		{
			get { return m_DWG; }
		}

		public class DWG
		{
			ArrayList m_blocks;
			/// <summary>
			/// Copies the array into its own list, so later changes to the passed array don't
			/// affect it; a null array throws.
			/// </summary>
			public DWG(Block[] blocks)
			{
				m_blocks = new ArrayList();
				foreach(Block block in blocks)
				{
					m_blocks.Add(block);
				}
			}

			public Block[] Blocks 
			{
				// Each call returns a new array, so callers can't alter the stored blocks through
				// it.
				get { return (Block[])(m_blocks.ToArray(typeof(Block))); }
			}

			public class Block
			{
				private string m_name;
				private Guid m_propertySetGuid;
				private bool m_inUse;
				private bool m_extractAttributePrompt;

				public Block(string name, Guid propertySetGuid, bool inUse, bool extractAttributePrompt)
				{
					m_name = name;
					m_propertySetGuid = propertySetGuid;
					m_inUse = inUse;
					m_extractAttributePrompt = extractAttributePrompt;
				}

				public string Name 
				{
					get { return m_name; }
				}

				public Guid PropertySetGuid
				{
					get { return m_propertySetGuid; }
				}

				public bool InUse 
				{
					get { return m_inUse; }
				}

				public bool ExtractAttributePrompt
				{
					get { return m_extractAttributePrompt; }
				}
			}
		}
	}
}
