/*
 * Pairs an ACL id with its entry list. The ACE[] constructor copies the entries into a new
 * ArrayList, while the id-only constructor leaves Entries null.
 */
using System.Collections;

namespace Connectivity.Core.Objects
{
	public class ACL
	{
		private long m_id;
		private ArrayList m_entries;

		public long Id
		{
			get { return m_id; }
		}

		public ArrayList Entries
		{
			get { return m_entries; }
		}

		public ACL(long id, ArrayList entries)
		{
			m_id = id;
			m_entries = entries;
		}

		public ACL(long id, ACE[] entries)
		{
			m_id = id;
			m_entries = new ArrayList(entries);
		}

		public ACL(long id)
		{
			m_id = id;
		}
	} // class ACL

} // namespace 
