/*
 * Abstract base for stored records, holding an id, the creation time, the creating user's id and
 * name, and an active flag.
 */
using System;

namespace Connectivity.Core.Objects
{
	public abstract class Entity
	{
		long m_entityId = -1;
		DateTime m_createDate = DateTime.MinValue;
		long m_createUserId;
		string m_createUserName;
		bool m_active;

        public Entity(long entityId, 
			DateTime createDate, 
			long createUserId, 
			string createUserName, 
			bool active)
		{
			m_entityId = entityId;
			m_createDate = createDate;
			m_createUserId = createUserId;
			m_createUserName = createUserName;
			m_active = active;
		}

		/// <summary>
		/// The constructor fixes every value and there are no setters, so changing a record takes a
		/// new instance.
		/// </summary>
		public long EntityId { get { return m_entityId; } }
		public DateTime CreateDate { get { return m_createDate; } }
		public long CreateUserId { get { return m_createUserId; } }
		public string CreateUserName { get { return m_createUserName; } }
		public bool Active { get { return m_active; } }
	}
}
