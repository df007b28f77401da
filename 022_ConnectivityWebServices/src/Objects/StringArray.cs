/*
 * Serializable wrapper around a string array, sent as repeated Items elements and usable through a
 * long indexer.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	[XmlType("StringArray")]
	public class StringArray
	{
		#region Data members and indexer

		private string[] m_items;

		[XmlElement(ElementName="Items")]
		public string[] Items
		{
			get {return m_items;}
			set {m_items = value;}
		}

		/// <summary>
		/// Indexes straight into the underlying array, so a null array or out-of-range index
		/// throws.
		/// </summary>
		public string this[long index]
		{
			get {return m_items[index];}
			set {m_items[index] = value;}
		}

		#endregion
		#region Constructors

		public StringArray()
		{}

		public StringArray(string[] items)
		{
			m_items = items;
		}
		#endregion
	}
}
