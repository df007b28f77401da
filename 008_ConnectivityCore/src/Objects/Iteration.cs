/*
 * An immutable record of one numbered iteration under a master record, adding a comment, an
 * optional type id and an on-site flag to the common entity fields.
 */
using System;

namespace Connectivity.Core.Objects
{
	public class Iteration : Entity
	{
		long m_masterId = -1;
		int m_iterationNumber;
		string m_comment;
		bool m_isOnSite;
        long? m_typeId = null;

        public Iteration(long iterationId,
            DateTime createDate,
            long createUserId,
            string createUsername,
            bool active,
            long masterId,
            int iterationNumber,
            string comment,
            long? typeId,
            bool isOnSite)
            : base(iterationId, createDate, createUserId, createUsername, active)
		{
			m_masterId = masterId;
			m_iterationNumber = iterationNumber;
			m_comment = comment;
            m_typeId = typeId;
			m_isOnSite = isOnSite;
		}

		/// <summary>
		/// The iteration id is the entity id passed to the base constructor, so IterationId and
		/// EntityId always return the same value.
		/// </summary>
		public long IterationId { get { return base.EntityId; } }
		public long MasterId { get { return m_masterId; } }
		/// <summary>
		/// Null when no type id was supplied to the constructor.
		/// </summary>
		public long? TypeId { get { return m_typeId; } }
		public int IterationNumber { get { return m_iterationNumber; } }
		public string Comment { get { return m_comment; } }
		public bool IsOnSite { get { return m_isOnSite; } }
	}
}
