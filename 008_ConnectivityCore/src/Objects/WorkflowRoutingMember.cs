/*
 * Immutable record of one user's membership in a workflow routing, holding the member id, user id,
 * user name and routing id.
 */
namespace Connectivity.Core.Objects
{
	public class WorkflowRoutingMember
	{
		private long m_id;
		private long m_userId;
		private string m_userName;
		private long m_workflowRoutingId;
	
		/// <param name="id">Ids of the workflowroutingmember to be created.</param>
		public WorkflowRoutingMember(long id, long userId, string userName, long workflowRoutingId)
		{
			this.m_id = id;
			this.m_userId = userId;
			this.m_userName = userName;
			this.m_workflowRoutingId = workflowRoutingId;
		}


		#region Properties
		
		public long Id
		{
			get
			{
				return this.m_id;
			}
		}


		public long UserId
		{
			get
			{
				return this.m_userId;
			}
		}


		/// <summary>
		/// The name is stored as given beside UserId, and nothing here keeps the two in step.
		/// </summary>
		public string UserName
		{
			get
			{
				return this.m_userName;
			}
		}


		public long WorkflowRoutingId
		{
			get
			{
				return this.m_workflowRoutingId;
			}
		}
		
		#endregion
	}
}
