/*
 * Read-only record holding a routing entry's own id, its workflow case id and its workflow routing
 * id. All three are set once in the constructor and exposed only through getters.
 */
namespace Connectivity.Core.Objects
{
   /// <summary>
   /// WorkflowCaseRouting class
   /// </summary>
   public class WorkflowCaseRouting
   {
		private long m_id;
		private long m_workflowCaseId;
		private long m_workflowRoutingId;

		public WorkflowCaseRouting(long id, long workflowCaseId, long workflowRoutingId)
		{
			m_id = id;
			m_workflowCaseId = workflowCaseId;
			m_workflowRoutingId = workflowRoutingId;
		}

       public long Id { get { return m_id; } }
       public long WorkflowCaseId { get { return m_workflowCaseId; } }
       public long WorkflowRoutingId { get { return m_workflowRoutingId; } }
   }
}
