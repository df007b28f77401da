/* IMPORTS */
using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Summary description for Resource.
	/// </summary>
	public class Resource
	{
		private long    m_resourceId;
		private long    m_versionId;
		private int     m_version;
		private string  m_extension;
		private DateTime m_lastWriteDate;
		/// <summary>
		/// -1 means no checksum is known; replication then always re-downloads the file.
		/// </summary>
		private int     m_checksum = -1;
		public Resource(long resourceId, long versionId, int version, string extension, DateTime lastwritedate, int checksum)
		{
			m_resourceId = resourceId;
			m_versionId = versionId;
			m_version = version;
			m_extension = extension;
			m_lastWriteDate = lastwritedate;
			m_checksum = checksum;

            // A null extension returns early and stays null in the field; only the parameter is
            // reassigned.
            if (extension == null)
            {
                extension = string.Empty;
                return;
            }
            // Extensions are stored with a leading dot. For example, "dwg" becomes ".dwg".
            if (!m_extension.StartsWith("."))
			{
                m_extension = "." + m_extension;
            }
			// The limit of 8 includes the dot, so ".abcdefghij" becomes ".abcdefg".
			if (m_extension.Length > 8)
			{
				// Decimal extensions can only be 8 characters long for now.
				// Truncate it in case the extension is too long.
				m_extension = m_extension.Substring(0, 8);
			}
		}

		public Resource(long resourceId, long versionId, int version, string extension)
		{
			m_resourceId = resourceId;
			m_versionId = versionId;
			m_version = version;
			m_extension = extension;
			//m_lastWriteDate is set to UTC because the only use of it, at this time, is to pass to the file last write time on file creation.
			m_lastWriteDate = DateTime.UtcNow;

            // Here null becomes empty, then the dot rule turns it into ".".
            if (extension == null)
                m_extension = string.Empty;

            if (!m_extension.StartsWith("."))
			{
                m_extension = "." + m_extension;
            }
			if (m_extension.Length > 8)
			{
				// Decimal extensions can only be 8 characters long for now.
				// Truncate it in case the extension is too long.
				m_extension = m_extension.Substring(0, 8);
			}

		}

		public long ResourceId
		{
			get{ return m_resourceId; }
			set{ m_resourceId = value; }
		}

		public long VersionId
		{
			get{ return m_versionId; }
			set{ m_versionId = value; }
		}

		public int Version
		{
			get{ return m_version; }
			set{ m_version = value; }
		}

		public int Checksum
		{
			get { return m_checksum; }
			set { m_checksum = value; }
		}

		/// <summary>
		/// The setter bypasses the dot and length rules applied by the constructors.
		/// </summary>
		public string Extension
		{
			get{ return m_extension; }
			set{ m_extension = value; }
		}

		public DateTime LastWriteDate
		{
			get { return m_lastWriteDate; }
			set { m_lastWriteDate = value; }
		}
	}
}
