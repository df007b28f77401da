/*
 * Creates and reads workflow definitions (workflows, their states, roles and activities, and the
 * links between them), with each call wrapping one stored procedure. Every method that reaches the
 * database fetches a positional parameter array from SqlParameterCache keyed by the procedure
 * name, fills it by index and runs it through SqlAccess. Create calls take the new id from
 * ExecuteScalar, while reads map the first row or every row into Workflow, WorkflowState,
 * WorkflowRole or WorkflowActivity objects. Readers are closed in a finally block, so an exception
 * while mapping still closes them. Single-row lookups return null when nothing matches, and list
 * lookups return an empty ArrayList.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.Util;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess 
{
	public class Workflows 
	{
		/// <summary>
		/// Each name is both the procedure executed and the key for its cached parameter set. The
		/// methods fill that set by index, so index order follows the parameters the cache returns
		/// for the procedure.
		/// </summary>
		private const string CREATE_WORKFLOW_SP			= "CreateWorkflow";
		private const string CREATE_WORKFLOW_ROLE_SP	= "CreateWorkflowRole";
		private const string CREATE_WORKFLOW_STATE_SP	= "CreateWorkflowState";
		private const string CREATE_WORKFLOW_ACTIVITY_SP= "CreateWorkflowActivity";
		
		private const string ADD_WORKFLOW_STATE_ACTIVITY_SP = "AddWorkflowStateActivity";
		private const string ADD_WORKFLOW_ACTIVITY_ROLE_SP	= "AddWorkflowActivityRole";

		private const string GET_WORKFLOW_SP			= "GetWorkflow";
		private const string GET_WORKFLOW_BYID_SP		= "GetWorkflowById";
		private const string GET_WORKFLOW_STATE_SP		= "GetWorkflowState";
		private const string GET_WORKFLOW_STATE_BYID_SP	= "GetWorkflowStateById";
		private const string GET_WORKFLOW_ROLE_SP		= "GetWorkflowRole";
		private const string GET_WORKFLOW_ROLE_BYID_SP	= "GetWorkflowRoleById";
		private const string GET_WORKFLOW_ROLES_BYWORKFLOWID_SP = "GetWorkflowRolesByWorkflowId";
		private const string GET_WORKFLOW_ACTIVITY_BYID_SP = "GetWorkflowActivityById";
		private const string GET_WORKFLOW_ACTIVITY_BYNAME_SP = "GetWorkflowActivityByName";
		private const string SET_WORKFLOW_DEFAULTROUTING_SP = "SetWorkflowDefaultRouting";
		
		private const string GET_ALL_ACTIVE_WORKFLOWS_SP	= "GetAllActiveWorkflows";

		private const string GET_WORKFLOW_STATES_BYWORKFLOWID_SP		= "GetWorkflowStatesByWorkflowId";
		private const string GET_WORKFLOW_ACTIVITIES_BYWORKFLOWID_SP	= "GetWorkflowActivitiesByWorkflowId";


		public static WorkflowRole CreateWorkflowRole(Workflow workflow, string roleName, bool isCaseRole)
		{
			// The role flag is sent as 1 or 0. The returned WorkflowRole is built from the new id,
			// the given name and the workflow's id, so it does not carry the flag.
			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(CREATE_WORKFLOW_ROLE_SP);

			oParams[0].Value = workflow.Id;
			oParams[1].Value = roleName;
			oParams[2].Value = isCaseRole?1:0;

			// The scalar result is unboxed straight to long, so the procedure must return a bigint
			// id; any other type makes the cast throw.
			long lRet = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_WORKFLOW_ROLE_SP, oParams);
			return new WorkflowRole(lRet, roleName, workflow.Id);
		}

		

		public static Workflow CreateWorkflow(string workflowName)
		{
			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(CREATE_WORKFLOW_SP);
			oParams[0].Value = workflowName;
			long lRet = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_WORKFLOW_SP, oParams);
			// The returned object is built locally rather than read back. Start state and routing
			// are 0 and it is active, whereas the read methods use -1 for missing start state or
			// routing.
			return new Workflow(lRet, workflowName, 0, 0, true);
		}


		public static WorkflowState CreateWorkflowState(Workflow workflow, string workflowStateName, bool initialState)
		{
			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(CREATE_WORKFLOW_STATE_SP);
			// The procedure's order is workflow id, initial-state flag, then name, which differs
			// from this method's argument order.
			oParams[0].Value = workflow.Id;
			oParams[1].Value = initialState?1:0;
			oParams[2].Value = workflowStateName;

			long lRet = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_WORKFLOW_STATE_SP, oParams);
			return new WorkflowState(lRet, workflowStateName, workflow.Id);
		}


		public static WorkflowActivity CreateWorkflowActivity(Workflow workflow, string activityName, WorkflowState nextState)
		{
			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(CREATE_WORKFLOW_ACTIVITY_SP);
			oParams[0].Value = workflow.Id;
			oParams[1].Value = activityName;
			// With no next state, parameter 2 is not assigned here, and the returned activity
			// records 0 as its next state id. A read of the same activity reports -1 when the
			// column is NULL.
			if (nextState != null)
			{
				oParams[2].Value = nextState.Id;
			}

			long lRet = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_WORKFLOW_ACTIVITY_SP, oParams);
			return new WorkflowActivity(workflow.Id, lRet, activityName, nextState==null?0:nextState.Id);
		}


		public static void AddWorkflowStateActivity(WorkflowState workflowState, WorkflowActivity workflowActivity)
		{
			// A state and an activity from different workflows are rejected before any database
			// call, with the TransactionManagementError code.
			if (workflowState.WorkflowId != workflowActivity.WorkflowId)
			{
				throw new CoreException(CoreErrCodes.TransactionManagementError);
			}

			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(ADD_WORKFLOW_STATE_ACTIVITY_SP);
			oParams[0].Value = workflowState.Id;
			oParams[1].Value = workflowActivity.Id;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_WORKFLOW_STATE_ACTIVITY_SP, oParams);
		}


		public static void AddWorkflowActivityRole(WorkflowActivity workflowActivity, WorkflowRole workflowRole)
		{
			// Unlike the state link above, nothing here checks that the activity and the role
			// belong to the same workflow.
			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(ADD_WORKFLOW_ACTIVITY_ROLE_SP);
			oParams[0].Value = workflowActivity.Id;
			oParams[1].Value = workflowRole.Id;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_WORKFLOW_ACTIVITY_ROLE_SP, oParams);
		}


		public static Workflow GetWorkflow(string workflowName)
		{
			DbDataReader oReader = null;
			Workflow retWorkflow = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_SP);
				oParams[0].Value = workflowName;
				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_SP, oParams);
			
				// Column layout is 0 id, 1 name, 2 default start state, 3 default routing, 4
				// active. A NULL start state or routing becomes -1, and a NULL active flag becomes
				// false. Only the first row is used.
				if(oReader.Read())
				{
					long workflowId = oReader.GetInt64(0);
					string name = oReader.GetString(1);
					long defaultStartState = (oReader.IsDBNull(2))?-1:oReader.GetInt64(2);
					long defaultRouting = (oReader.IsDBNull(3))?-1:oReader.GetInt64(3);
					bool active = (oReader.IsDBNull(4))?false:oReader.GetBoolean(4);

					retWorkflow = new Workflow(workflowId, name, defaultStartState, defaultRouting, active);
				}
				// The reader is closed once the row is mapped. The finally block's IsClosed test
				// keeps it from being closed twice and still closes it if mapping throws.
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}
			return retWorkflow;
		}


		public static Workflow GetWorkflowById(long workflowId)
		{
			DbDataReader oReader = null;
			Workflow retWorkflow = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_BYID_SP);
				oParams[0].Value = workflowId;
				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_BYID_SP, oParams);
			
				// The row layout and NULL defaults match GetWorkflow. The returned Workflow takes
				// its id from the argument.
				if(oReader.Read())
				{
					long lworkflowId = oReader.GetInt64(0);
					string name = oReader.GetString(1);
					long defaultStartState = (oReader.IsDBNull(2))?-1:oReader.GetInt64(2);
					long defaultRouting = (oReader.IsDBNull(3))?-1:oReader.GetInt64(3);
					bool active = (oReader.IsDBNull(4))?false:oReader.GetBoolean(4);

					retWorkflow = new Workflow(workflowId, name, defaultStartState, defaultRouting, active);
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}
			return retWorkflow;
		}


		public static WorkflowState GetWorkflowState(Workflow workflow, string stateName)
		{
			WorkflowState workflowState = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_STATE_SP);
				oParams[0].Value = workflow.Id;
				oParams[1].Value = stateName;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_STATE_SP, oParams);

				// Column layout is 0 state id, 1 workflow id, 2 name. The state's workflow id
				// comes from the row, not from the passed workflow.
				if (oReader.Read())
				{
					long workflowStateId = oReader.GetInt64(0);
					long workflowId = oReader.GetInt64(1);
					string name = oReader.GetString(2);
					workflowState = new WorkflowState(workflowStateId, name, workflowId);
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return workflowState;
		}


		public static WorkflowState GetWorkflowStateById(Workflow workflow, long workflowStateId)
		{
			WorkflowState workflowState = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_STATE_BYID_SP);
				oParams[0].Value = workflow.Id;
				oParams[1].Value = workflowStateId;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_STATE_BYID_SP, oParams);

				// Both the workflow and the state id are sent, so a state id that belongs to
				// another workflow can come back empty, and the method then returns null.
				if (oReader.Read())
				{
					long workflowStateIdLocal = oReader.GetInt64(0);
					long workflowId = oReader.GetInt64(1);
					string name = oReader.GetString(2);
					workflowState = new WorkflowState(workflowStateIdLocal, name, workflowId);
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return workflowState;
		}


		public static WorkflowRole GetWorkflowRole(Workflow workflow, string roleName)
		{
			WorkflowRole workflowRole = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROLE_SP);
				oParams[0].Value = workflow.Id;
				oParams[1].Value = roleName;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROLE_SP, oParams);

				// Only the role id and workflow id are read from the row. The name on the returned
				// role is the one passed in.
				if (oReader.Read())
				{
					long roleId = oReader.GetInt64(0);
					long workflowId = oReader.GetInt64(1);
					workflowRole = new WorkflowRole(roleId, roleName, workflowId);
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return workflowRole;
		}


		public static WorkflowRole GetWorkflowRole(long roleId)
		{
			WorkflowRole workflowRole = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROLE_BYID_SP);
				oParams[0].Value = roleId;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROLE_BYID_SP, oParams);

				// This overload reads the role's name from column 2, since the caller supplies
				// only the id.
				if (oReader.Read())
				{
					long roleIdLocal = oReader.GetInt64(0);
					long workflowId = oReader.GetInt64(1);
					string roleName = oReader.GetString(2);
					workflowRole = new WorkflowRole(roleIdLocal, roleName, workflowId);
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return workflowRole;
		}


		public static ArrayList GetWorkflowRolesByWorkflowId(long workflowId)
		{
			ArrayList result = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROLES_BYWORKFLOWID_SP);
				oParams[0].Value = workflowId;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROLES_BYWORKFLOWID_SP, oParams);

				// The list is created only after the query succeeds, so a workflow with no roles
				// yields an empty list. Column 1 is skipped and the workflow id comes from the
				// argument.
				result = new ArrayList();
				
				while (oReader.Read())
				{
					long roleIdLocal = oReader.GetInt64(0);
					string roleName = oReader.GetString(2);
					result.Add(new WorkflowRole(roleIdLocal, roleName, workflowId));
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return result;
		}


		public static WorkflowActivity GetWorkflowActivity(Workflow workflow, long activityId)
		{
			// Shorthand that looks the activity up by the workflow's id.
			return GetWorkflowActivity(workflow.Id, activityId);
		}


		public static WorkflowActivity GetWorkflowActivity(long workflowId, long activityId)
		{
			WorkflowActivity activity = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ACTIVITY_BYID_SP);
				oParams[0].Value = workflowId;
				oParams[1].Value = activityId;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ACTIVITY_BYID_SP, oParams);

				if (oReader.Read())
				{
					// Column layout is 0 activity id, 2 name, 3 next state id. A NULL next state
					// becomes -1, the same marker GetWorkflowActivities uses.
					long activityIdLocal = oReader.GetInt64(0);
					string roleName = oReader.GetString(2);
					long nextStateId = (oReader.IsDBNull(3))?-1:oReader.GetInt64(3);
					activity = new WorkflowActivity(workflowId, activityIdLocal, roleName, nextStateId);
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return activity;
		}


		public static WorkflowActivity GetWorkflowActivity(long workflowId, string activityName)
		{
			WorkflowActivity activity = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ACTIVITY_BYNAME_SP);
				oParams[0].Value = workflowId;
				oParams[1].Value = activityName;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ACTIVITY_BYNAME_SP, oParams);

				// Here the reader is closed only by the finally block; the name on the returned
				// activity is the argument.
				if (oReader.Read())
				{
					long activityId = oReader.GetInt64(0);
					long nextStateId = (oReader.IsDBNull(3))?-1:oReader.GetInt64(3);
					activity = new WorkflowActivity(workflowId, activityId, activityName, nextStateId);
				}
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return activity;
		}


		public static Workflow SetWorkflowDefaultRouting(Workflow workflow, long workflowRoutingId)
		{
			Workflow updatedWorkflow = null;

			SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(SET_WORKFLOW_DEFAULTROUTING_SP);
			oParams[0].Value = workflow.Id;
			oParams[1].Value = workflowRoutingId;

			// Only the routing is changed in the database. The passed Workflow is left as is, and
			// a new object copying its id, name, initial state and active flag with the new
			// routing is returned.
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_WORKFLOW_DEFAULTROUTING_SP, oParams);

			updatedWorkflow = new Workflow(workflow.Id, workflow.Name, workflow.InitialState, workflowRoutingId, workflow.Active);
			return updatedWorkflow;
		}


		public static ArrayList GetAllActiveWorkflows()
		{
			ArrayList workflowIdList = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_ALL_ACTIVE_WORKFLOWS_SP);
				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_ACTIVE_WORKFLOWS_SP, oParams);

				workflowIdList = new ArrayList();

				// Rows are filtered here as well: a row whose active column is false or NULL is
				// skipped, so every Workflow in the list has Active set to true.
				while (oReader.Read())
				{
					bool active = (oReader.IsDBNull(4))?false:oReader.GetBoolean(4);
					if (active)
					{
						long workflowId = oReader.GetInt64(0);
						string name = oReader.GetString(1);
						long defaultStartState = (oReader.IsDBNull(2))?-1:oReader.GetInt64(2);
						long defaultRouting = (oReader.IsDBNull(3))?-1:oReader.GetInt64(3);

						workflowIdList.Add(new Workflow(workflowId, name, defaultStartState, defaultRouting, active));
					}
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return workflowIdList;
		}


		/// <summary>
		/// gets all states for a specific workflow.
		/// </summary>
		public static ArrayList GetWorkflowStates(long workflowId)
		{
			ArrayList oWorkflowStateBriefs = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_STATES_BYWORKFLOWID_SP);
				oParams[0].Value = workflowId;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_STATES_BYWORKFLOWID_SP, oParams);

				oWorkflowStateBriefs = new ArrayList();
			
				// Each row contributes column 0 as state id and column 2 as name. The workflow id
				// on every state comes from the argument.
				while (oReader.Read())
				{
					long stateId = oReader.GetInt64(0);
					string stateName = oReader.GetString(2);

					oWorkflowStateBriefs.Add(new WorkflowState(stateId, stateName, workflowId));
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return oWorkflowStateBriefs;
		}


		/// <summary>
		/// gets all activities for a specific workflow.
		/// </summary>
		public static ArrayList GetWorkflowActivities(long workflowId)
		{
			ArrayList oWorkflowActivityBriefs = null;
			DbDataReader oReader = null;

			try
			{
				SqlParameter[] oParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ACTIVITIES_BYWORKFLOWID_SP);
				oParams[0].Value = workflowId;

				oReader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ACTIVITIES_BYWORKFLOWID_SP, oParams);

				oWorkflowActivityBriefs = new ArrayList();
			
				while (oReader.Read())
				{
					long activityId = oReader.GetInt64(0);
					string activityName = oReader.GetString(2);
					long nextStateId = -1;
					// Comparing the indexer value with DBNull.Value has the same effect as
					// IsDBNull. NULL becomes -1 here too, so callers can treat -1 as "no next
					// state" for both single and list reads.
					if (oReader[3] != DBNull.Value)
					{
						nextStateId = oReader.GetInt64(3);
					}

					oWorkflowActivityBriefs.Add(new WorkflowActivity(workflowId, activityId, activityName, nextStateId));
				}
				oReader.Close();
			}
			finally
			{
				if(oReader != null && !oReader.IsClosed)
					oReader.Close();
			}

			return oWorkflowActivityBriefs;
		}
	}
}
