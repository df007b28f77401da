/*
 * Reads and changes workflow case routings, their members, member roles and routing activities
 * through stored procedures. Each method fetches the cached parameter array for a procedure name,
 * fills it by position, runs the procedure through SqlAccess and maps result columns by ordinal
 * into objects from the Objects namespace. Readers are closed on the normal path, and again in a
 * finally block when an exception leaves them open. Overloads that take objects only pull out an
 * Id or UserId and delegate to the overload taking raw ids.
 */
using System.Collections;
using System.Data.SqlClient;
using System.Data.Common;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using ObjectsCore = Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	///   WorkflowCaseRoutings provides methods for accessing WorkflowCaseRoutings entities.
	/// </summary>
	public class WorkflowCaseRoutings
	{
		/// <summary>
		/// Each constant serves both as the key for the cached parameter set and as the command
		/// text, so one value keeps the two in step; it must match a procedure name in the
		/// database.
		/// </summary>
		private const string GET_WORKFLOW_CASE_ROUTING_SP = "GetWorkflowCaseRouting";
		private const string GET_WORKFLOW_CASE_ROUTING_MEMBER_SP = "GetWorkflowCaseRoutingMember";
		private const string GET_WORKFLOW_CASE_ROUTING_MEMBERS_SP = "GetWorkflowCaseRoutingMembers";
		private const string GET_WORKFLOW_CASE_ROUTING_MEMBER_BYUSERID_SP = "GetWorkflowCaseRoutingMemberByUserId";
		private const string ADD_WORKFLOW_CASE_ROUTING_MEMBER_SP = "AddWorkflowCaseRoutingMember";
		private const string ADD_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP = "AddWorkflowCaseRoutingMemberRole";
        private const string ADD_WORKFLOW_CASE_ROUTING_MEMBER_ROLEID_SP = "AddWorkflowCaseRoutingMemberRoleId";
		private const string REMOVE_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP = "RemoveWorkflowCaseRoutingMemberRole";
		private const string GET_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP = "GetWorkflowCaseRoutingMemberRole";
		private const string GET_WORKFLOW_CASE_ROUTING_MEMBER_ROLES_SP = "GetWorkflowCaseRoutingMemberRoles";
		private const string GET_WORKFLOW_CASE_ROUTING_ACTIVITY_SP = "GetWorkflowCaseRoutingActivity";

		public static ObjectsCore.WorkflowCaseRouting GetWorkflowCaseRouting(ObjectsCore.WorkflowCase workflowCase)
		{
			// Reads workflowCase.Id directly, so a null case throws NullReferenceException before
			// any database call.
			return GetWorkflowCaseRouting(workflowCase.Id);
		}

		public static ObjectsCore.WorkflowCaseRouting GetWorkflowCaseRouting(long workflowCaseId)
		{
			DbDataReader reader = null;

			try
			{
				//Run the GetWorkflowCaseRouting Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_CASE_ROUTING_SP);
				// Parameters are filled by index, so this order must follow the procedure's
				// declared parameter order.
				parameters[0].Value = workflowCaseId;

				reader = SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure, GET_WORKFLOW_CASE_ROUTING_SP, parameters);

				ObjectsCore.WorkflowCaseRouting workflowCaseRouting = null;
				// Only the first row is read; when the procedure returns no row the method returns
				// null rather than throwing.
				if (reader.Read())
				{
					long id = reader.GetInt64(0);
					// Column 1 is not read; the routing is built with the workflowCaseId argument
					// instead.
					long workflowCaseWorkflowActivityId = reader.GetInt64(2);
					workflowCaseRouting = new ObjectsCore.WorkflowCaseRouting(id, workflowCaseId, workflowCaseWorkflowActivityId);
				}
				// After this close IsClosed is true, so the finally block does nothing more on the
				// normal path; it only closes a reader left open by an exception.
				reader.Close();

				return workflowCaseRouting;
			}
			finally
			{
				// A null reader means ExecuteReader itself threw; an open one means the failure
				// came while reading rows.
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		public static ObjectsCore.WorkflowCaseRoutingMember GetWorkflowCaseRoutingMember(ObjectsCore.WorkflowCase workflowCase, long userId)
		{
			return GetWorkflowCaseRoutingMember(workflowCase.Id, userId);
		}

		public static ObjectsCore.WorkflowCaseRoutingMember GetWorkflowCaseRoutingMember(ObjectsCore.WorkflowCase workflowCase, ObjectsCore.User user)
		{
			return GetWorkflowCaseRoutingMember(workflowCase.Id, user.Id);
		}

		/// <summary>
		/// Looks a member up by case and user rather than by member id; the result carries the
		/// userId argument, not a value read from the row.
		/// </summary>
		public static ObjectsCore.WorkflowCaseRoutingMember GetWorkflowCaseRoutingMember(long workflowCaseId, long userId)
		{
			
			DbDataReader reader = null;

			try
			{
				//Run the GetWorkflowCaseRoutingMemberByUserId Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_CASE_ROUTING_MEMBER_BYUSERID_SP);
				parameters[0].Value = workflowCaseId;
				parameters[1].Value = userId;

				reader =
					SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure,
					                        GET_WORKFLOW_CASE_ROUTING_MEMBER_BYUSERID_SP, parameters);

				ObjectsCore.WorkflowCaseRoutingMember workflowCaseRoutingMember = null;
				if (reader.Read())
				{
					long id = reader.GetInt64(0);
					long workflowCaseRoutingId = reader.GetInt64(2);
					// GetSqlString(...).ToString() turns a database NULL login name into the text
					// "Null" instead of a null string.
					string loginName = reader.GetSqlString(3).ToString();
					workflowCaseRoutingMember = new ObjectsCore.WorkflowCaseRoutingMember(id, userId, loginName, workflowCaseRoutingId);
				}
				reader.Close();

				return workflowCaseRoutingMember;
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
		/// Returns every member row in the order the procedure yields them, and an empty ArrayList
		/// when there are none. Elements are WorkflowCaseRoutingMember objects, so callers must
		/// cast them.
		/// </summary>
		public static ArrayList GetWorkflowCaseRoutingMembers(long workflowCaseId)
		{
			DbDataReader reader = null;

			try
			{
				//Run the GetWorkflowCaseRoutingMembers Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_CASE_ROUTING_MEMBERS_SP);
				parameters[0].Value = workflowCaseId;

				reader =
					SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure,
					                        GET_WORKFLOW_CASE_ROUTING_MEMBERS_SP, parameters);

				ArrayList workflowCaseRoutingMembers = new ArrayList();

				while (reader.Read())
				{
					// Member rows share one layout: 0 member id, 1 user id, 2 routing id, 3 login
					// name. GetInt64 throws if one of these id columns is NULL.
					long id = reader.GetInt64(0);
					long userId = reader.GetInt64(1);
					long workflowCaseRoutingId = reader.GetInt64(2);
					string loginName = reader.GetSqlString(3).ToString();
					workflowCaseRoutingMembers.Add(new ObjectsCore.WorkflowCaseRoutingMember(id, userId, loginName, workflowCaseRoutingId));
				}
				reader.Close();

				return workflowCaseRoutingMembers;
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
		/// Same mapping as the case-and-user lookup, but keyed on the member's own id, and the user
		/// id comes from column 1.
		/// </summary>
		public static ObjectsCore.WorkflowCaseRoutingMember GetWorkflowCaseRoutingMember(long workflowCaseRoutingMemberId)
		{
			DbDataReader reader = null;

			try
			{
				//Run the GetWorkflowCaseRoutingMember Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_CASE_ROUTING_MEMBER_SP);
				parameters[0].Value = workflowCaseRoutingMemberId;

				reader =
					SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure,
											GET_WORKFLOW_CASE_ROUTING_MEMBER_SP, parameters);

				ObjectsCore.WorkflowCaseRoutingMember workflowCaseRoutingMember = null;
				if (reader.Read())
				{
					long id = reader.GetInt64(0);
					long userId = reader.GetInt64(1);
					long workflowCaseRoutingId = reader.GetInt64(2);
					string loginName = reader.GetSqlString(3).ToString();
					workflowCaseRoutingMember = new ObjectsCore.WorkflowCaseRoutingMember(id, userId, loginName, workflowCaseRoutingId);
				}
				reader.Close();

				return workflowCaseRoutingMember;
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}

		public static ObjectsCore.WorkflowCaseRoutingMember AddWorkflowCaseRoutingMember(ObjectsCore.WorkflowCase workflowCase, ObjectsCore.User user)
		{
			return AddWorkflowCaseRoutingMember(workflowCase.Id, user.Id);
		}

		/// <summary>
		/// The add procedure must return the new member row, which is then mapped like a lookup
		/// result; if it returns no row, this method returns null.
		/// </summary>
		public static ObjectsCore.WorkflowCaseRoutingMember AddWorkflowCaseRoutingMember(long workflowCaseId, long userId)
		{
			DbDataReader reader = null;

			try
			{
				//Run the AddWorkflowCaseRoutingMember Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(ADD_WORKFLOW_CASE_ROUTING_MEMBER_SP);
				parameters[0].Value = workflowCaseId;
				parameters[1].Value = userId;

				//Specify the Insert stored procedure
				reader =
					SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure,
											ADD_WORKFLOW_CASE_ROUTING_MEMBER_SP, parameters);

				ObjectsCore.WorkflowCaseRoutingMember workflowCaseRoutingMember = null;
				if (reader.Read())
				{
					long id = reader.GetInt64(0);
					long workflowCaseRoutingId = reader.GetInt64(2);
					string loginName = reader.GetSqlString(3).ToString();
					// The user id comes from the argument, not the row, as in the case-and-user
					// lookup.
					workflowCaseRoutingMember = new ObjectsCore.WorkflowCaseRoutingMember(id, userId, loginName, workflowCaseRoutingId);
				}
				reader.Close();

				return workflowCaseRoutingMember;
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
		/// Passes the member's UserId, not its member Id, because the lower overloads identify the
		/// member by case and user together.
		/// </summary>
		public static void AddWorkflowCaseRoutingMemberRole(ObjectsCore.WorkflowCase workflowCase, ObjectsCore.WorkflowCaseRoutingMember workflowCaseRoutingMember, ObjectsCore.WorkflowRole workflowRole)
		{
			AddWorkflowCaseRoutingMemberRole(workflowCase.Id, workflowCaseRoutingMember.UserId, workflowRole.Id);
		}

		/// <summary>
		/// Identifies the role by its name; the overload below does the same with a numeric role id
		/// through a separate procedure.
		/// </summary>
		public static void AddWorkflowCaseRoutingMemberRole(long workflowCaseId, long userId, string roleName)
		{
			DbDataReader reader = null;

			try
			{
				//Run the AddWorkflowCaseRoutingMemberRole Stored procedure
				//Get the parameter array for the AddWorkflowCaseRoutingMemberRole SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(ADD_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP);
				parameters[0].Value = workflowCaseId;
				parameters[1].Value = userId;
				parameters[2].Value = roleName;

				//Specify the Insert stored procedure
			    SqlAccess.ExecuteScalar(System.Data.CommandType.StoredProcedure, ADD_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP, parameters);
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
        /// Same three positional values as the name overload, with parameter 2 holding the role id
        /// instead of its name.
        /// </summary>
        public static void AddWorkflowCaseRoutingMemberRole(long workflowCaseId, long userId, long roleId)
        {
            DbDataReader reader = null;

            try
            {
                //Run the AddWorkflowCaseRoutingMemberRoleId Stored procedure
                //Get the parameter array for the AddWorkflowCaseRoutingMemberRoleId SP from cache
                SqlParameter[] parameters =
                    SqlParameterCache.GetSpParameterSet(ADD_WORKFLOW_CASE_ROUTING_MEMBER_ROLEID_SP);
                parameters[0].Value = workflowCaseId;
                parameters[1].Value = userId;
                parameters[2].Value = roleId;

                //Specify the Insert stored procedure
                SqlAccess.ExecuteScalar(System.Data.CommandType.StoredProcedure, ADD_WORKFLOW_CASE_ROUTING_MEMBER_ROLEID_SP, parameters);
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
		/// Passes the routing member's user id, which the overload below expects. The add
		/// overload passes UserId as well.
		/// </summary>
		public static void RemoveWorkflowCaseRoutingMemberRole(ObjectsCore.WorkflowCase workflowCase, ObjectsCore.WorkflowCaseRoutingMember workflowCaseRoutingMember, ObjectsCore.WorkflowRole workflowRole)
		{
			RemoveWorkflowCaseRoutingMemberRole(workflowCase.Id, workflowCaseRoutingMember.UserId, workflowRole.Id);
		}

		/// <summary>
		/// The procedure reports its outcome as an Int32 in column 0 of the first row: 0 passes,
		/// any other value throws WorkflowException with IncompleteRouting. If it returns no row,
		/// the method completes without error.
		/// </summary>
		public static void RemoveWorkflowCaseRoutingMemberRole(long workflowCaseId, long userId, long roleId)
		{
			DbDataReader reader = null;

			try
			{
				//Run the RemoveWorkflowCaseRoutingMemberRole Stored procedure
				//Get the parameter array for the RemoveWorkflowCaseRoutingMemberRole SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(REMOVE_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP);
				parameters[0].Value = workflowCaseId;
				parameters[1].Value = userId;
				parameters[2].Value = roleId;

				// Opened as a reader rather than run for a scalar so that the status row can be
				// checked.
				reader = SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure, REMOVE_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP, parameters);
				if(reader.Read())
				{
					// GetInt32 requires the status column to be a 32-bit integer; a NULL or wider
					// value throws before the comparison.
					int returnCode = reader.GetInt32(0);
					if(returnCode != 0)
					{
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
		/// Looks up one role held by a member and returns null when the procedure returns no row.
		/// </summary>
		public static ObjectsCore.WorkflowRole GetWorkflowCaseRoutingMemberRole(long workflowCaseRoutingMemberId, long workflowRoleId)
		{
			DbDataReader reader = null;

			try
			{
				//Run the GetWorkflowCaseRoutingMemberRole Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP);
				parameters[0].Value = workflowCaseRoutingMemberId;
				parameters[1].Value = workflowRoleId;

				reader =
					SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure,
											GET_WORKFLOW_CASE_ROUTING_MEMBER_ROLE_SP, parameters);

				ObjectsCore.WorkflowRole workflowRole = null;
				if (reader.Read())
				{
					// Role rows use one layout: 0 role id, 1 name, 2 workflow id;
					// GetWorkflowCaseRoutingMemberRoles reads the same layout.
					long id = reader.GetInt64(0);
					string name = reader.GetSqlString(1).ToString();
					long workflowId = reader.GetInt64(2);
					workflowRole = new ObjectsCore.WorkflowRole(id, name, workflowId);
				}
				reader.Close();

				return workflowRole;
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
		/// Returns an ArrayList of WorkflowRole objects, empty when the member has no roles.
		/// </summary>
		public static ArrayList GetWorkflowCaseRoutingMemberRoles(long workflowCaseRoutingMemberId)
		{
			DbDataReader reader = null;

			try
			{
				//Run the GetWorkflowCaseRoutingMemberRoles Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_CASE_ROUTING_MEMBER_ROLES_SP);
				parameters[0].Value = workflowCaseRoutingMemberId;

				reader =
					SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure,
											GET_WORKFLOW_CASE_ROUTING_MEMBER_ROLES_SP, parameters);

				ArrayList workflowRoles = new ArrayList();

				while (reader.Read())
				{
					long id = reader.GetInt64(0);
					string name = reader.GetSqlString(1).ToString();
					long workflowId = reader.GetInt64(2);
					workflowRoles.Add(new ObjectsCore.WorkflowRole(id, name, workflowId));
				}

				reader.Close();

				return workflowRoles;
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
		/// Returns null when no activity row matches the pair of routing id and activity id.
		/// </summary>
		public static ObjectsCore.WorkflowCaseRoutingActivity GetWorkflowCaseRoutingActivity(long workflowCaseRoutingId, long workflowActivityId)
		{
			ObjectsCore.WorkflowCaseRoutingActivity workflowCaseRoutingActivity = null;
			
			DbDataReader reader = null;

			try
			{
				//Run the GetWorkflowCaseRoutingActivity Stored procedure
				//Get the parameter array for the SP from cache
				SqlParameter[] parameters =
					SqlParameterCache.GetSpParameterSet(GET_WORKFLOW_CASE_ROUTING_ACTIVITY_SP);
				parameters[0].Value = workflowCaseRoutingId;
				parameters[1].Value = workflowActivityId;

				reader =
					SqlAccess.ExecuteReader(System.Data.CommandType.StoredProcedure,
											GET_WORKFLOW_CASE_ROUTING_ACTIVITY_SP, parameters);

				if (reader.Read())
				{
					long id = reader.GetInt64(0);
					// Column 1 holds the activity's order and is read as a 64-bit value.
					long order = reader.GetInt64(1);
					// SqlBoolean.IsTrue is false for NULL, so a NULL initial flag maps to false
					// instead of throwing.
					bool initial = reader.GetSqlBoolean(2).IsTrue;
					workflowCaseRoutingActivity = new ObjectsCore.WorkflowCaseRoutingActivity(id, order, initial);
				}

				reader.Close();

				return workflowCaseRoutingActivity;
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}
		}
	}
}
