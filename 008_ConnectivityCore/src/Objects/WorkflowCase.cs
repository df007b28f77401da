/*
 * Read-only record of a workflow case: its own id, the id of its workflow, the workflow object id
 * and the id of its current state.
 */
namespace Connectivity.Core.Objects
{
    public class WorkflowCase
    {
        private long m_id;
        private long m_workflowObjectId;
        private long m_workflowId;
        private long m_currentStateId;

        public WorkflowCase()
        {
        }
        /// <summary>
        /// workflowId comes first and id second; swapping them still compiles because both are
        /// long.
        /// </summary>
        public WorkflowCase(long workflowId, long id, long workflowObjectId, long currentStateId)
        {
            m_workflowId = workflowId;
            m_id = id;
            m_workflowObjectId = workflowObjectId;
            m_currentStateId = currentStateId;
        }

        public long Id
        {
            get	{ return m_id; }
        }
        public long ObjectId
        {
            get	{ return m_workflowObjectId; }
        }
        public long CurrentStateId
        {
            get	{ return m_currentStateId; }
        }
        public long WorkflowId
        {
            get { return m_workflowId; }
        }
    }
}
