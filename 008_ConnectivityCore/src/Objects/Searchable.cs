/*
 * Holds a nullable filter id and latest filter id. Both stay null unless given to the second
 * constructor, and neither changes afterwards.
 */
using System.Xml.Serialization;

namespace Connectivity.Core.Objects
{
	public class Searchable
	{
		private long?  m_filterId = null;
		private long?  m_latestFilterId = null;
		public Searchable(){}
		public Searchable(long? filterId,long? latestFilterId)
		{
			m_filterId = filterId;
			m_latestFilterId = latestFilterId;
		}
		public long? FilterId
		{
			get { return m_filterId; }
		}
		public long? LatestFilterId
		{
			get { return m_latestFilterId; }
		}
	}
}
