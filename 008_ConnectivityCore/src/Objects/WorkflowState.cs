/*
 * An immutable named state, identified by its own id and by the id of the workflow it belongs to.
 */
namespace Connectivity.Core.Objects
{
    public class WorkflowState
    {
        long m_id;
        string m_name;
        long m_workflowId;

        public WorkflowState(long id, string name, long workflowId)
        {
            m_id = id;
            m_name = name;
            m_workflowId = workflowId;
        }

        public long Id { get { return m_id; } }
        public string Name { get { return m_name; } }
        public long WorkflowId { get { return m_workflowId; } }

    }
}
