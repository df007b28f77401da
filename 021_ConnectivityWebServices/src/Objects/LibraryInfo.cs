/*
 * Mirrors a content-service library description for XML transport in both directions. The
 * constructor copies every field from the service object, and ToServiceObject copies all of them
 * back except LastUpdated. Each field is exposed as an XML attribute through a plain property, so
 * the serializer can rebuild an instance with the parameterless constructor and the setters.
 */
using System;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// XML form of an engine LibraryInfo.
	/// </summary>
	[System.Xml.Serialization.XmlType("LibraryInfo")]
	public class LibraryInfo
	{
		private Guid m_libraryId;
		private string m_displayName;
		private string m_description;
		private string m_publisher;
		private string m_version;
		private DateTime m_lastUpdated;

		public LibraryInfo()
		{
		}

		public LibraryInfo(Connectivity.Content.Objects.LibraryInfo svcObj)
		{
			// A null source throws here, while ToServiceObject maps null to null.
			if (svcObj == null)
				throw new XmlSerializeException(typeof(Connectivity.Content.Objects.LibraryInfo));
			m_libraryId = svcObj.LibraryId;
			m_displayName = svcObj.DisplayName;
			m_description = svcObj.Description;
			m_publisher = svcObj.Publisher;
			m_version = svcObj.Version;
			m_lastUpdated = svcObj.LastUpdated;
		}

		/// <summary>
		/// Null maps to null; LastUpdated is the server's and is not sent back.
		/// </summary>
		public static Connectivity.Content.Objects.LibraryInfo ToServiceObject(LibraryInfo obj)
		{
			if (obj == null)
				return null;
			// A new service object is built on every call, so the caller owns it. Its LastUpdated
			// keeps whatever the service type's constructor gives it.
			Connectivity.Content.Objects.LibraryInfo info = new Connectivity.Content.Objects.LibraryInfo();
			info.LibraryId = obj.LibraryId;
			info.DisplayName = obj.DisplayName;
			info.Description = obj.Description;
			info.Publisher = obj.Publisher;
			info.Version = obj.Version;
			return info;
		}

		[System.Xml.Serialization.XmlAttribute("LibraryId")]
		public Guid LibraryId { get { return m_libraryId; } set { m_libraryId = value; } }

		[System.Xml.Serialization.XmlAttribute("DisplayName")]
		public string DisplayName { get { return m_displayName; } set { m_displayName = value; } }

		[System.Xml.Serialization.XmlAttribute("Description")]
		public string Description { get { return m_description; } set { m_description = value; } }

		[System.Xml.Serialization.XmlAttribute("Publisher")]
		public string Publisher { get { return m_publisher; } set { m_publisher = value; } }

		[System.Xml.Serialization.XmlAttribute("Version")]
		public string Version { get { return m_version; } set { m_version = value; } }

		/// <summary>
		/// A value changed here and sent back through ToServiceObject is dropped, so it never
		/// reaches the service object.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute("LastUpdated")]
		public DateTime LastUpdated { get { return m_lastUpdated; } set { m_lastUpdated = value; } }
	}
}
