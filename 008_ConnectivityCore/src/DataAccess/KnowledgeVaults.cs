/*
 * Static data access for knowledge vaults, built entirely on stored procedures. Each method takes
 * the cached parameter array for one procedure, fills it by position and runs it through
 * SqlAccess. Lookups and listings are scoped to the current site name, and each result row becomes
 * a KnowledgeVault through ConvertSqlDataReaderToVault, so every vault-returning procedure must
 * yield the same six columns in the same order. Effective membership is worked out in memory: the
 * vaults of a user or group are merged with those of its groups, and repeats are dropped by Id.
 * Full-content settings are read and written as a catalog name and an enabled flag.
 */
using System;
using System.Text;
using System.Data;
using System.Collections;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.Data.Common;

using Connectivity.Core.Security;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Operations;

namespace Connectivity.Core.DataAccess
{
	public class KnowledgeVaults
	{
		// Stored Procedures
		private const string INITIALIZE_VAULT_SP = "InitializeKnowledgeVault";
		private const string GET_VAULT_BY_ID_SP = "GetKnowledgeVaultById";
		private const string GET_VAULT_BY_NAME_SP = "GetKnowledgeVaultByName";
		private const string DELETE_VAULT_SP = "DeleteKnowledgeVault";
		private const string GET_ALL_KNOWLEDGE_VAULTS_SP = "GetAllKnowledgeVaults";
		private const string GET_USER_KNOWLEDGE_VAULTS_SP = "GetUserKnowledgeVaults";
		private const string GET_VAULT_BY_GUID_SP = "GetKnowledgeVaultByGuid";

		private const string ADD_GROUP_TO_VAULT_SP = "AddGroupToVault";
		private const string DELETE_GROUP_FROM_VAULT_SP = "DeleteGroupFromVault";
		private const string ADD_USER_TO_VAULT_SP = "AddUserToVault";
		private const string ADD_ALL_USERS_TO_VAULT_SP = "AddAllUsersToVault";
		private const string DELETE_USER_FROM_VAULT_SP = "DeleteUserFromVault";
		private const string GET_FULLCONTENT_INFO_SP = "GetFullContentInfo";
		private const string SET_FULLCONTENT_INFO_SP = "SetFullContentInfo";
		public const string IdOptionName = "_VaultId";


		/// <summary>
		/// Every member is static, and the private constructor keeps the class from being
		/// instantiated.
		/// </summary>
		private KnowledgeVaults()
		{
		}

		public static void AddToKnowledgeMaster(long userId, System.Guid vaultGuid, string dbname)
		{
			// Parameter slots are filled by index, so the order here must match the order of the
			// procedure's parameters as the cache returns them. The same holds in every method
			// below.
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(INITIALIZE_VAULT_SP);		
			spParams[0].Value = userId;
			spParams[1].Value = dbname;
			// The guid is passed in its string form, and ConvertSqlDataReaderToVault parses it
			// back from a string column.
			spParams[2].Value = vaultGuid.ToString();
			spParams[3].Value = 0; //Vault Kernel version

			// The scalar result is discarded; the call is made only for its effect.
			SqlAccess.ExecuteScalar(CommandType.StoredProcedure,INITIALIZE_VAULT_SP,spParams);
		}

		/// <summary>
		/// Reads columns 0 to 5 by ordinal as id, name, description, guid text, creation time and a
		/// 64-bit modified value. A procedure that returns a different column order or type makes
		/// the Get calls throw or map values into the wrong fields.
		/// </summary>
		private static KnowledgeVault ConvertSqlDataReaderToVault(DbDataReader dr)
		{
			int col = 0;
			long id 		= dr.GetInt64(col++);
			SqlString name  = dr.GetSqlString(col++);
			string name2	= name.ToString();
			SqlString desc	= dr.GetSqlString(col++);
			string desc2	= desc.ToString();
			// The guid column holds text, which ToSqlGuid parses. Value throws if the column is
			// null.
			Guid guid		= dr.GetSqlString(col++).ToSqlGuid().Value;
			// The reader returns a DateTime of unspecified kind, which ToLocalTime treats as UTC
			// and shifts to the server's local zone.
			DateTime created = dr.GetDateTime(col++).ToLocalTime();
			long modified	= dr.GetInt64(col++);

			return new KnowledgeVault(id, name2, desc2, guid, created, modified);
		}

		public static void RemoveFromKnowledgeMaster(KnowledgeVault vault)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(DELETE_VAULT_SP);		
			// Deletion is keyed only by the vault's numeric Id, and no site name is passed.
			spParams[0].Value = vault.Id;
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure,DELETE_VAULT_SP,spParams);
		}

		/// <summary>
		/// Returns null when no vault of that name exists in the current site. If several rows
		/// match, only the first is read.
		/// </summary>
		public static KnowledgeVault GetKnowledgeVault(string vaultName)
		{
			KnowledgeVault returnVal = null;

			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(GET_VAULT_BY_NAME_SP);		
			spParams[0].Value = vaultName;
			spParams[1].Value = Sites.GetSiteName();

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_VAULT_BY_NAME_SP, spParams))
			{
				if (dr.Read())
				{
					returnVal = ConvertSqlDataReaderToVault(dr);
				}
			}
			return returnVal;
		}

		/// <summary>
		/// The guid is sent as text and matched within the current site. A miss returns null.
		/// </summary>
		public static KnowledgeVault GetKnowledgeVaultByGuid(System.Guid vaultguid)
		{
			KnowledgeVault returnVal = null;

			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(GET_VAULT_BY_GUID_SP);		
			spParams[0].Value = vaultguid.ToString();
			spParams[1].Value = Sites.GetSiteName();
            
			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_VAULT_BY_GUID_SP, spParams))
			{
				if (dr.Read())
				{
					returnVal = ConvertSqlDataReaderToVault(dr);
				}
			}
			return returnVal;
		}

		/// <summary>
		/// Same single-row pattern as the name lookup, keyed by the numeric Id.
		/// </summary>
		public static KnowledgeVault GetKnowledgeVault(long vaultId)
		{
			KnowledgeVault returnVal = null;

			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(GET_VAULT_BY_ID_SP);		
			spParams[0].Value = vaultId;
			spParams[1].Value = Sites.GetSiteName();

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_VAULT_BY_ID_SP, spParams))
			{
				if (dr.Read())
				{
					returnVal = ConvertSqlDataReaderToVault(dr);
				}
			}
			return returnVal;
		}

		/// <summary>
		/// Reads every row for the current site. No rows gives an empty list, never null.
		/// </summary>
		public static System.Collections.ArrayList GetAllKnowledgeVaults()
		{
			System.Collections.ArrayList returnList = new System.Collections.ArrayList();

			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(GET_ALL_KNOWLEDGE_VAULTS_SP);
			spParams[0].Value = Sites.GetSiteName();
			
			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_KNOWLEDGE_VAULTS_SP, spParams))
			{
				while (dr.Read())
				{
					returnList.Add(ConvertSqlDataReaderToVault(dr));
				}
			}
			return returnList;
		}

		/// <summary>
		/// Starts from the vaults granted directly to the user id and appends the vaults of every
		/// group returned by Users.GetGroupMemberships. It then keeps only the first vault seen for
		/// each Id. Example: direct vaults 1 and 2 plus a group holding 2 and 3 give 1, 2, 3 in
		/// that order. Each group costs one procedure call, and the duplicate check compares every
		/// candidate with every vault already kept.
		/// </summary>
		public static System.Collections.ArrayList GetUserEffectiveKnowledgeVaults(long userId)
		{
			System.Collections.ArrayList returnList = GetUserGroupKnowledgeVaults(userId);
			System.Collections.ArrayList effectiveList = new System.Collections.ArrayList();

			// now find the other groups your groups belongs to and the vlts they have
			// so walk down the chain of groups adding the vaults each has to our above
			// list

			System.Collections.ArrayList groupListingForUser = Users.GetGroupMemberships(userId);
			// Null or empty memberships leave only the direct vaults.
			if (groupListingForUser != null && groupListingForUser.Count > 0)
			{
				foreach(long gId in groupListingForUser)
				{
					returnList.AddRange(GetUserGroupKnowledgeVaults(gId));
				}
			}

			// just remove the dups
			foreach(KnowledgeVault v in returnList)
			{
				// found becomes true once any kept vault has the same Id; the inner loop still
				// runs to the end.
				bool found = false;
				foreach(KnowledgeVault e in effectiveList)
				{
					if (v.Id == e.Id)
					{
						found = true;
					}
				}
				if (!found)
				{
					effectiveList.Add(v);
				}
			}
			return effectiveList;
		}
		
		/// <summary>
		/// Counts vaults reached through groups as well as direct grants, because it checks the
		/// full effective list. Each call reruns every query of GetUserEffectiveKnowledgeVaults.
		/// </summary>
		public static bool UserIsMember(User user, KnowledgeVault vault)
		{
			bool returnVal = false;
			System.Collections.ArrayList vaults = GetUserEffectiveKnowledgeVaults(user.Id);
			foreach(KnowledgeVault v in vaults)
			{
				if (vault.Id == v.Id)
				{
					returnVal = true;
				}
			}
			return returnVal;
		}

		/// <summary>
		/// Same merge as the user version, but the extra vaults come from
		/// Groups.GetEffectiveParentGroupIds, so a group picks up the vaults of its parents. The
		/// group's own id goes to the same procedure that user ids use.
		/// </summary>
		public static System.Collections.ArrayList GetGroupEffectiveKnowledgeVaults(long groupId)
		{
			System.Collections.ArrayList returnList = GetUserGroupKnowledgeVaults(groupId);
			System.Collections.ArrayList effectiveList = new System.Collections.ArrayList();

			// now find the other groups your groups belongs to and the vlts they have
			// so walk down the chain of groups adding the vaults each has to our above
			// list

			System.Collections.ArrayList parents = Groups.GetEffectiveParentGroupIds(groupId);
			if (parents != null && parents.Count > 0)
			{
				foreach(long gId in parents)
				{
					returnList.AddRange(GetUserGroupKnowledgeVaults(gId));
				}
			}

			// just remove the dups
			foreach(KnowledgeVault v in returnList)
			{
				bool found = false;
				foreach(KnowledgeVault e in effectiveList)
				{
					if (v.Id == e.Id)
					{
						found = true;
					}
				}
				if (!found)
				{
					effectiveList.Add(v);
				}
			}
			return effectiveList;
		}

		/// <summary>
		/// One procedure serves both user ids and group ids, filtered by the current site. Each
		/// call returns a new list, which the effective-vault methods extend with AddRange.
		/// </summary>
		internal static System.Collections.ArrayList GetUserGroupKnowledgeVaults(long userGroupId)
		{
			System.Collections.ArrayList returnList = new System.Collections.ArrayList();

			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(GET_USER_KNOWLEDGE_VAULTS_SP);
			spParams[0].Value = userGroupId;
			spParams[1].Value = Sites.GetSiteName();

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_USER_KNOWLEDGE_VAULTS_SP, spParams))
			{
				while (dr.Read())
				{
					returnList.Add(ConvertSqlDataReaderToVault(dr));
				}
			}
			return returnList;
		}

		public static void AddUserToVault(long userId, long vaultId, long creatingUserId)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(ADD_USER_TO_VAULT_SP);
			spParams[0].Value = userId;
			spParams[1].Value = vaultId;
			spParams[2].Value = creatingUserId;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_USER_TO_VAULT_SP, spParams);
		}
		
		/// <summary>
		/// Identifies the vault by name, unlike the other membership methods, which take a vault
		/// Id.
		/// </summary>
		public static void AddAllUsersToVault(string vaultName, long creatingUserId)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(ADD_ALL_USERS_TO_VAULT_SP);
			spParams[0].Value = vaultName;
			spParams[1].Value = creatingUserId;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_ALL_USERS_TO_VAULT_SP, spParams);
		}
		
		public static void DeleteUserFromVault(long userId, long vaultId)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(DELETE_USER_FROM_VAULT_SP);
			spParams[0].Value = userId;
			spParams[1].Value = vaultId;
			
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_USER_FROM_VAULT_SP, spParams);
		}
		
		public static void AddGroupToVault(long groupId, long vaultId, long creatingUserId)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(ADD_GROUP_TO_VAULT_SP);
			spParams[0].Value = groupId;
			spParams[1].Value = vaultId;
			spParams[2].Value = creatingUserId;
			
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_GROUP_TO_VAULT_SP, spParams);
		}

		public static void DeleteGroupFromVault(long groupId, long vaultId)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(DELETE_GROUP_FROM_VAULT_SP);
			spParams[0].Value = groupId;
			spParams[1].Value = vaultId;
			
			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_GROUP_FROM_VAULT_SP, spParams);
		}

		/// <summary>
		/// When the procedure returns no row, the newly constructed FullContentInfo is returned
		/// unchanged. A null catalog column reads as String.Empty and a null flag as false, so a
		/// null catalog written by SetFullContentInfo comes back as an empty string.
		/// </summary>
		public static Connectivity.Core.Util.FullContentInfo GetFullContentInfo(KnowledgeVault vault)
		{
			Connectivity.Core.Util.FullContentInfo returnInfo = new Connectivity.Core.Util.FullContentInfo();
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(GET_FULLCONTENT_INFO_SP);
			spParams[0].Value = vault.Id;
			spParams[1].Value = Sites.GetSiteName();
			
			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_FULLCONTENT_INFO_SP, spParams))
			{
				if (dr.Read())
				{
					returnInfo.CatalogName = dr.IsDBNull(0)? String.Empty : dr.GetString(0);
					returnInfo.Enabled = dr.IsDBNull(1)? false : dr.GetBoolean(1);
				}
			}

			return returnInfo;
		}

		public static void SetFullContentInfo(KnowledgeVault vault, Connectivity.Core.Util.FullContentInfo info)
		{
			SqlParameter[] spParams = SqlParameterCache.GetSpParameterSet(SET_FULLCONTENT_INFO_SP);
			spParams[0].Value = vault.Id;
			spParams[1].Value = Sites.GetSiteName();
			// A null catalog name is stored as DBNull. The cast to object gives both branches of
			// the conditional the same type.
			spParams[2].Value = (info.CatalogName == null)? DBNull.Value : (object)info.CatalogName;
			spParams[3].Value = info.Enabled;

			SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_FULLCONTENT_INFO_SP, spParams);
		}

	}
}
