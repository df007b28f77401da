/*
 * Read-only record tying a parent and child pair to an item number within one scheme, with its own
 * row id.
 */
namespace Connectivity.Document.Objects
{
	/// <summary>
	/// Item Number information for the parent-child relationship on a particular scheme
	/// </summary>
	public class BOMSchemeItemNumber
	{
		/// <summary>
		/// Every field is assigned by the only constructor, so these -1 defaults are never visible
		/// through the properties.
		/// </summary>
		private long m_schemeItemNumberId = -1;
		private long m_parentId = -1;
		private long m_childId = -1;
		private long m_schemeId = -1;
		private int m_itemNumber = -1;

        /// <summary>
        /// Arguments are stored unchecked; parent and child ids are kept as separate longs, with no
        /// link to object instances.
        /// </summary>
        public BOMSchemeItemNumber(long schemeItemNumberId, long parentId, long childId, long schemeId, int itemNumber)
		{
			m_schemeItemNumberId = schemeItemNumberId;
			m_parentId = parentId;
			m_childId = childId;
			m_schemeId = schemeId;
			m_itemNumber = itemNumber;
		}

		public long SchemeItemNumberId { get { return m_schemeItemNumberId; } }
		public long ParentId { get { return m_parentId; } }
        public long ChildId { get { return m_childId; } }
		public long SchemeId { get { return m_schemeId; } }
		public int ItemNumber { get { return m_itemNumber; } }
	}
}
