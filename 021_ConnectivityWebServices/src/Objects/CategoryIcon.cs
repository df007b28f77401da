/*
 * Carries one category icon (numeric id, category Guid and raw icon bytes) through XML
 * serialization, filled from a content-layer CategoryIcon one at a time or in bulk by ToArray.
 */
using System;

namespace Connectivity.Web.Services.Objects
{
	[System.Xml.Serialization.XmlType("CategoryIcon")]
	public class CategoryIcon
	{
		private Guid			m_categoryId;
		/// <summary>
		/// Reads -1 until it is set or copied from a content object.
		/// </summary>
		private long			m_id			= -1;
		private byte[]			m_icon			= null;

		public CategoryIcon()
		{
		}

		public CategoryIcon
		(
			Connectivity.Content.Objects.CategoryIcon svrObj
		)
		{
			if( svrObj == null )
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.CategoryIcon));

			m_id = svrObj.Id;
			m_categoryId = svrObj.CategoryId;
			m_icon = svrObj.Icon;
		}

		[System.Xml.Serialization.XmlAttribute("Id")]
		public long Id
		{
			get { return m_id; }
			set	{ m_id = value; }
		}

		[System.Xml.Serialization.XmlAttribute("InternalName")]
		public Guid CategoryId
		{
			get { return m_categoryId; }
			set { m_categoryId = value; }
		}

		[System.Xml.Serialization.XmlIgnore]
		public bool InternalNameSpecified
		{
			get { return ( m_categoryId != System.Guid.Empty ); }
			set { }
		}

		[System.Xml.Serialization.XmlElement("Icon")]
		public byte[] Icon
		{
			get { return m_icon; }
			set {  m_icon = value; }
		}

		/// <summary>
		/// XmlSerializer checks this before writing Icon, so a null icon leaves the element out;
		/// the setter discards any value given.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public bool IconSpecified
		{
			get { return ( m_icon != null ); }
			set { }
		}

		public static CategoryIcon[] ToArray
		(
			System.Collections.ArrayList svrObjs
		)
		{
			// Null or empty input gives null, not an empty array; an element of another type fails
			// the cast, and a null element throws XmlSerializeException in the constructor.
			if( svrObjs == null || svrObjs.Count == 0 )
				return null;

			CategoryIcon[]			retVal = new CategoryIcon[svrObjs.Count];
			for( int idx = 0; idx < svrObjs.Count; ++idx )
				retVal[idx] = new CategoryIcon( (Connectivity.Content.Objects.CategoryIcon)svrObjs[idx] );

			return retVal;
		}
	}
}
