using System;
using System.IO;
using System.Xml.Serialization;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Plain data object for one change to a stored file; the public parameterless constructor lets
	/// XmlSerializer create it before filling the attributes.
	/// </summary>
	public class ResourceChange
	{
		private long m_entryId;
		private string m_action;
		private DateTime m_lastWriteTimeUTC;
		private string m_filePath;

		/// <summary>
		/// Constructor.
		/// </summary>
        public ResourceChange()
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="entryId">
		/// The entry ID.
		/// </param>
		/// <param name="action">
		/// The action.
		/// </param>
		/// <param name="lastWriteTimeUTC">
		/// The last write time in UTC.
		/// </param>
		/// <param name="filePath">
		/// The file path.
		/// </param>
        public ResourceChange(long entryId, string action, DateTime lastWriteTimeUTC, string filePath)
		{
			// Fields are stored as given; no check is made for a null action or path.
			m_entryId = entryId;
			m_action = action;
			m_lastWriteTimeUTC = lastWriteTimeUTC;
			m_filePath = filePath;
		}

		/// <summary>
		/// <para>Gets or sets the action.</para>
		/// </summary>
		/// <value>
		/// The action.
		/// </value>
		[XmlAttribute("Action")]
        public string Action
		{
			get
			{
				return m_action;
			}
			set
			{
				m_action = value;
			}
		}

		/// <summary>
		/// <para>Gets or sets the entry ID.</para>
		/// </summary>
		/// <value>
		/// The entry ID.
		/// </value>
		[XmlAttribute("EntryID")]
        public long EntryID
		{
			get
			{
				return m_entryId;
			}
			set
			{
				m_entryId = value;
			}
		}

		/// <summary>
		/// <para>Gets or Sets the last write time UTC. </para>
		/// </summary>
		/// <value>
		/// The last write time in UTC.
		/// </value>
		[XmlAttribute("LastWriteTimeUTC")]
        public DateTime LastWriteTimeUTC
		{
			get
			{
				return m_lastWriteTimeUTC;
			}
			set
			{
				m_lastWriteTimeUTC = value;
			}
		}

        /// <summary>
        /// <para>Gets or sets the file path of the component</para>
        /// </summary>
        /// <value>
        /// File path.
        /// </value>
		[XmlAttribute("FilePath")]
        public string FilePath
		{
			get
			{
				return m_filePath;
			}
			set
			{
				m_filePath = value;
			}
		}
	}

}
