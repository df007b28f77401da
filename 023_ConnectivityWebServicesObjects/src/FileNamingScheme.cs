/*
 * Copies a server file naming scheme into an XML-attribute web type. A scheme has a name, a
 * description, a prefix, a suffix, a start number, a field length and a default flag. Conversion
 * runs only from server to web, through the constructor or the ToArray helper for an ArrayList;
 * nothing here rebuilds a server object.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for FileNmngSchm.
	/// </summary>
	[XmlType("FileNmngSchm")]
	public class FileNamingScheme
	{
		/// <summary>
		/// These fields have no explicit defaults: a parameterless instance has Id 0, StartNumber
		/// 0, FieldLength 0, IsDefault false and null strings.
		/// </summary>
		[XmlAttribute(AttributeName="Id")] public long m_id;
		[XmlAttribute(AttributeName="Name")] public string m_name;
		[XmlAttribute(AttributeName="Descr")] public string m_description;
		[XmlAttribute(AttributeName="Prefix")] public string m_prefix;
		[XmlAttribute(AttributeName="Suffix")] public string m_suffix;
		[XmlAttribute(AttributeName="StartNum")] public long m_startNumber;
		[XmlAttribute(AttributeName="FieldLen")] public int m_fieldLength;
		[XmlAttribute(AttributeName="IsDflt")] public bool m_isDefault;

		public FileNamingScheme()
		{

		}

		/// <summary>
		/// The source is read without a null check, so a null scheme fails on the first property
		/// access.
		/// </summary>
		public FileNamingScheme(Connectivity.Document.Objects.FileNamingScheme srvFileNamingScheme)
		{
            m_id = srvFileNamingScheme.Id;
            m_name = srvFileNamingScheme.Name;
            m_description = srvFileNamingScheme.Description;
            m_prefix = srvFileNamingScheme.Prefix;
            m_suffix = srvFileNamingScheme.Suffix;
            m_startNumber = srvFileNamingScheme.StartNumber;
            m_fieldLength = srvFileNamingScheme.FieldLength;
            m_isDefault = srvFileNamingScheme.IsDefault;
		}

		/// <summary>
		/// An empty list returns null rather than an empty array. Each element is cast to the
		/// server type, so a non-null element of another type throws InvalidCastException.
		/// </summary>
		public static FileNamingScheme[] ToArray(System.Collections.ArrayList schemes)
		{
			if (schemes.Count == 0)
				return null;

			FileNamingScheme[] result = new FileNamingScheme[schemes.Count];

			for(int i = 0; i < schemes.Count; i++)
			{
				result[i] = new FileNamingScheme((Connectivity.Document.Objects.FileNamingScheme)schemes[i]);
			}
			return result;
		}

        /// <summary>
        /// Read-only views of the fields; there are no setters on the properties.
        /// </summary>
        public long Id
        {
            get
            {
                return m_id;
            }
        }

        public string Name
        {
            get
            {
                return m_name;
            }
        }

        public string Description
        {
            get
            {
                return m_description;
            }
        }

        public string Prefix
        {
            get
            {
                return m_prefix;
            }
        }

        public string Suffix
        {
            get
            {
                return m_suffix;
            }
        }

        public long StartNumber
        {
            get
            {
                return m_startNumber;
            }
        }

        public int FieldLength
        {
            get
            {
                return m_fieldLength;
            }
        }

        public bool IsDefault
        {
            get
            {
                return m_isDefault;
            }
        }
	}
}
