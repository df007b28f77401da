using System;
using System.Xml;

namespace Connectivity.Common
{
	/// <summary>
	/// Small helpers for building preference documents node by node. New elements are created
	/// without a namespace so that plain XPath names ("Category", "Property") find them again.
	/// </summary>
	public class XmlUtils
	{
		/// <summary>
		/// Appends a child element named nodeName to parent.
		/// </summary>
		public static XmlNode AddNode(XmlNode parent, string nodeName)
		{
			XmlDocument doc = parent as XmlDocument;
			if (doc == null)
				doc = parent.OwnerDocument;

			XmlNode node = doc.CreateElement(nodeName);
			parent.AppendChild(node);
			return node;
		}

		/// <summary>
		/// Appends a child element named nodeName to parent and gives it one attribute.
		/// </summary>
		public static XmlNode AddAttribNode(XmlNode parent, string nodeName, string attribName, object attribValue)
		{
			XmlNode node = AddNode(parent, nodeName);
			AddAttribValue(node, attribName, attribValue);
			return node;
		}

		/// <summary>
		/// Sets the attribute attribName of node to the string form of attribValue (empty for null).
		/// </summary>
		public static void AddAttribValue(XmlNode node, string attribName, object attribValue)
		{
			XmlAttribute attrib = node.OwnerDocument.CreateAttribute(attribName);
			attrib.Value = (attribValue == null) ? String.Empty : attribValue.ToString();
			node.Attributes.Append(attrib);
		}
	}
}
