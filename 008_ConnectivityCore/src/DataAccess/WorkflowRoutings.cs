using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Collections;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;


namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// This class performs all Workflow Routing and Routing Member data
	/// access methods. 
	/// </summary>
	public class WorkflowRoutings {

		#region Constants

		// Create a new Workflow Routing for an existing workflow.
		private const string CREATE_WORKFLOW_ROUTING_SP = "CreateWorkflowRouting";
		// Copy an existing Workflow Routings routes for an existing workflow.
		private const string COPY_WORKFLOW_ROUTING_SP = "CopyWorkflowRouting";
		// Delete a Workflow Routing for an existing workflow.
		private const string DELETE_WORKFLOW_ROUTING_SP = "DeleteWorkflowRouting";
		// Set a Workflow Routings active or inactive state.
		private const string SET_WORKFLOW_ROUTING_ACTIVE_SP = "SetWorkflowRoutingActive";
		// Gets the WorkflowRouting
		private const string GET_WORKFLOW_ROUTING_SP = "GetWorkflowRouting";
		// Gets the WorkflowRouting by ID
		private const string GET_WORKFLOW_ROUTING_BYID_SP = "GetWorkflowRoutingById";
		// Create a new Workflow Routing Member for a Workflow Routing/User combo.
		private const string CREATE_WORKFLOW_ROUTING_MEMBER_SP = "CreateWorkflowRoutingMember";
		// Delete a Workflow Routing Member  for a Workflow Routing/User combo.
		private const string DELETE_WORKFLOW_ROUTING_MEMBER_SP = "DeleteWorkflowRoutingMember";
		// Gets a WorkflowRoutingMember.
		private const string GET_WORKFLOW_ROUTING_MEMBER_SP = "GetWorkflowRoutingMember";
		// Gets all WorkflowRoutingMembers for a particular routing ID.
		private const string GET_WORKFLOW_ROUTING_MEMBERS_SP = "GetWorkflowRoutingMembers";
		// Gets the WorkflowRoutingActivity
		private const string GET_WORKFLOW_ROUTING_ACTIVITY_SP = "GetWorkflowRoutingActivity";
		// Create a new Workflow Routing Activity for a Workflow Routing/Activity combo.
		private const string CREATE_WORKFLOW_ROUTING_ACTIVITY_SP = "CreateWorkflowRoutingActivity";
		// Add a Workflow Role to a Workflow Routing Member for a Workflow Routing/User/Role combo.
		private const string ADD_WORKFLOW_ROUTING_MEMBER_ROLE_SP = "AddWorkflowRoutingMemberRole";
		// Delete a Workflow Role from a Workflow Routing Member for a Workflow Routing/User/Role combo.
		private const string DELETE_WORKFLOW_ROUTING_MEMBER_ROLE_SP = "DeleteWorkflowRoutingMemberRole";
		// Get a Workflow Role for a Workflow Routing Member.
		private const string GET_WORKFLOW_ROUTING_MEMBER_ROLE_SP = "GetWorkflowRoutingMemberRole";
		// Get all Workflow Role for a Workflow Routing Member.
		private const string GET_WORKFLOW_ROUTING_MEMBER_ROLES_SP = "GetWorkflowRoutingMemberRoles";
		// Get all missing Workflow Role for a particular user.
		private const string GET_MISSING_WORKFLOW_ROUTING_MEMBER_ROLES_SP = "GetMissingWorkflowRoutingMemberRoles";
		// Gets all Workflow Routings in a workflow.
		private const string GET_ALL_WORKFLOW_ROUTINGS_SP = "GetAllWorkflowRoutings";

		#endregion

		/// <summary> 
		/// This method creates a new Workflow Routing.  This new Workflow Routing has no
		/// associated WorkflowRoles or WorkflowActivities.  The new Workflow Routing object 
		/// is created and then returned to the caller.
		/// </summary>
		/// <param name="workflow">The current Workflow Object.</param>
		/// <param name="name">The routing name.</param>
		/// <returns>The newly created Workflow Routing object.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing CreateWorkflowRouting or SqlDataReader.</exception>
		public static WorkflowRouting CreateWorkflowRouting(Workflow workflow, string name)
		{
			// Get the parameters required for the CreateWorkflowRouting stored procedure.
			SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(CREATE_WORKFLOW_ROUTING_SP);
			// Parameter positions must match the stored procedure's declared order as returned by
			// the parameter cache: workflow id first, then name.
			SPParams[0].Value = workflow.Id;
			SPParams[1].Value = name;

			// The WorkflowRoutingId is returned from the stored procedure.
			long workflowRoutingId = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_WORKFLOW_ROUTING_SP, SPParams);

			// Create the WorkflowRouting object.
			bool makeDefault = (workflowRoutingId == workflow.DefaultRouting);
			// A new routing is always built as inactive and not dirty, with no members or
			// activities.
			WorkflowRouting WorkflowRouting = new WorkflowRouting(workflowRoutingId, name, workflow.Id, false, false, makeDefault);

			return WorkflowRouting;
		}

		/// <summary> 
		/// This method copies an exiting routing to a new name.
		/// </summary>
		/// <param name="routingId">The routing we are copying from.</param>
		/// <param name="workflowId">The workflow id we are copying to.</param>
		/// <param name="makeNewRoutingDefault">A boolean that tells if the routing should be the default in the new workflow.</param>
		public static void CopyWorkflowRouting(long routingId, long workflowId, bool makeNewRoutingDefault)
		{
			// Get the parameters required for the CopyWorkflowRouting stored procedure.
			// Since the newly copied routing has the same name as the old one, we set it to the same in the workflow.
			SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(COPY_WORKFLOW_ROUTING_SP);
			// Source routing id first, then the target workflow; the procedure's result is
			// discarded, so no new id reaches the caller.
			SPParams[0].Value = routingId;
			SPParams[1].Value = workflowId;
			// 1 keeps the copied routing's original name in the target workflow.
			SPParams[2].Value = 1; // SameNameBoolean
			SPParams[3].Value = makeNewRoutingDefault; // DefaultBoolean

			SqlAccess.ExecuteScalar(CommandType.StoredProcedure, COPY_WORKFLOW_ROUTING_SP, SPParams);
		}

		/// <summary>
		/// This method deletes a Workflow Routing if it is valid to do so.
		/// </summary>
		/// <param name="workflow">The current Workflow Object</param>
		/// <param name="workflowRoutingId">The Id of the existing Workflow Routing that
		/// we are going to delete.</param>
		/// <exception cref="SqlException">All SQL exceptions caused by executing DeleteWorkflowRouting or reading SqlDataReader.</exception>
		/// <exception cref="WorkflowException">Thrown if the stored procedure returns failure.</exception>
		public static void DeleteWorkflowRouting(Workflow workflow, long workflowRoutingId)
		{
			DbDataReader reader = null;

			try
			{
				// Get the parameters required for the DeleteWorkflowRouting stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(DELETE_WORKFLOW_ROUTING_SP);
				SPParams[0].Value = workflow.Id;
				SPParams[1].Value = workflowRoutingId;

				// Only a nonzero first column counts as failure; an empty result set is treated as
				// success.
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, DELETE_WORKFLOW_ROUTING_SP, SPParams);

				// Read the returned SqlDataReader.
				if (reader.Read())
				{
					// Get the first int from the SqlDataReader.
					int retVal = reader.GetInt32(0);

					// If the retVal was a number, check for failure.
					if (retVal != 0)
					{
						// Throwing inside the try still lets the finally close the reader.
						throw new WorkflowException(WorkflowErrCodes.DeleteRoutingFailed);
					}
				}
			}
			// Regardless of failure, make sure that the reader is closed.
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		/// <summary>
		/// This method sets an existing Workflow Routing as active
		/// or inactive.
		/// </summary>
		/// <param name="workflow">The current Workflow Object</param>
		/// <param name="workflowRoutingId">The Id of the existing Workflow Routing that
		/// we are going to operate on.</param>
		/// <param name="active">The state of the Workflow Routing object.  Use true to set
		/// the Workflow Routing to active and false to set the Workflow Routing to
		/// inactive.</param>
		/// <returns>Returns true if successful.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing SetWorkflowRoutingActive or reading SqlDataReader.</exception>
		/// <exception cref="WorkflowException">Thrown if the stored procedure returns failure.</exception>
		public static bool SetWorkflowRoutingActive(Workflow workflow, long workflowRoutingId, bool active)
		{
			// Return value.
			bool isValid = false;

			DbDataReader reader = null;
			try
			{
				// Get the parameters required for the SetWorkflowRoutingActive stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(SET_WORKFLOW_ROUTING_ACTIVE_SP);
				SPParams[0].Value = workflow.Id;
				// Workflow id, routing id and active flag, in the procedure's parameter order.
				SPParams[1].Value = workflowRoutingId;
				SPParams[2].Value = active;

				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, SET_WORKFLOW_ROUTING_ACTIVE_SP, SPParams);

				// Read the returned SqlDataReader.
				// If a reader value is found, the data has to have been successfully
				// updated. 
				if (reader.Read())
				{
					// Get the first int from the SqlDataReader.
					int retVal = reader.GetInt32(0);

					// If the retVal was a number, check for failure.
					if (retVal == 0)
					{
						isValid = true;
					}
					else
					{
						// If we get here, then the stored procedure returned failure.
						// This is an error condition so throw an exception.
						throw new WorkflowException(WorkflowErrCodes.DeactivateRoutingFailed);
					}
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			return isValid;
		}

		/// <summary>
		/// This method returns an existing Workflow Routing.  
		/// The WorkflowRouting Object is returned to the caller.  If, for any reason, the Workflow Routing 
		/// does not exist, a null is returned to the caller.
		/// </summary>
		/// <param name="workflow">The current Workflow Object.</param>
		/// <param name="name">The name of the Workflow Routing we are retrieving.</param>
		/// <returns>The existing WorkflowRouting object.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing GetWorkflowRouting or SqlDataReader.</exception>
		public static WorkflowRouting GetWorkflowRouting(Workflow workflow, string name)
		{
			DbDataReader reader = null;

			try 
			{
				// Get the parameters required for the GetWorkflowRouting stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROUTING_SP);
				// Looks up by name within a single workflow, so the same name may exist in other
				// workflows.
				SPParams[0].Value = workflow.Id;
				SPParams[1].Value = name;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROUTING_SP, SPParams);

				WorkflowRouting Routing = null;

				// Only the first row is used; any further rows with the same name are ignored.
				if (reader.Read())
				{
					long workflowRoutingId = reader.GetInt64(0);
					string routingName = reader.GetSqlString(1).ToString();
					long workflowId = reader.GetInt64(2);
					bool isActive = reader.GetSqlBoolean(3).IsTrue;
					bool isDirty = reader.GetSqlBoolean(4).IsTrue;
					// Default is judged from the passed workflow object, not from the database, so
					// a stale workflow gives a stale flag.
					bool isDefault = (workflowRoutingId == workflow.DefaultRouting);
					Routing = new WorkflowRouting(workflowRoutingId, routingName, workflowId, isActive, isDirty, isDefault);
				}
				return Routing;
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		/// <summary>
		/// This method returns an existing Workflow Routing.  
		/// The WorkflowRouting Object is returned to the caller.  If, for any reason, the Workflow Routing 
		/// does not exist, a null is returned to the caller.
		/// </summary>
		/// <param name="workflowRoutingId">The id of the Workflow Routing we are retrieving.</param>
		/// <returns>The existing WorkflowRouting object.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing GetWorkflowRoutingById or SqlDataReader.</exception>
		public static WorkflowRouting GetWorkflowRouting(long workflowRoutingId)
		{
			DbDataReader reader = null;

			try 
			{
				// Get the parameters required for the GetWorkflowRoutingById stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROUTING_BYID_SP);
				// No workflow object is passed here, so the default flag is read from column 5 of
				// the row instead of compared.
				SPParams[0].Value = workflowRoutingId;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROUTING_BYID_SP, SPParams);

				WorkflowRouting Routing = null;
				if (reader.Read())
				{
					// Column 0 is skipped because the id is already known from the argument.
					string name = reader.GetSqlString(1).ToString();
					long workflowId = reader.GetInt64(2);
					bool isActive = reader.GetSqlBoolean(3).IsTrue;
					bool isDirty = reader.GetSqlBoolean(4).IsTrue;
					bool isDefault = reader.GetSqlBoolean(5).IsTrue;
					Routing = new WorkflowRouting(workflowRoutingId, name, workflowId, isActive, isDirty, isDefault);
				}
				return Routing;
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		/// <summary>
		/// This method returns an ArrayList of all of the WorkflowRouting
		/// object contained with the specified Workflow object.  If no objects
		/// are found, an ArrayList with zero entries is returned.  The ArrayList is
		/// never returned null.
		/// </summary>
		/// <param name="workflow">The workflow we are getting the routings from.</param>
		/// <returns>An array list of routing objects.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing GetAllWorkflowRoutings or SqlDataReader.</exception>
		public static ArrayList GetAllWorkflowRoutings(Workflow workflow)
		{
			DbDataReader reader = null;

			// The ArrayList of Workflow Routing objects.
			ArrayList WorkflowRoutings = new ArrayList(3);

			try{
				// Get the parameters required for the GetAllWorkflowRoutings stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_ALL_WORKFLOW_ROUTINGS_SP);
				SPParams[0].Value = workflow.Id;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_WORKFLOW_ROUTINGS_SP, SPParams);

				while (reader.Read())
				{
					long workflowRoutingId = reader.GetInt64(0);
					string name = reader.GetSqlString(1).ToString();
					long workflowId = reader.GetInt64(2);
					bool isActive = reader.GetSqlBoolean(3).IsTrue;
					bool isDirty = reader.GetSqlBoolean(4).IsTrue;
					// Same default rule as the lookup by name: compared against the passed
					// workflow's DefaultRouting.
					bool isDefault = (workflowRoutingId == workflow.DefaultRouting);
					WorkflowRoutings.Add(new WorkflowRouting(workflowRoutingId, name, workflowId, isActive, isDirty,	isDefault));
				}
				return WorkflowRoutings;
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		/// <summary>
		/// This method returns an existing Workflow Routing Activity object.  
		/// The WorkflowRoutingActivity Object is returned to the caller.  If, for any reason, the Workflow Routing 
		/// does not exist, a null is returned to the caller.
		/// </summary>
		/// <param name="workflowRoutingId">The id of the Workflow Routing we are retrieving.</param>
		/// <param name="workflowActivityId">The id of the Workflow Activity we are retrieving.</param>
		/// <returns>The existing WorkflowRoutingActivity object.</returns>
		public static WorkflowRoutingActivity GetWorkflowRoutingActivity(long workflowRoutingId, long workflowActivityId)
		{
			WorkflowRoutingActivity data = null;
			DbDataReader reader = null;

			try 
			{
				// Get the parameters required for the GetWorkflowRoutingActivity stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROUTING_ACTIVITY_SP);
				SPParams[0].Value = workflowRoutingId;
				SPParams[1].Value = workflowActivityId;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROUTING_ACTIVITY_SP, SPParams);

				if(reader.Read())
				{
					// A NULL id column becomes 0, which callers can take as "activity not on this
					// routing" while the activity id is still filled in.
					long id = (reader.IsDBNull(0)) ? 0 : reader.GetInt64(0);
					long activityId = reader.GetInt64(1);
					bool requiresAllRespond = reader.GetSqlBoolean(2).IsTrue;
					data = new WorkflowRoutingActivity(id, activityId, requiresAllRespond);
				}

			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			return data;
		}

		/// <summary>
		/// This method adds a new Workflow Routing Activity to an existing Workflow Routing.  
		/// The WorkflowRoutingActivity Object is returned to the caller.  
		/// </summary>
		/// <param name="workflowRouting">An existing Workflow Routing we are adding a Workflow Routing Activity to.</param>
		/// <param name="workflowActivity">An existing Workflow Activity that we are adding to the Workflow Routing.</param>
		/// <param name="requiresAllRespond">A boolean to indicate if the activity requires all
		/// Workflow Members are required to respond to the Workflow  Activity.</param>
		/// <returns>The WorkflowRoutingActivity Object for the new activity.</returns>
		public static WorkflowRoutingActivity AddWorkflowRoutingActivity(WorkflowRouting workflowRouting, WorkflowActivity workflowActivity, bool requiresAllRespond)
		{
			// Only the ids are passed on; the objects are not updated with the new activity.
			return AddWorkflowRoutingActivity(workflowRouting.Id, workflowActivity.Id, requiresAllRespond);
		}

		/// <summary>
		/// This method adds a new Workflow Activity to an existing Workflow Routing.  
		/// The WorkflowRoutingActivity Object is returned to the caller.
		/// </summary>
		/// <param name="workflowRoutingId">The Workflow Routing we are adding a Workflow Activity to.</param>
		/// <param name="workflowActivityId">The Workflow Actvity we are adding to the Workflow Routing.</param>
		/// <param name="requiresAllRespond">A boolean to indicate if the activity requires all
		/// Workflow Members are required to respond to the Workflow  Activity.</param>
		/// <returns>The WorkflowRoutingActivity Object for the new activity.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing CreateWorkflowRoutingActivity.</exception>
		public static WorkflowRoutingActivity AddWorkflowRoutingActivity(long workflowRoutingId, long workflowActivityId, bool requiresAllRespond)
		{
			// Get the parameters required for the CreateWorkflowRoutingActivity stored procedure.
			SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(CREATE_WORKFLOW_ROUTING_ACTIVITY_SP);
			SPParams[0].Value = workflowRoutingId;
			SPParams[1].Value = workflowActivityId;
			// Sent as 1 or 0 rather than a bool, matching the procedure's numeric parameter.
			SPParams[2].Value = (requiresAllRespond ? 1 : 0);

			// The stored procedure doesn't return anything.  It either wasn't successful or it was.
			// If it wasn't successful, it throws an exception.
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, CREATE_WORKFLOW_ROUTING_ACTIVITY_SP, SPParams);

			// Built from the inputs alone: the routing id goes into the first argument, which the
			// lookup fills with the routing activity id from column 0, so the two sources can
			// disagree.
			WorkflowRoutingActivity data = new WorkflowRoutingActivity(workflowRoutingId, workflowActivityId, requiresAllRespond);
			return data;
		}

		/// <summary>
		/// This method adds a new Workflow Routing Member to an existing Workflow Routing.  
		/// The WorkflowRoutingMember Object is returned to the caller.  If, for any reason, the Workflow Routing 
		/// does not exist or the User does not exist, a null is returned to the caller.
		/// </summary>
		/// <param name="workflowRouting">The Workflow Routing we are adding a Workflow Routing Member to.</param>
		/// <param name="user">The User we are adding to the Workflow Routing.</param>
		public static WorkflowRoutingMember AddWorkflowRoutingMember(WorkflowRouting workflowRouting, User user)
		{
			// Only the ids are passed on; returns null when the procedure yields no row.
			return AddWorkflowRoutingMember(workflowRouting.Id, user.Id);
		}

		/// <summary>
		/// This method adds a new Workflow Routing Member to an existing Workflow Routing.  
		/// The WorkflowRoutingMember Object is returned to the caller.  If, for any reason, the Workflow Routing 
		/// does not exist or the User does not exist, a null is returned to the caller.
		/// </summary>
		/// <param name="workflowRoutingId">The Workflow Routing we are adding a Workflow Routing Member to.</param>
		/// <param name="userId">The User we are adding to the Workflow Routing.</param>
		/// <returns>The WorkflowRoutingMember Object for the new member.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing CreateWorkflowRoutingMember or SqlDataReader.</exception>
		public static WorkflowRoutingMember AddWorkflowRoutingMember(long workflowRoutingId, long userId)
		{
			DbDataReader reader = null;

			try 
			{
				// Get the parameters required for the CreateWorkflowRoutingMember stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(CREATE_WORKFLOW_ROUTING_MEMBER_SP);
				// The user id comes first here, the reverse of the routing-then-user order used by
				// GetWorkflowRoutingMember.
				SPParams[0].Value = userId;
				SPParams[1].Value = workflowRoutingId;

				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, CREATE_WORKFLOW_ROUTING_MEMBER_SP, SPParams);

				if(reader.Read())
				{
					long id = reader.GetInt64(0);
					// Column 1 is skipped because the user id is already known from the argument;
					// column 2 holds the email.
					string Email = reader.GetSqlString(2).ToString();
					WorkflowRoutingMember RoutingMember = new WorkflowRoutingMember(id, userId, Email, workflowRoutingId);
					return RoutingMember;
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			// Reached when the procedure returns no row, for example when the routing or user is
			// unknown.
			return null;
		}

		/// <summary>
		/// This method deletes an existing Workflow Routing Member from an existing Workflow Routing.  
		/// </summary>
		/// <param name="workflow">The workflow that the routing is in.</param>
		/// <param name="workflowRoutingId">The Workflow Routing we are deleting someone from.</param>
		/// <param name="workflowRoutingMemberId">The Workflow Routing Member we are deleting</param>
		/// <exception cref="SqlException">All SQL exceptions caused by executing DeleteWorkflowRoutingMember or SqlDataReader.</exception>
		public static void DeleteWorkflowRoutingMember(Workflow workflow, long workflowRoutingId, long workflowRoutingMemberId)
		{
			DbDataReader reader = null;

			try
			{
				// Get the parameters required for the DeleteWorkflowRoutingMember stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(DELETE_WORKFLOW_ROUTING_MEMBER_SP);
				// Workflow, routing, then member id, in the procedure's parameter order.
				SPParams[0].Value = workflow.Id;
				SPParams[1].Value = workflowRoutingId;
				SPParams[2].Value = workflowRoutingMemberId;

				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, DELETE_WORKFLOW_ROUTING_MEMBER_SP, SPParams);

				if(reader.Read())
				{
					int retVal = reader.GetInt32(0);
					// A nonzero status is reported as an incomplete routing rather than as a
					// failed delete.
					if (retVal != 0)
					{
						// If we get here, the stored procedure didn't return false.
						// This is an error condition so throw an exception.
						throw new WorkflowException(WorkflowErrCodes.IncompleteRouting);
					}
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		/// <summary>
		/// This method returns an existing Workflow Routing Member.  
		/// The WorkflowRoutingMember Object is returned to the caller.  If, for any reason, the WorkflowRoutingMember is not found,
		/// then a null is returned to the caller.
		/// </summary>
		/// <param name="routingId">The id of the Workflow Routing of the member to get.</param>
		/// <param name="userId">The id of the user whose routing members we are trying to get.</param>
		/// <returns>The existing WorkflowRoutingMember object.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing GetWorkflowRoutingMember or SqlDataReader.</exception>
		public static WorkflowRoutingMember GetWorkflowRoutingMember(long routingId, long userId)
		{
			DbDataReader reader = null;
			try 
			{
				// Get the parameters required for the GetWorkflowRoutingMember stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROUTING_MEMBER_SP);
				// Routing id first, then user id, the reverse of the create procedure's order.
				SPParams[0].Value = routingId;
				SPParams[1].Value = userId;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROUTING_MEMBER_SP, SPParams);

				if (reader.Read())
				{
					long id = reader.GetInt64(0);
					string email = reader.GetSqlString(2).ToString();
					return new WorkflowRoutingMember(id, userId, email, routingId);
				}

				return null;

			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}
	
		/// <summary>
		/// This method returns an ArrayList of WorkflowRoutingMember objects
		/// for a specified Workflow Routing.  If there are not any members
		/// with that routing id, an empty array list is returned. The array
		/// list is never returned null.
		/// </summary>
		/// <param name="routingId">Id of the workflow routing to get the members of.</param>
		/// <returns>An array list that contains workflow routing member objects, with an
		/// empty array list if there are not any.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing GetWorkflowRoutingMembers or SqlDataReader.</exception>
		public static ArrayList GetWorkflowRoutingMembersByRoutingId(long routingId)
		{
			DbDataReader reader = null;
			ArrayList retVal = null;
			try 
			{
				// Get the parameters required for the GetWorkflowRoutingMembers stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROUTING_MEMBERS_SP);
				SPParams[0].Value = routingId;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROUTING_MEMBERS_SP, SPParams);

				// Created only after the procedure has run; if it throws, the exception escapes
				// and null is never returned.
				retVal = new ArrayList();

				while (reader.Read())
				{
					// Members are returned in the order the procedure yields them.
					long id = reader.GetInt64(0);
					long userId = reader.GetInt64(1);
					string email = reader.GetSqlString(2).ToString();
					retVal.Add(new WorkflowRoutingMember(id, userId, email, routingId));
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			return retVal;
		}

		/// <summary>
		/// This method adds a Workflow  Role to a Workflow Routing  Member.  
		/// </summary>
		/// <param name="workflowRoutingMember">The Workflow Routing Member object we are adding the Workflow Role  to.</param>
		/// <param name="workflowRole">The Workflow Role  object we are adding to the Workflow Routing Member.</param>
		public static bool AddWorkflowRoutingMemberRole(WorkflowRoutingMember workflowRoutingMember, WorkflowRole workflowRole)
		{
			// Only the ids are passed on; always true when no exception is thrown.
			return AddWorkflowRoutingMemberRole(workflowRoutingMember.Id, workflowRole.Id);
		}

		/// <summary>
		/// This method adds a Workflow  Role to a Workflow Routing  Member.  
		/// </summary>
		/// <param name="workflowRoutingMemberId">The Workflow Routing Member we are adding the Workflow Role  to.</param>
		/// <param name="workflowRoleId">The Id of the Workflow Role  we are adding to the Workflow Role.</param>
		/// <returns>A boolean indicating if the operation succeeded.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing AddWorkflowRoutingMemberRole.</exception>
		public static bool AddWorkflowRoutingMemberRole(long workflowRoutingMemberId, long workflowRoleId)
		{
			// Get the parameters required for the AddWorkfLowRoutingMemberRole stored procedure.
			SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(ADD_WORKFLOW_ROUTING_MEMBER_ROLE_SP);
			SPParams[0].Value = workflowRoutingMemberId;
			SPParams[1].Value = workflowRoleId;

			// The stored procedure doesn't return anything.  It either wasn't successful or it was.
			// If it wasn't successful, it throws an exception.
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_WORKFLOW_ROUTING_MEMBER_ROLE_SP, SPParams);

			// A procedure failure comes back as an exception, so false is never returned.
			return true;
		}

		/// <summary>
		/// This method deletes an existing Workflow Routing Member's  Workflow Role.
		/// </summary>
		/// <param name="workflow">The current Workflow.</param>
		/// <param name="workflowRoutingId">The Workflow Routing we are deleting a routing member from.</param>
		/// <param name="workflowRoutingMemberId">The Workflow Routing Member we are deleting the Workflow Role  from.</param>
		/// <param name="workflowRoleId">The Workflow Role Id we are deleting from the Workflow Routing.</param>
		/// <exception cref="SqlException">All SQL exceptions caused by executing DeleteWorkflowRoutingMemberRole or SqlDataReader.</exception>
		public static void DeleteWorkflowRoutingMemberRole(Workflow workflow, long workflowRoutingId, long workflowRoutingMemberId, long workflowRoleId)
		{
			DbDataReader reader = null;
			try
			{
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(DELETE_WORKFLOW_ROUTING_MEMBER_ROLE_SP);
				// Workflow, routing, member and role id, in the procedure's parameter order.
				SPParams[0].Value = workflow.Id;
				SPParams[1].Value = workflowRoutingId;
				SPParams[2].Value = workflowRoutingMemberId;
				SPParams[3].Value = workflowRoleId;

				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, DELETE_WORKFLOW_ROUTING_MEMBER_ROLE_SP, SPParams);

				if(reader.Read())
				{
					int retVal = reader.GetInt32(0);
					// As with deleting a member, any nonzero status is reported as an incomplete
					// routing.
					if (retVal != 0)
					{
						// If we get here, the stored procedure didn't return false.
						// This is an error condition so throw an exception.
						throw new WorkflowException(WorkflowErrCodes.IncompleteRouting);
					}
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		/// <summary>
		/// This method returns an existing Workflow Routing Member's  Workflow Role.  
		/// The Workflow Role  Object is returned to the caller.  If, for any reason, the
		/// Workflow Routing or Workflow Routing Member does not exist, a null 
		/// is returned to the caller.
		/// </summary>
		/// <param name="workflowRoutingMemberId">The id of the Workflow Routing Member whose 
		/// Workflow Role  we are retrieving.</param>
		/// <param name="workflowRoleId">The Id of the Workflow Role whose existance we are checking.</param>
		/// <returns>The existing Workflow Role object.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing GetWorkflowRoutingMemberRole or SqlDataReader.</exception>
		public static WorkflowRole GetWorkflowRoutingMemberRole(long workflowRoutingMemberId, long workflowRoleId)
		{
			DbDataReader reader = null;

			try 
			{
				// Get the parameters required for the GetWorkflowRoutingMemberRole stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROUTING_MEMBER_ROLE_SP);
				SPParams[0].Value = workflowRoutingMemberId;
				SPParams[1].Value = workflowRoleId;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROUTING_MEMBER_ROLE_SP, SPParams);

				// A row is returned only when the member holds this role; no row means null.
				if(reader.Read())
				{
					long id = reader.GetInt64(0);
					string name = reader.GetSqlString(1).ToString();
					long workflowid = reader.GetInt64(2);
					return new WorkflowRole(id, name, workflowid);
				}

				return null;

			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}
	
		/// <summary>
		/// This method returns the Workflow Roles of a Workflow Routing Member.
		/// </summary>
		/// <param name="workflowRoutingMemberId">The id of the Workflow Routing Member whose 
		/// Workflow Role  we are retrieving.</param>
		/// <returns>An ArrayList populated with WorkflowRole Objects, if the WorkflowRoles exist.
		/// Other wise returns an empty ArrayList.</returns>
		/// <exception cref="SqlException">All SQL exceptions caused by executing GetWorkflowRoutingMemberRoles or SqlDataReader.</exception>
		public static ArrayList GetWorkflowRoutingMemberRoles(long workflowRoutingMemberId)
		{
			DbDataReader reader = null;

			ArrayList retValue = null;

			try 
			{
				// Get the parameters required for the GetWorkflowRoutingMemberRoles stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_ROUTING_MEMBER_ROLES_SP);
				SPParams[0].Value = workflowRoutingMemberId;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_WORKFLOW_ROUTING_MEMBER_ROLES_SP, SPParams);

				// Created after execution succeeds, so an empty list means the member has no
				// roles.
				retValue = new ArrayList();

				while(reader.Read())
				{
					long id = reader.GetInt64(0);
					string name = reader.GetSqlString(1).ToString();
					long workflowid = reader.GetInt64(2);
					retValue.Add(new WorkflowRole(id, name, workflowid));
				}

			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			return retValue;
		}
	
		/// <summary>
		/// This method checks to see if missing Workflow Routing Member's
		/// Workflow Roles exist.  An ArrayList of WorkflowRole objects is
		/// returned to the caller.  If there are no missing routing member
		/// roles, an empty arraylist is returned.
		/// </summary>
		/// <param name="workflowId">The id of the Workflow.</param>
		/// <param name="workflowRoutingId">The id of the Workflow Routing.</param>
		/// <returns>An ArrayList populated with WorkflowRole Objects, if the WorkflowRoles exist.
		/// Other wise returns an empty ArrayList.</returns>
		public static ArrayList GetMissingWorkflowRoutingMemberRoles(long workflowId, long workflowRoutingId)
		{
			DbDataReader reader = null;

			ArrayList retValue = null;

			try 
			{
				// Get the parameters required for the GetMissingWorkflowRoutingMemberRoles stored procedure.
				SqlParameter [] SPParams = SqlParameterCache.GetSpParameterSet(GET_MISSING_WORKFLOW_ROUTING_MEMBER_ROLES_SP);
				// The workflow id is reused for every returned role because this result set
				// carries only id and name.
				SPParams[0].Value = workflowId;
				SPParams[1].Value = workflowRoutingId;
				
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_MISSING_WORKFLOW_ROUTING_MEMBER_ROLES_SP, SPParams);

				retValue = new ArrayList();

				while(reader.Read())
				{
					long id = reader.GetInt64(0);
					string name = reader.GetSqlString(1).ToString();
					// Each role reports the requested workflow id, not one read from the row.
					retValue.Add(new WorkflowRole(id, name, workflowId));
				}

			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			return retValue;
		}
	}
}
