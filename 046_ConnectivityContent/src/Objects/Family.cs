using System;

namespace Connectivity.Content.Objects
{
	/// <summary>
	/// A family of the library: its id and the id of its current revision.
	/// </summary>
	[Serializable]
	public class Family
	{
		private Guid m_familyId;
		private Guid m_revisionId;

		public Family(Guid familyId, Guid revisionId)
		{
			m_familyId = familyId;
			m_revisionId = revisionId;
		}

		public Guid FamilyId
		{
			get { return m_familyId; }
		}

		public Guid RevisionId
		{
			get { return m_revisionId; }
		}
	}

	/// <summary>
	/// A family copied from another library (AddDerivedFamily): the library it came from and the
	/// revision it was copied at. It is dirty when that library's family has moved on.
	/// </summary>
	[Serializable]
	public class DerivedFamily : Family
	{
		private long m_sourceLibraryId;
		private Guid m_sourceRevisionId;

		public DerivedFamily(Guid familyId, Guid revisionId, long sourceLibraryId, Guid sourceRevisionId)
			: base(familyId, revisionId)
		{
			m_sourceLibraryId = sourceLibraryId;
			m_sourceRevisionId = sourceRevisionId;
		}

		public long SourceLibraryId
		{
			get { return m_sourceLibraryId; }
		}

		public Guid SourceRevisionId
		{
			get { return m_sourceRevisionId; }
		}
	}

	/// <summary>
	/// One aspect of a family: its name, index (null for none), the format of its data and the data.
	/// </summary>
	[Serializable]
	public class FamilyAspect
	{
		private string m_aspectName;
		private string m_index;
		private string m_format;
		private byte[] m_data;

		public FamilyAspect(string aspectName, string index, string format, byte[] data)
		{
			m_aspectName = aspectName;
			m_index = index;
			m_format = format;
			m_data = data;
		}

		public string AspectName
		{
			get { return m_aspectName; }
		}

		public string Index
		{
			get { return m_index; }
		}

		public string Format
		{
			get { return m_format; }
		}

		public byte[] Data
		{
			get { return m_data; }
			set { m_data = value; }
		}
	}

	/// <summary>
	/// The icon of a category.
	/// </summary>
	[Serializable]
	public class CategoryIcon
	{
		private long m_id;
		private Guid m_categoryId;
		private byte[] m_icon;

		public CategoryIcon(long id, Guid categoryId, byte[] icon)
		{
			m_id = id;
			m_categoryId = categoryId;
			m_icon = icon;
		}

		public long Id
		{
			get { return m_id; }
		}

		public Guid CategoryId
		{
			get { return m_categoryId; }
		}

		public byte[] Icon
		{
			get { return m_icon; }
		}
	}
}
