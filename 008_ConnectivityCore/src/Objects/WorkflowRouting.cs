namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Read-only snapshot of a routing row. All state is fixed by the constructor.
	/// </summary>
	public class WorkflowRouting
	{
		private long m_id;
		private string m_name;
		private long m_workflowId;
		private bool m_inUse;
		private bool m_default;
		/// <summary>
		/// The initializer is overwritten by the constructor, which always assigns the flag.
		/// </summary>
		private bool m_active = true;
		/// <param name="id">Id of new WorkflowRouting.</param>
		/// <param name="name">Name for new WorkflowRouting.</param>
		/// <param name="workflowId">The workflow this routing is associated to.</param>
		/// <param name="active">The activitiy level.</param>
		/// <param name="inUse">Indicates whether or not the routing is in use.</param>
		/// <param name="isDefault">Needed for the Default routing.</param>
		public WorkflowRouting(long id, string name, long workflowId, bool active, bool inUse, bool isDefault)
		{
			this.m_id = id;
			this.m_name = name;
			this.m_workflowId = workflowId;
			this.m_active = active;
			this.m_inUse = inUse;
			this.m_default = isDefault;
		}
		
		#region Properties
		
		public string Name
		{
			get
			{
				return this.m_name;
			}
		}

		public long Id
		{
			get
			{
				return this.m_id;
			}
		}


		public long WorkflowId
		{
			get
			{
				return this.m_workflowId;
			}
		}

		public bool Active
		{
			get
			{
				return this.m_active;
			}
		}

		public bool InUse
		{
			get
			{
				return this.m_inUse;
			}
		}

		/// <summary>
		/// True only for the routing flagged as the workflow's default.
		/// </summary>
		public bool Default
		{
			get
			{
				return this.m_default;
			}
		}
		
		#endregion
	}
}
