/*
 * Lets name/value pairs go through XmlSerializer: NameValuePair maps each pair to Nm and Val
 * attributes, and NameValuePairs holds a list of them that it writes to, or rebuilds from, an XML
 * string.
 */
using System.Runtime.Remoting;
using System.Xml;
using System.Xml.Serialization;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// represents the serializable data of a name/value pair stored in an xml format
	/// </summary>
	[XmlType("NmValPair")]
	public class NameValuePair //necessary because the IDictionary is not serializable
	{
		public const string XmlTypeName = "NmValPair";

		/// <summary>
		/// Both fields start empty, so a pair built with the parameterless constructor, as
		/// XmlSerializer does, reads back empty strings instead of null.
		/// </summary>
		protected string m_name = string.Empty;
		protected string m_val	= string.Empty;

		public NameValuePair()
		{		
		}

		public NameValuePair(string name, string val)
		{
			m_name = name;
			m_val = val;			
		}

		[XmlAttribute(AttributeName="Nm")]
		public string Name
		{
			get{return m_name;}
			set{m_name = value;}
		}

		[XmlAttribute(AttributeName="Val")]
		public string Val
		{
			get{return m_val;}
			set{m_val = value;}
		}
	}

	/// <summary>
	/// represents a collection of serializable name/value pairs
	/// </summary>
	[XmlType("NmValPairs")]
	public class NameValuePairs
	{
		protected System.Collections.ArrayList m_pairs = new System.Collections.ArrayList();

		public NameValuePairs()
		{
		}

		public NameValuePairs(string xml)
		{
			DeserializeFromXML(xml);
		}

		/// <summary>
		/// Each list item is written as an NmValPair element typed NameValuePair; items of other
		/// types cannot be serialized.
		/// </summary>
		[XmlElement("NmValPair", typeof(NameValuePair))]
		public System.Collections.ArrayList Pairs
		{
			get{return m_pairs;}
		}

		public string SerializeToXML()
		{
			System.Xml.Serialization.XmlSerializerNamespaces namespaces = new System.Xml.Serialization.XmlSerializerNamespaces();
			// An empty prefix mapped to an empty namespace keeps the serializer from adding its
			// default xsi and xsd declarations to the root.
			namespaces.Add( "", "" );
			System.IO.StringWriter strWriter = new System.IO.StringWriter();
			System.Xml.Serialization.XmlSerializer xmlMO = new XmlSerializer(this.GetType());
			xmlMO.Serialize(strWriter, this, namespaces);

			string str = strWriter.ToString();
			strWriter.Close();
			return str;
		}

		public bool DeserializeFromXML(string xml)
		{
			bool isDeserialized = false;

			// Null or empty input leaves the current pairs untouched and returns false.
			if(xml != null && xml.Length > 0)
			{
				System.IO.StringReader strReader = new System.IO.StringReader(xml);
				System.Xml.Serialization.XmlSerializer xmlMO = new XmlSerializer(this.GetType());
				NameValuePairs _pairs = xmlMO.Deserialize(strReader) as NameValuePairs;
				if (_pairs != null)
				{
					// Replaces the list instead of merging, so pairs held before the call are
					// dropped.
					m_pairs = _pairs.Pairs;
					isDeserialized = true;
				}
				strReader.Close();
			}

			return isDeserialized;
		}
	}
}
