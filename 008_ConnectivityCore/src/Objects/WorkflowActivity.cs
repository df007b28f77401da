/*
 * Read-only record of a workflow activity's id, name, workflow id and next state id.
 */
namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Summary description for WorkflowActivity.
	/// </summary>
	public class WorkflowActivity
	{
		private long m_id;
		private string m_name;
		private long m_workflowId;
		private long m_nextStateId;

		/// <summary>
		/// The workflow id comes first and the activity id second; both are long, so swapping them
		/// compiles without error.
		/// </summary>
		public WorkflowActivity(long workflowId, long id, string name, long nextStateId)
		{
			m_id = id;
			m_name = name;
			m_workflowId = workflowId;
			m_nextStateId = nextStateId;
		}

		public long Id
		{
			get { return m_id; }
		}

		public string Name
		{
			get { return m_name; }
		}

		public long WorkflowId
		{
			get { return m_workflowId; }
		}

		public long NextStateId
		{
			get { return m_nextStateId; }
		}
	}
}
