/*
 * Immutable record that links a component id to a reference designator id, with a count and its
 * own id. The fields start at -1, but the only constructor overwrites all four, and every property
 * is get-only.
 */
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.Objects
{
	public class BOMComponentReferenceDesignator
	{
		private long m_compRefDesignatorId = -1;
		private long m_compId = -1;
		private long m_refDesignatorId = -1;
		private int m_count = -1;

		public BOMComponentReferenceDesignator ( long compRefDesignatorId,
			long compId, long referenceDesignatorId, int count )
		{
			m_compRefDesignatorId = compRefDesignatorId;
			m_compId = compId;
			m_refDesignatorId = referenceDesignatorId;
			m_count = count;
		}
		public long CompRefDesignatorId { get { return m_compRefDesignatorId;} }
		public long CompId { get { return m_compId;} }
		public long ReferenceDesignatorId { get { return m_refDesignatorId;} }
		public int Count { get { return m_count; } }
	}
}
