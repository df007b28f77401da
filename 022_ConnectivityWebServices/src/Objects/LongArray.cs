/*
 * Serializable wrapper around a long array, exposed as repeated Items elements and indexed
 * directly.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	[XmlType("LongArray")]
	public class LongArray
	{
		#region Data members and indexer

		private long[] m_items;

		[XmlElement(ElementName="Items")]
		public long[] Items
		{
			get {return m_items;}
			set {m_items = value;}
		}

		/// <summary>
		/// Reads and writes the underlying array, so a null array or an index outside it throws.
		/// </summary>
		public long this[long index]
		{
			get {return m_items[index];}
			set {m_items[index] = value;}
		}

		#endregion
		#region Constructors

		public LongArray()
		{}

		public LongArray(long[] items)
		{
			m_items = items;
		}
		#endregion
	}
}
