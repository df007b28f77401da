using System;

namespace Connectivity.Content.Objects
{
	/// <summary>
	/// What a library tells about itself (kept as knowledge options of the library database).
	/// </summary>
	[Serializable]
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

		public Guid LibraryId
		{
			get { return m_libraryId; }
			set { m_libraryId = value; }
		}

		public string DisplayName
		{
			get { return m_displayName; }
			set { m_displayName = value; }
		}

		public string Description
		{
			get { return m_description; }
			set { m_description = value; }
		}

		public string Publisher
		{
			get { return m_publisher; }
			set { m_publisher = value; }
		}

		public string Version
		{
			get { return m_version; }
			set { m_version = value; }
		}

		/// <summary>
		/// When the library's content last changed (a family or category added, changed or deleted,
		/// or an update completed).
		/// </summary>
		public DateTime LastUpdated
		{
			get { return m_lastUpdated; }
			set { m_lastUpdated = value; }
		}
	}

	/// <summary>
	/// A category domain: a named set of categories; hidden domains stay out of the table of contents.
	/// </summary>
	[Serializable]
	public class Domain
	{
		private long m_id;
		private string m_name;
		private bool m_hidden;

		public Domain(long id, string name, bool hidden)
		{
			m_id = id;
			m_name = name;
			m_hidden = hidden;
		}

		public long Id
		{
			get { return m_id; }
		}

		public string Name
		{
			get { return m_name; }
		}

		public bool Hidden
		{
			get { return m_hidden; }
		}
	}
}
