/*
 * Immutable link from one property definition id to another with an integer priority, all set only
 * through the constructor.
 */
namespace Connectivity.Core.Objects
{
	public class PropertyDefMapping
	{
		private long m_fromPropertyDefID;
		private long m_toPropertyDefID;
		private int m_priority;

		public PropertyDefMapping(long fromPropertyDefID, long toPropertyDefID, int priority)
		{
			m_fromPropertyDefID = fromPropertyDefID;
			m_toPropertyDefID = toPropertyDefID;
			m_priority = priority;
		}

		public long FromPropertyDefID
		{
			get{return m_fromPropertyDefID;}
		}

		public long ToPropertyDefID
		{
			get{return m_toPropertyDefID;}
		}

		public int Priority
		{
			get{return m_priority;}
		}
	}
}
