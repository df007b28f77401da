/*
 * Read-only record that ties a workflow activity id to a case routing id and carries the
 * RequiresAllRespond flag. All three values are fixed at construction and exposed only through
 * getters.
 */
namespace Connectivity.Core.Objects
{
   /// <summary>
   /// WorkflowCaseRoutingActivity class
   /// </summary>
   public class WorkflowCaseRoutingActivity
   {
		private long m_workflowCaseRoutingId;
		private long m_workflowActivityId;
		private bool m_requiresAllRespond;

		public WorkflowCaseRoutingActivity(long workflowCaseRoutingId, long workflowActivityId, bool requiresAllRespond)
		{
			m_workflowCaseRoutingId = workflowCaseRoutingId;
			m_workflowActivityId = workflowActivityId;
			m_requiresAllRespond = requiresAllRespond;
		}

       public long WorkflowCaseRoutingId { get { return m_workflowCaseRoutingId; } }
       public long WorkflowActivityId { get { return m_workflowActivityId; } }
       public bool RequiresAllRespond { get { return m_requiresAllRespond; } }
   }
}
