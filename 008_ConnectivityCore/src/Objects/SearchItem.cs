/*
 * Holds one entity id, set by the only constructor and read through EntityId.
 */
using System.Xml.Serialization;


namespace Connectivity.Core.Objects
{
	public class SearchItem 
	{
		private long m_entityId = -1;
		public SearchItem(long entityId) {m_entityId = entityId;}

		public long EntityId
		{
			get { return m_entityId; }
		}
	} // class SearchItem

} // namespace
