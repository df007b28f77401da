using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Data.SqlTypes;
using System.Collections;

using Connectivity.Core.Database;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Static data access for workflow cases. Every method fetches the cached parameter array for
	/// its stored procedure and fills it by position, so the index order must match the procedure's
	/// declared parameter order. Changing the procedure's signature means changing these
	/// assignments too.
	/// </summary>
	public class WorkflowCases
	{
		//-- Stored Procedure Names
		private const string CREATE_WORKFLOW_CASE_SP						= "CreateWorkflowCase";
		private const string ACTIVATE_WORKFLOW_CASE_SP						= "ActivateWorkflowCase";
		private const string EXECUTE_WORKFLOW_CASE_ACTIVITY_SP				= "ExecuteWorkflowCaseActivity";
		private const string ADD_WORKFLOW_CASE_PARTICIPANT_SP				= "AddWorkflowCaseParticipant";
		private const string GET_WORKFLOW_CASE_BYID_SP						= "GetWorkflowCase";
		private const string GET_WORKFLOW_CASE_BY_ENTITYID_SP				= "GetWorkflowCaseByEntityId";
		private const string GET_WORKFLOW_CASE_ACTIVITY_SP					= "GetWorkflowCaseActivity";
		private const string GET_WORKFLOW_CASE_ROUTING_MEMBER_SP			= "GetWorkflowCaseRoutingMember";
		private const string GET_WORKFLOW_CASE_ACTIVE_MEMBERS_SP			= "GetWorkflowCaseActiveMembers";
		private const string GET_WORKFLOW_CASE_MEMBERS_ACTIVITIES_SP		= "GetWorkflowCaseRoutingMemberActivities";
		private const string GET_WORKFLOW_CASE_CURRENT_STATE_ACTIVITY_HISTORY_SP = "GetWorkflowCaseCurrentStateActivityHistory";
		private const string GET_WORKFLOW_CASE_ACTIVITY_HISTORY_SP			= "GetWorkflowCaseActivityHistory";
		private const string GET_WORKFLOW_CASE_STATE_ACTIVITY_HISTORY_SP	= "GetWorkflowCaseStateActivityHistory";
		private const string GET_WORKFLOW_CASE_ACTIVITY_TRANSITION_HISTORY_SP = "GetWorkflowCaseActivityTransitionHistory";
		private const string GET_USER_WORKFLOW_CASE_WORKLIST_SP				= "GetUserWorkflowCaseWorklist";

		//----------------------------------------------------------------------------------
		public static WorkflowCase CreateWorkflowCase( Workflow workflow, WorkflowRouting workflowRouting,long workflowObjectId )
		{
			//-- Get the parameter set, from the metadata cache
			SqlParameter[] parameterSet = SqlParameterCache.GetSpParameterSet( CREATE_WORKFLOW_CASE_SP );

			//-- Set the parameter values
			parameterSet[0].Value = workflow.Id;				//-- Parameter 0 is @WorkflowId
			parameterSet[1].Value = workflowRouting.Id;		//-- Parameter 1 is @RoutingId
			parameterSet[2].Value = workflowObjectId;			//-- Parameter 2 is @ObjectId

			//-- Execute the stored procedure and select the scalar value
			long dbIdentity =
				(long)SqlAccess.ExecuteScalar(
				CommandType.StoredProcedure,
				CREATE_WORKFLOW_CASE_SP,
				parameterSet
				);

			//-- Cast to what we know it is, a long
			long workflowCaseId = (long)dbIdentity;

			//-- Create a new workflowCase and retrun it.
			WorkflowCase workflowCase = new WorkflowCase(
				workflow.Id,
				workflowCaseId,
				workflowObjectId,
				0
				);

			// The case is built locally rather than read back, with 0 as its fourth constructor
			// value, so anything else the procedure sets is not reflected until the case is
			// reloaded.
			return workflowCase;
		}

		//----------------------------------------------------------------------------------
		public static WorkflowCase ActivateWorkflowCase( WorkflowCase workflowCase )
		{
			// Declared outside the try so the finally block can close the reader if reading or
			// mapping throws before the explicit Close.
			DbDataReader Reader = null;
			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( ACTIVATE_WORKFLOW_CASE_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 ACTIVATE_WORKFLOW_CASE_SP,
					 ParameterSet
					 );

				//-- create the workflowCase
				WorkflowCase theCase = null;
				// At most one row is read. If the procedure returns none, the method returns null,
				// so callers must check for it.
				if ( Reader.Read() )
				{
					// Columns are read by ordinal and must stay in this order and type; GetInt64
					// throws on a NULL value or a non-bigint column.
					long __workflowCaseId = Reader.GetInt64( 0 );
					long workflowId = Reader.GetInt64( 1 );
					long WorkflowCaseId = Reader.GetInt64( 2 );
					long workflowObjectId = Reader.GetInt64( 3 );

					//-- And set the return value
					theCase = new WorkflowCase( workflowId, __workflowCaseId, workflowObjectId, WorkflowCaseId );

				}

				//-- Close the reader
				Reader.Close();

				//-- return
				return theCase;
			}
			finally
			{
				// Only reached with an open reader when an exception skipped the explicit Close;
				// closing twice is avoided by the IsClosed check.
				if ( Reader != null && !Reader.IsClosed )
					Reader.Close();
			}
		}

		//----------------------------------------------------------------------------------
		public static WorkflowCase ExecuteWorkflowCaseActivity(WorkflowCase workflowCase, WorkflowCaseRoutingMember routingMember, WorkflowActivity workflowActivity)
		{
			DbDataReader Reader = null;
			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( EXECUTE_WORKFLOW_CASE_ACTIVITY_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId
				ParameterSet[1].Value = routingMember.Id;              //-- Parameter 1 is @RoutingMemberId
				ParameterSet[2].Value = workflowActivity.Id;           //-- Parameter 2 is @WorkflowActivityId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 EXECUTE_WORKFLOW_CASE_ACTIVITY_SP,
					 ParameterSet
					 );

				//-- Declare the workflowCase we'll eventually return
				WorkflowCase theCase = null;
				// Returns the case as the procedure reports it after the activity runs, or null
				// when it returns no row.
				if ( Reader.Read() )
				{
					// Same four-column layout as ActivateWorkflowCase and GetWorkflowCase; keep
					// the three in step if the result shape changes.
					long __workflowCaseId = Reader.GetInt64( 0 );
					long workflowId = Reader.GetInt64( 1 );
					long WorkflowCaseId = Reader.GetInt64( 2 );
					long workflowObjectId = Reader.GetInt64( 3 );

					//-- And set the return value
					theCase = new WorkflowCase( workflowId, __workflowCaseId, workflowObjectId, WorkflowCaseId );
				}

				//-- Save the variable and close the reader
				Reader.Close();

				//-- return
				return theCase;
			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed )
					Reader.Close();
			}
		}

		//----------------------------------------------------------------------------------
		public static WorkflowCase GetWorkflowCase(long workflowCaseId)
		{
			DbDataReader Reader = null;
			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_BYID_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCaseId;               //-- Parameter 0 is @WorkflowCaseId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_BYID_SP,
					 ParameterSet
					 );

				//-- Declare the workflowCase we'll eventually return
				WorkflowCase theCase = null;
				// Null means no case with this id.
				if ( Reader.Read() )
				{
					long __workflowCaseId = Reader.GetInt64( 0 );
					long workflowId = Reader.GetInt64( 1 );
					long WorkflowCaseId = Reader.GetInt64( 2 );
					long workflowObjectId = Reader.GetInt64( 3 );

					//-- And set the return value
					theCase = new WorkflowCase( workflowId, __workflowCaseId, workflowObjectId, WorkflowCaseId );
				}
				
				//-- Save the variable and close the reader
				Reader.Close();
				
				//-- return
				return theCase;
			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed )
					Reader.Close();
			}
		}

		//----------------------------------------------------------------------------------
		public static WorkflowCase GetWorkflowCaseByEntityId(long entityId)
		{
			DbDataReader Reader = null;
			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_BY_ENTITYID_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = entityId;               //-- Parameter 0 is @EntityId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_BY_ENTITYID_SP,
					 ParameterSet
					 );

				//-- Declare the workflowCase we'll eventually return
				WorkflowCase theCase = null;
				if ( Reader.Read() )
				{
					// This procedure returns the object id in column 2 and the value passed as the
					// constructor's fourth argument in column 3, the reverse of the other case
					// queries. Reorder these reads only together with the procedure.
					long __workflowCaseId = Reader.GetInt64( 0 );
					long workflowId = Reader.GetInt64( 1 );
					long workflowObjectId = Reader.GetInt64( 2 );
					long WorkflowCaseId = Reader.GetInt64( 3 );

					//-- And set the return value
					theCase = new WorkflowCase( workflowId, __workflowCaseId, workflowObjectId, WorkflowCaseId );
				}

				//-- Save the variable and close the reader
				Reader.Close();

				//-- return
				return theCase;
			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed )
					Reader.Close();
			}
		}

		//----------------------------------------------------------------------------------
		public static WorkflowActivity GetWorkflowCaseActivity( WorkflowCase workflowCase, string activityName )
		{
			DbDataReader Reader = null;
			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_ACTIVITY_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId
				// Matched by name, so the returned activity carries the caller's string rather
				// than the stored one.
				ParameterSet[1].Value = activityName;						//-- Parameter 1 is @ActivityName

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_ACTIVITY_SP,
					 ParameterSet
					 );

				//-- Declare the activity we'll eventually return
				WorkflowActivity activity = null;
				if ( Reader.Read() )
				{
					long activityId = Reader.GetInt64(0);
					long workflowId = Reader.GetInt64(1);
					// Column 2 is read but not passed to the constructor.
					string startState = Reader.GetSqlString(2).ToString();
					// A NULL end state becomes 0, so 0 stands for "no end state" in the returned
					// activity.
					long endStateId = (Reader.IsDBNull(3)) ? 0 : Reader.GetInt64(3);
							
					//-- And set the return value
					activity = new WorkflowActivity(workflowId, activityId, activityName, endStateId);					
				}
				
				//-- Save the variable and close the reader
				Reader.Close();

				//-- return
				return activity;
			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}
		} // GetWorkflowCaseActivity

		//----------------------------------------------------------------------------------
		public static ArrayList GetWorkflowCaseRoutingMemberActivities(WorkflowCase workflowCase, WorkflowCaseRoutingMember workflowCaseRoutingMember)
		{
			DbDataReader Reader = null;
			// The capacity is only an initial size; the list grows for any number of rows and is
			// empty, not null, when none come back.
			ArrayList activities = new ArrayList(3);

			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_MEMBERS_ACTIVITIES_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;						//-- Parameter 0 is @WorkflowCaseId
				ParameterSet[1].Value = workflowCaseRoutingMember.Id;		//-- Parameter 1 is @WorkflowCaseRoutingMemberId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_MEMBERS_ACTIVITIES_SP,
					 ParameterSet
					 );

				while ( Reader.Read() )
				{
					long activityId = Reader.GetInt64(0);
					long workflowId = Reader.GetInt64(1);
					string activityName = Reader.GetSqlString(2).ToString();
					// As in GetWorkflowCaseActivity, a NULL end state maps to 0.
					long endStateId = (Reader.IsDBNull(3)) ? 0 : Reader.GetInt64(3);
							
					//-- And set the return value
					activities.Add(new WorkflowActivity(workflowId, activityId, activityName, endStateId));					
				}
				
				//-- Close the reader
				Reader.Close();

				//-- return
				return activities;
			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}
		} // GetWorkflowCaseRoutingMemberActivities

		//----------------------------------------------------------------------------------
		public static ArrayList GetWorkflowCaseActiveMembers(WorkflowCase workflowCase)
		{
			DbDataReader Reader = null;
			ArrayList caseMembers = new ArrayList();

			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_ACTIVE_MEMBERS_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_ACTIVE_MEMBERS_SP,
					 ParameterSet
					 );

				// Each row becomes one routing member. Any NULL in columns 0 to 2 throws, and
				// column 3 must be a string column.
				while ( Reader.Read() )
				{
					long workflowCaseRoutingMemberId = Reader.GetInt64(0);
					long workflowRoutingMemberId = Reader.GetInt64(1);
					long participantId = Reader.GetInt64(2);
					string participantName = Reader.GetSqlString(3).ToString();
							
					//-- And set the return value
					caseMembers.Add(new WorkflowCaseRoutingMember(workflowCaseRoutingMemberId, workflowRoutingMemberId, participantName, participantId));					
				}
				
				//-- Close the reader
				Reader.Close();

				//-- return
				return caseMembers;
			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}
		} // GetWorkflowCaseActiveMembers

		//----------------------------------------------------------------------------------
		public static ArrayList GetWorkflowCaseCurrentStateActivityHistory(WorkflowCase workflowCase)
		{
			DbDataReader Reader = null;
			ArrayList workflowCaseActiveMemberHistory = null;

			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_CURRENT_STATE_ACTIVITY_HISTORY_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_CURRENT_STATE_ACTIVITY_HISTORY_SP,
					 ParameterSet
					 );

				// Created only after the procedure call succeeds. If the call throws, the
				// exception propagates, so a returned list is never null, only possibly empty.
				workflowCaseActiveMemberHistory = new ArrayList();
				while ( Reader.Read() )
				{
					long WorkflowCaseId = Reader.GetInt64(0);
					long workflowCaseActivityHistoryId = Reader.GetInt64(1);
					string workflowStateName = Reader.GetSqlString(2).ToString();
					long workflowStateId = Reader.GetInt64(3);
					string workflowCaseActivityName = Reader.GetSqlString(4).ToString();
					// A NULL activity id becomes -1 and a NULL participant stays null; all other
					// columns must be non-NULL or the Get calls throw.
					long workflowCaseActivityId = (Reader.IsDBNull(5) ? -1 : Reader.GetInt64(5));
					string participant = (Reader.IsDBNull(6) ? null : Reader.GetSqlString(6).ToString());
					// Values read from SQL Server have DateTimeKind.Unspecified, which ToLocalTime
					// treats as UTC. For example, a stored 12:00 shows as 13:00 on a server at
					// UTC+1. Stored times must therefore be UTC.
					DateTime activityDate = Reader.GetDateTime(7).ToLocalTime();
					long workflowCaseRoutingMemberId = Reader.GetInt64(8);
					long participantId = Reader.GetInt64(9);
					string participantName = Reader.GetSqlString(10).ToString();
							
					//-- And set the return value
					workflowCaseActiveMemberHistory.Add(
						new WorkflowCaseActivityHistory(
							WorkflowCaseId,
							workflowCaseActivityHistoryId,
							workflowStateName,
							workflowStateId,
							workflowCaseActivityName,
							workflowCaseActivityId,
							participant,
							activityDate,
							workflowCaseRoutingMemberId,
							participantId,
							participantName)
							);					
				}
				
				//-- Close the reader
				Reader.Close();

			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}

			//-- Return the results
			return workflowCaseActiveMemberHistory;

		} // GetWorkflowCaseCurrentStateActivityHistory

		//----------------------------------------------------------------------------------
		public static ArrayList GetWorkflowCaseActivityHistory(WorkflowCase workflowCase)
		{
			DbDataReader Reader = null;
			ArrayList workflowCaseActiveMemberHistory = null;

			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_ACTIVITY_HISTORY_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_ACTIVITY_HISTORY_SP,
					 ParameterSet
					 );

				workflowCaseActiveMemberHistory = new ArrayList();
				// Same eleven-column history layout and NULL handling as
				// GetWorkflowCaseCurrentStateActivityHistory, but covering the whole case rather
				// than its current state.
				while ( Reader.Read() )
				{
					long WorkflowCaseId = Reader.GetInt64(0);
					long workflowCaseActivityHistoryId = Reader.GetInt64(1);
					string workflowStateName = Reader.GetSqlString(2).ToString();
					long workflowStateId = Reader.GetInt64(3);
					string workflowCaseActivityName = Reader.GetSqlString(4).ToString();
					// NULL activity id becomes -1, as in the other history readers.
					long workflowCaseActivityId = (Reader.IsDBNull(5) ? -1 : Reader.GetInt64(5));
					string participant = (Reader.IsDBNull(6) ? null : Reader.GetSqlString(6).ToString());
					// Stored times are assumed to be UTC, as above.
					DateTime activityDate = Reader.GetDateTime(7).ToLocalTime();
					long workflowCaseRoutingMemberId = Reader.GetInt64(8);
					long participantId = Reader.GetInt64(9);
					string participantName = Reader.GetSqlString(10).ToString();
							
					//-- And set the return value
					workflowCaseActiveMemberHistory.Add(
						new WorkflowCaseActivityHistory(
						WorkflowCaseId,
						workflowCaseActivityHistoryId,
						workflowStateName,
						workflowStateId,
						workflowCaseActivityName,
						workflowCaseActivityId,
						participant,
						activityDate,
						workflowCaseRoutingMemberId,
						participantId,
						participantName)
						);					
				}
				
				//-- Close the reader
				Reader.Close();

			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}

			//-- Return the results
			return workflowCaseActiveMemberHistory;

		} // GetWorkflowCaseActivityHistory

		//----------------------------------------------------------------------------------
		public static ArrayList GetWorkflowCaseActivityHistory(WorkflowCase workflowCase, WorkflowState workflowState)
		{
			DbDataReader Reader = null;
			ArrayList workflowCaseActiveMemberHistory = null;

			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_STATE_ACTIVITY_HISTORY_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId
				// This overload narrows the history to one state through a separate procedure, but
				// rows are mapped exactly as in the other history readers.
				ParameterSet[1].Value = workflowState.Id;               //-- Parameter 1 is @WorkflowStateId

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_STATE_ACTIVITY_HISTORY_SP,
					 ParameterSet
					 );

				workflowCaseActiveMemberHistory = new ArrayList();
				while ( Reader.Read() )
				{
					long WorkflowCaseId = Reader.GetInt64(0);
					long workflowCaseActivityHistoryId = Reader.GetInt64(1);
					string workflowStateName = Reader.GetSqlString(2).ToString();
					long workflowStateId = Reader.GetInt64(3);
					string workflowCaseActivityName = Reader.GetSqlString(4).ToString();
					long workflowCaseActivityId = (Reader.IsDBNull(5) ? -1 : Reader.GetInt64(5));
					string participant = (Reader.IsDBNull(6) ? null : Reader.GetSqlString(6).ToString());
					DateTime activityDate = Reader.GetDateTime(7).ToLocalTime();
					long workflowCaseRoutingMemberId = Reader.GetInt64(8);
					long participantId = Reader.GetInt64(9);
					string participantName = Reader.GetSqlString(10).ToString();
							
					//-- And set the return value
					workflowCaseActiveMemberHistory.Add(
						new WorkflowCaseActivityHistory(
						WorkflowCaseId,
						workflowCaseActivityHistoryId,
						workflowStateName,
						workflowStateId,
						workflowCaseActivityName,
						workflowCaseActivityId,
						participant,
						activityDate,
						workflowCaseRoutingMemberId,
						participantId,
						participantName)
						);					
				}
				
				//-- Close the reader
				Reader.Close();

			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}

			//-- Return the results
			return workflowCaseActiveMemberHistory;

		} // GetWorkflowCaseActivityHistory

		//----------------------------------------------------------------------------------
		public static ArrayList GetWorkflowCaseActivityTransitionHistory(WorkflowCase workflowCase, WorkflowState workflowState, bool mostRecentOnly)
		{
			DbDataReader Reader = null;
			ArrayList workflowCaseActiveMemberHistory = null;

			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_WORKFLOW_CASE_ACTIVITY_TRANSITION_HISTORY_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = workflowCase.Id;               //-- Parameter 0 is @WorkflowCaseId
				ParameterSet[1].Value = workflowState.Id;              //-- Parameter 1 is @WorkflowStateId
				// Sent as the integer 1 or 0 rather than a bool so the procedure's flag parameter
				// gets a numeric value.
				ParameterSet[2].Value = mostRecentOnly ? 1 : 0;		  //-- Parameter 2 is @MostRecentOnly

				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_WORKFLOW_CASE_ACTIVITY_TRANSITION_HISTORY_SP,
					 ParameterSet
					 );

				workflowCaseActiveMemberHistory = new ArrayList();
				while ( Reader.Read() )
				{
					long WorkflowCaseId = Reader.GetInt64(0);
					long workflowCaseActivityHistoryId = Reader.GetInt64(1);
					string workflowStateName = Reader.GetSqlString(2).ToString();
					long workflowStateId = Reader.GetInt64(3);
					string workflowCaseActivityName = Reader.GetSqlString(4).ToString();
					// NULL activity id becomes -1 and a NULL participant stays null, matching the
					// other history readers.
					long workflowCaseActivityId = (Reader.IsDBNull(5) ? -1 : Reader.GetInt64(5));
					string participant = (Reader.IsDBNull(6) ? null : Reader.GetSqlString(6).ToString());
					DateTime activityDate = Reader.GetDateTime(7).ToLocalTime();
					long workflowCaseRoutingMemberId = Reader.GetInt64(8);
					long participantId = Reader.GetInt64(9);
					string participantName = Reader.GetSqlString(10).ToString();
							
					//-- And set the return value
					workflowCaseActiveMemberHistory.Add(
						new WorkflowCaseActivityHistory(
						WorkflowCaseId,
						workflowCaseActivityHistoryId,
						workflowStateName,
						workflowStateId,
						workflowCaseActivityName,
						workflowCaseActivityId,
						participant,
						activityDate,
						workflowCaseRoutingMemberId,
						participantId,
						participantName)
						);					
				}
				
				//-- Close the reader
				Reader.Close();

			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}

			//-- Return the results
			return workflowCaseActiveMemberHistory;

		} // GetWorkflowCaseActivityTransitionHistory

		//-----------------------------------------------------------------
		public static ArrayList GetUserWorklist(User user)
		{
			// Delegates so that both overloads share one query.
			return GetUserWorklist(user.Id);
		}

		//-----------------------------------------------------------------
		public static ArrayList GetUserWorklist(long userId)
		{	
			DbDataReader Reader = null;
			// Empty when the user has no pending items; the capacity is only an initial size.
			ArrayList cases = new ArrayList(3);
			
			try
			{
				//-- Get the parameter set, from the metadata cache
				SqlParameter[] ParameterSet =
					 SqlParameterCache.GetSpParameterSet( GET_USER_WORKFLOW_CASE_WORKLIST_SP );

				//-- Set the parameter values
				ParameterSet[0].Value = userId;
				
				//-- Execute the stored procedure and select the data reader
				Reader =
					 SqlAccess.ExecuteReader(
					 CommandType.StoredProcedure,
					 GET_USER_WORKFLOW_CASE_WORKLIST_SP,
					 ParameterSet
					 );

				while ( Reader.Read() )
				{
					long workflowCaseRoutingMemberId = Reader.GetInt64(0);
					long workflowRoutingMemberId = Reader.GetInt64(1);
					long WorkflowCaseId = Reader.GetInt64(2);
					long workflowObjectId = Reader.GetInt64(3);
					// The constructor arguments are passed positionally in this order, which
					// differs from the order the columns are read. The four columns must keep
					// these positions to fill the same constructor slots.
					cases.Add(new WorkflowCase(workflowRoutingMemberId, workflowCaseRoutingMemberId, WorkflowCaseId, workflowObjectId));
				}
					 
				//-- Close the reader
				Reader.Close();
				
				//-- return
				return cases;
			}
			finally
			{
				if ( Reader != null && !Reader.IsClosed)
					Reader.Close();
			}
			
		} // GetUserWorklist
	}
}
