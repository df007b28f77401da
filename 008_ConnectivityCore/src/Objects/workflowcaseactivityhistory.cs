/*
 * Holds one row of a workflow case's activity history: the activity and its state, the transition
 * taken, when it ran, and the routing member and user involved. The constructor sets every value
 * once, and read-only properties expose them.
 */
using System;

namespace Connectivity.Core.Objects
{

	/// <summary>
	/// WorkflowCaseActivityHistory
	/// </summary>
	public class WorkflowCaseActivityHistory
	{
		/// <summary>
		/// Arguments are stored without checks, so null names or negative ids pass through exactly
		/// as given.
		/// </summary>
		public WorkflowCaseActivityHistory(long workflowCaseId, long activityId, string activityName, long activityStateId,
																				string activityStateName, long transitionStateId, string transitionStateName,
																				DateTime executionTime, long caseRoutingMemberId, long userId, string userName)
		{
			m_workflowCaseId = workflowCaseId;
			m_activityId = activityId;
			m_activityName = activityName;
			m_activityStateId = activityStateId;
			m_activityStateName = activityStateName;
			m_transitionStateId = transitionStateId;
			m_transitionStateName = transitionStateName;
            m_executionTime = executionTime;
            m_caseRoutingMemberId = caseRoutingMemberId;
            m_userId = userId;
            m_userName = userName;
		}

		#region Read Only Properties

		public long WorkflowCaseId
		{
			get { return m_workflowCaseId; }
		}

		public long ActivityId
		{
			get { return m_activityId; }
		}

		public string ActivityName
		{
			get { return m_activityName; }
		}

		public long ActivityStateId
		{
			get { return m_activityStateId; }
		}

		public string ActivityStateName
		{
			get { return m_activityStateName; }
		}

		public long TransitionStateId
		{
			get { return m_transitionStateId; }
		}

		public string TransitionStateName
		{
			get { return m_transitionStateName; }
		}

    /// <summary>
    /// The time is returned exactly as passed in, including whatever DateTimeKind the caller used.
    /// </summary>
    public DateTime ExecutionTime
    {
      get { return m_executionTime; }
    }

    public long CaseRoutingMemberId
    {
      get { return m_caseRoutingMemberId; }
    }

    public long UserId
    {
      get { return m_userId; }
    }
    public string UserName
    {
      get { return m_userName; }
    }


		#endregion

		#region file variables

		/// <summary>
		/// The constructor, the class's only one, overwrites all of these defaults (-1 for ids,
		/// null for names, MinValue for the time), so no instance ever exposes them.
		/// </summary>
		private long m_workflowCaseId = -1;
		private long m_activityId = -1;
		private string m_activityName = null;
		private long m_activityStateId = -1;
		private string m_activityStateName = null;
		private long m_transitionStateId = -1;
		private string m_transitionStateName = null;
		private DateTime m_executionTime = DateTime.MinValue;
    private long m_caseRoutingMemberId = -1;
    private long m_userId = -1;
    private string m_userName = null;
    
    #endregion
	}

}
