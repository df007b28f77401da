/*
 * Immutable record of a group: every value is set by a constructor and only read afterwards.
 */
using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Holds the id, names, distribution list and state of a group
	/// </summary>
	[Serializable]
	public class Group
	{
		private long m_id;
		private string m_name;
		private string m_systemName;
		private string m_emailDL;
		private long m_createUser;
		private DateTime m_createDate;
		private bool m_isActive;

		/// <summary>
		/// Leaves every field at its default: Id 0, null names, DateTime.MinValue and inactive.
		/// </summary>
		public Group()
		{
		}

		/// <summary>
		/// Sets only the id; the other fields keep their defaults.
		/// </summary>
		public Group(long id)
		{
			m_id = id;
		}

		/// <summary>
		/// createDate comes before createUserId here, the reverse of the field order.
		/// </summary>
		public Group(long id, string name, string systemName, string emailDL, DateTime createDate, long createUserId, bool isActive)
		{
			m_id = id;
			m_name = name;
			m_systemName = systemName;
			m_emailDL = emailDL;
			m_createDate = createDate;
			m_createUser = createUserId;
			m_isActive = isActive;
		}

		public long Id
		{
			get { return m_id; }
		}

		public string Name
		{
			get { return m_name; }
		}

		public string SystemName
		{
			get { return m_systemName; }
		}

		public string EmailDL
		{
			get { return m_emailDL; }
		}

		public long CreateUserId
		{
			get { return m_createUser; }
		}

		public DateTime CreateDate
		{
			get { return m_createDate; }
		}

		public bool IsActive
		{
			get { return m_isActive; }
		}

	} // class Group
} // namespace
