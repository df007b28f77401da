using Connectivity.Core.Exceptions;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Read-only role record; all values are fixed at construction.
	/// </summary>
	public class WorkflowRole
	{
		// Instance Member Data
		private long		m_id;
		private string		m_name;

		//allows us to verify workflow permissions
		private long		m_workflowId;

		/// <summary>
		/// Constructor
		/// </summary>
		public WorkflowRole(long id, string name, long workflowId)
		{
			m_id			= id;
			m_name			= name;
			m_workflowId	= workflowId;
		}

		/// <summary>
		/// Gets the Workflow Role Id
		/// </summary>
		public long Id
		{
			get {return m_id;}
		}

		/// <summary>
		/// Gets the Workflow Role Name
		/// </summary>
		public string Name
		{
			get {return m_name;}
		}

		/// <summary>
		/// Gets the Workflow Id for the associated workflow
		/// </summary>
		public long WorkflowId
		{
			get {return m_workflowId;}
		}		
	}
}
