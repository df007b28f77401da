namespace Connectivity.Core.DataAccess
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Data.Common;
	using System.IO;
	using System.Xml;
	using System.Collections;
	using System.Resources;
	using System.Reflection;
	using Connectivity.Core.Database;
	using Connectivity.Core.Objects;
	using Connectivity.Core.Exceptions;

	/// <summary>
	/// AccessControl
	/// </summary>
	public class AccessControl
	{

		#region Constructors

		/// <summary>
		/// Default constructor.
		/// </summary>
		public AccessControl()
		{
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Get the ACL for an existing entity.
		/// </summary>
		/// <param name="entityId">The entity id. This is the native database id.</param>
		/// <returns>Returns the access control list.</returns>
		public static ACL GetAccessControlList(long entityId)
		{
			// Stays null when the procedure returns no rows or every row has an ACL id of 0, so
			// callers must handle a null ACL.
			ACL acl = null;

			DbDataReader reader = null;
			try
			{
				SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_ACL_SP);
				parms[0].Value = entityId;
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ACL_SP, parms);

				ArrayList entries = new ArrayList();
				// Every row carries the same ACL id, so keeping the last one read is enough; 0
				// means no ACL was found.
				long aclId = 0;
				while (reader.Read())
				{
					aclId = reader.GetInt64(0);
					long userGroupId = reader.GetInt64(1);
					// The flags come back as bytes, and any nonzero value counts as granted.
					bool canRead = (reader.GetByte(2) != 0) ? true : false;
					bool canWrite = (reader.GetByte(3) != 0) ? true : false;
					bool canDelete = (reader.GetByte(4) != 0) ? true : false;
					ArrayList perms = new ArrayList();
					// Permission ids 1, 2 and 3 are read, write and delete here, and
					// GetXMLfromACEs and the hardcoded permissions below use the same ids.
					perms.Add(new AccessPermission(1, canRead));
					perms.Add(new AccessPermission(2, canWrite));
					perms.Add(new AccessPermission(3, canDelete));
					entries.Add(new ACE(userGroupId, perms));
				}

				if (aclId != 0)
				{
					acl = new ACL(aclId, entries);
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			return acl;
		}

		/// <summary>
		/// Get the ACL update restrictions for an existing entity.
		/// </summary>
		/// <param name="entityId">The entity id. This is the native database id.</param>
		/// <param name="entries">The ACL entries.</param>
		/// <returns>Returns the ACL update restrictions.</returns>
		public static SecurityRestrictions GetACLUpdateRestrictions(long entityId, ACE[] entries)
		{
			SecurityRestrictions securityRestrictions = new SecurityRestrictions();
			
			DbDataReader reader = null;
			try
			{
				SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_ACL_UPDATE_RESTRIC_SP);
				parms[0].Value = entityId;
				parms[1].Value = GetXMLfromACEs(entries);
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ACL_UPDATE_RESTRIC_SP, parms);

				while (reader.Read())
				{
					securityRestrictions.Add(BuildRestriction(reader, entityId));
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

            // An empty set is reported as null, so callers test for null rather than for a count
            // of zero.
            if (securityRestrictions.Count <= 0)
            {
                return null;
            }

			return securityRestrictions;
		}

		/// <summary>
		/// Update the ACL for an entity.
		/// </summary>
		/// <param name="entityId">The entity id. This is the native database id.</param>
		/// <param name="entries">The ACL entries</param>
		/// <returns>Returns the ACL that was set.</returns>
		public static ACL UpdateAccessControlList(long entityId, ACE[] entries)
		{
			ACL acl = null;

			DbDataReader reader = null;
			try
			{
				SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(UPDATE_ACL_SP);
				parms[0].Value = entityId;
				parms[1].Value = GetXMLfromACEs(entries);
				reader = SqlAccess.ExecuteReader(CommandType.StoredProcedure, UPDATE_ACL_SP, parms);

				// Get any security restrictions
				SecurityRestrictions securityRestrictions = new SecurityRestrictions();
				// The first result set holds restriction rows. The ACL id comes only in the second
				// set, when the first set is empty.
				while (reader.Read())
				{
					securityRestrictions.Add(BuildRestriction(reader, entityId));
				}

				// If any restriction is found, the exception is thrown and no ACL is returned.
				if (securityRestrictions.Count > 0)
				{
					// Throw an exception that preserves the security restrictions
					throw new EncodableSecurityRestrictionsException(securityRestrictions);
				}
				else
				{
					// Get the result
					reader.NextResult();
					// This assumes the second result set has a row. If it is empty, GetInt64
					// throws.
					reader.Read();
					long aclId = reader.GetInt64(0);
					// The ACL is built from the entries the caller passed in, not re-read from the
					// database.
					acl = new ACL(aclId, entries);
				}
			}
			finally
			{
				if (reader != null && !reader.IsClosed)
				{
					reader.Close();
				}
			}

			return acl;
		}

		/// <summary>
		/// Delete the ACL entries from an existing entity.
		/// </summary>
		/// <param name="entityId">The entity id. This is the native database id.</param>
		public static void DeleteAccessControlListFromEntity(long entityId)
		{
			SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(DELETE_ACL_FROM_ENTITY_SP);
			parms[0].Value = entityId;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_ACL_FROM_ENTITY_SP, parms);
		}

		/// <summary>
		/// Gets all access permissions and groups in the system.
		/// </summary>
		/// <remarks>
		/// Currently it is returning a hardcoded set of permissions
		/// and groups.
		/// </remarks>
		/// <returns>Returns the access permissions.</returns>
		/// <seealso cref="AccessPermissionsAndGroups"></seealso>
		public static AccessPermissionsAndGroups GetAllAccessPermissionsAndGroups()
		{
			ArrayList permissions = new ArrayList();
			permissions.Add(GetAccessControlPermissionDef(1));
			permissions.Add(GetAccessControlPermissionDef(2));
			permissions.Add(GetAccessControlPermissionDef(3));

			ArrayList groups = new ArrayList();
			// Group ids 2 to 5 grant more rights at each step: none, read, read and write, then
			// all three. Group 1 has no permission list.
			groups.Add(GetAccessPermissionGroup(2, new ArrayList(new AccessPermission[] { cantRead, cantWrite, cantDelete })));
			groups.Add(GetAccessPermissionGroup(3, new ArrayList(new AccessPermission[] { canRead, cantWrite, cantDelete })));
			groups.Add(GetAccessPermissionGroup(4, new ArrayList(new AccessPermission[] { canRead, canWrite, cantDelete })));
			groups.Add(GetAccessPermissionGroup(5, new ArrayList(new AccessPermission[] { canRead, canWrite, canDelete })));
			groups.Add(GetAccessPermissionGroup(1, null));

			return new AccessPermissionsAndGroups(permissions, groups);
		}

		/// <summary>
		/// Gets an access permission definition.
		/// </summary>
		/// <param name="id">The permission id.</param>
		/// <returns>Returns the access permission definition.</returns>
		public static AccessPermisionDefinition GetAccessControlPermissionDef(long id)
		{
			// The resources are looked up in the assembly that contains this class, which holds
			// UserRolePermissionResources.
			ResourceManager rm = new ResourceManager("Connectivity.Core.DataAccess.UserRolePermissionResources", typeof(AccessControl).Assembly);
			return new AccessPermisionDefinition(
				id,
				rm.GetString("AccessPermissionName:" + id.ToString()),
				rm.GetString("AccessPermissionDesc:" + id.ToString()));
		}

		/// <summary>
		/// Gets an access permission group.
		/// </summary>
		/// <param name="id">The permission group id.</param>
		/// <param name="permissions">The permissions that belong to this group.</param>
		/// <returns>Returns the access permission group.</returns>
		public static AccessPermissionGroup GetAccessPermissionGroup(long id, ArrayList permissions)
		{
			ResourceManager rm = new ResourceManager("Connectivity.Core.DataAccess.UserRolePermissionResources", typeof(AccessControl).Assembly);
			return new AccessPermissionGroup(
				id,
				rm.GetString("AccessPermissionGroupName:" + id.ToString()),
				rm.GetString("AccessPermissionGroupDesc:" + id.ToString()),
				permissions);
		}

		#endregion

		#region Helper Methods

		private static SecurityRestriction BuildRestriction(DbDataReader dr, long entityId)
		{
			// Column 0 is the restriction code. Any further columns become its parameters in
			// order, and the parameters stay null when there are none.
			int restrictionCodeVal = dr.GetInt32(0);
			object[] restrictionParams = null;
			if (dr.FieldCount > 1)
			{
				restrictionParams = new object[dr.FieldCount - 1];
				for (int i = 1; i < dr.FieldCount; i++)
				{
					restrictionParams[i - 1] = dr.GetValue(i);
				}
			}

			return new SecurityRestriction((SecurityRestrictionCodes)restrictionCodeVal, entityId, restrictionParams);
		}

		/// <summary>
		/// Gets the XML representation of an array of ACEs.
		/// </summary>
		/// <param name="entries">The ACEs</param>
		/// <returns>Returns the XML string.</returns>
		private static string GetXMLfromACEs(ACE[] entries)
		{
			StringWriter sw = new StringWriter();
			XmlTextWriter xw = new XmlTextWriter(sw);

			xw.WriteStartDocument();
			xw.WriteStartElement("ACES");

			// A null entries array still produces an empty ACES element, not an empty string.
			if (entries != null)
			{
				foreach (ACE ace in entries)
				{
					// A permission that is missing from an ACE is written as 0. If an id appears
					// twice, the last one wins.
					int canRead = 0;
					int canWrite = 0;
					int canDelete = 0;
					foreach (AccessPermission perm in ace.Permissions)
					{
						if (perm.Id == 1)
						{
							canRead = perm.Value ? 1 : 0;
						}
						else if (perm.Id == 2)
						{
							canWrite = perm.Value ? 1 : 0;
						}
						else if (perm.Id == 3)
						{
							canDelete = perm.Value ? 1 : 0;
						}
					}

					xw.WriteStartElement("ACE");
					xw.WriteAttributeString("UserGroupId", ace.UserGroupId.ToString());
					xw.WriteAttributeString("CanRead", canRead.ToString());
					xw.WriteAttributeString("CanWrite", canWrite.ToString());
					xw.WriteAttributeString("CanDelete", canDelete.ToString());
					xw.WriteEndElement();
				}
			}

			xw.WriteEndElement();
			xw.WriteEndDocument();
			xw.Flush();
			xw.Close();

			return sw.ToString();
		}

		#endregion

		#region Member variables

		// SP names
		private static string GET_ACL_SP = "GetACL";
		private static string UPDATE_ACL_SP = "UpdateACL";
		private static string DELETE_ACL_FROM_ENTITY_SP = "DeleteACLFromEntity";
		private static string GET_ACL_UPDATE_RESTRIC_SP = "GetACLUpdateRestrictions";

		// Hardcoded permissions
		private static AccessPermission canRead = new AccessPermission(1, true);
		private static AccessPermission cantRead = new AccessPermission(1, false);
		private static AccessPermission canWrite = new AccessPermission(2, true);
		private static AccessPermission cantWrite = new AccessPermission(2, false);
		private static AccessPermission canDelete = new AccessPermission(3, true);
		private static AccessPermission cantDelete = new AccessPermission(3, false);

		#endregion
	}
}
