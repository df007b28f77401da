/*
 * Immutable link between a workflow routing and one of its activities, with a flag for whether
 * every member must respond.
 */
using System;

namespace Connectivity.Core.Objects
{
	public class WorkflowRoutingActivity
	{
		private Int64 m_workflowRoutingId;
		private Int64 m_workflowActivityId;
		private bool m_requiresAllRespond;

		public WorkflowRoutingActivity(Int64 workflowRoutingId, Int64 workflowActivityId, bool requiresAllRespond)
		{
			m_workflowRoutingId = workflowRoutingId;
			m_workflowActivityId = workflowActivityId;
			m_requiresAllRespond = requiresAllRespond;
		}

        public Int64 WorkflowRoutingId
		{
			get
			{
				return m_workflowRoutingId;
			}
		}

		public Int64 WorkflowActivityId
		{
			get
			{
				return m_workflowActivityId;
			}
		}

		/// <summary>
		/// All three values are set once in the constructor and are only read afterwards, since no
		/// setters exist.
		/// </summary>
		public bool RequiresAllRespond
		{
			get
			{
				return m_requiresAllRespond;
			}
		}
	}
}
