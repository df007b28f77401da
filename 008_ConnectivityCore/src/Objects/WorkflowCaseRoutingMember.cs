/*
 * Read-only record of a case routing member: its own id, the user id and user name, and the case
 * routing id it belongs to. All values are set once and never change.
 */
namespace Connectivity.Core.Objects
{
   /// <summary>
   /// WorkflowCaseRoutingMember class
   /// </summary>
   public class WorkflowCaseRoutingMember
   {
		private long m_id;
		private long m_userId;
		/// <summary>
		/// Stored as given; nothing checks it for null or empty.
		/// </summary>
		private string m_userName;
		private long m_workflowCaseRoutingId;

		public WorkflowCaseRoutingMember(long id, long userId, string userName, long workflowCaseRoutingId)
		{
			m_id = id;
			m_userId = userId;
			m_userName = userName;
			m_workflowCaseRoutingId = workflowCaseRoutingId;
		}

      public long Id { get { return m_id; } }
      public long UserId { get { return m_userId; } }
      public string UserName { get { return m_userName; } }
      public long WorkflowCaseRoutingId { get { return m_workflowCaseRoutingId; } }
   }
}
