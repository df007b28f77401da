/*
 * Read-only record of a workflow's id, name, initial state, default routing and active flag, all
 * set once through the constructor.
 */
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.Objects
{
	public class Workflow
	{
		// Instance Member Data
		private long		m_id;
		private string		m_name;
		private long		m_initialState;
		private long		m_defaultRouting;
		private bool		m_active;
		
		/// <summary>
		/// Values are stored as given; nothing is checked here.
		/// </summary>
		public Workflow(long id, string name, long initialState, long defaultRouting, bool active)
		{
			m_id			= id;
			m_name			= name;
			m_initialState	= initialState;
			m_defaultRouting= defaultRouting;
			m_active		= active;
		}
		public long Id
		{
			get {return m_id;}
		}

		public string Name
		{
			get {return m_name;}
		}

		public long InitialState
		{
			get {return m_initialState;}
		}

		public long DefaultRouting
		{
			get {return m_defaultRouting;}
		}

		public bool Active
		{
			get {return m_active;}
		}
	
	}
}
