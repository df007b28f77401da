/*
 * Read-only record of one component occurrence in a scheme: its id, scheme, parent occurrence,
 * component, order, detail id and depth.
 */
namespace Connectivity.Document.Objects
{
	using Connectivity.Document;
	public class BOMSchemeOccurrence
	{
		long m_schemeOccurrenceId = -1;
		int m_schemeId = -1;
		long m_parentOccurenceId = -1;
		long m_compId = -1;
		int m_order = -1;
		string m_detailId;
		int m_depth = -1;

		/// <summary>
		/// Copies every argument as is, so the -1 initializers are always overwritten and detail id
		/// may be null if the caller passes null.
		/// </summary>
		public BOMSchemeOccurrence(long schemeOccurrenceId, int schemeId, long parentOccurrenceId, long compId, int order, string detailID, int depth)
		{
			m_schemeOccurrenceId = schemeOccurrenceId;
			m_schemeId = schemeId;
			m_parentOccurenceId = parentOccurrenceId;
			m_compId = compId;
			m_order = order;
			m_detailId = detailID;
			m_depth = depth;
		}
		
		public long SchemeOccurrenceId { get {return m_schemeOccurrenceId; } }
		public int SchemeId { get {return m_schemeId; } }
		public long ParentOccurrenceId { get {return m_parentOccurenceId; } }
		public long CompId { get {return m_compId; } }
		public int Order { get {return m_order; } }
		public string DetailId { get {return m_detailId; } }
		public int Depth { get {return m_depth; } }
	}
}
