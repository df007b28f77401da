/*
 * Wraps a long array without copying it; the indexer and Items read and replace the same array the
 * caller passed in.
 */
namespace Connectivity.Core.Objects
{
	public class LongArray
	{
		private long[] m_items;
		public LongArray(long[] items)
		{
			m_items = items;
		}
		public long this[long index]
		{
			get
			{
				return m_items[index];
			}
			set
			{
				m_items[index] = value;
			}
		}
		public long[] Items
		{
			get
			{
				return m_items;
			}
			set
			{
				m_items = value;
			}
		}
	}
}
