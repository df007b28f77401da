using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// The knowledge vault master (system database) as found on the database server, reached by
	/// its configured name without a signed-in principal.
	/// </summary>
	public class LegacySystems
	{
		private const string LOCK_DATABASE_SP = "LockDatabase";

		/// <summary>
		/// The name of the knowledge vault master, or null when the server has no such database.
		/// </summary>
		public static string DetermineKVMName()
		{
			string name = DatabaseConfiguration.Instance().SystemDatabase.Name;
			// The caller's connection when it has one (before the master exists the System login
			// may not exist either, and the create/exist calls run as the database administrator).
			using (TransactionBase.ActiveTransactionContext == null ? new AdhocTransaction(TransactionReqs.Supported, "information_schema") : null)
			{
				SqlParameter[] parms = { new SqlParameter("@databaseName", SqlDbType.NVarChar, 128) };
				parms[0].Value = name;
				object count = SqlAccess.ExecuteScalar(CommandType.Text,
					"SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = @databaseName", parms);
				return Convert.ToInt64(count) > 0 ? name : null;
			}
		}

		public static ArrayList GetFacilities()
		{
			using (new LegacyTransaction(TransactionReqs.Supported))
			{
				return KnowledgeMasters.GetFacilities();
			}
		}

		public static ArrayList GetProducts()
		{
			using (new LegacyTransaction(TransactionReqs.Supported))
			{
				return KnowledgeMasters.GetProducts();
			}
		}

		/// <summary>
		/// NA when there is no knowledge vault master; else whether this site is one of its sites.
		/// </summary>
		public static SiteMembership GetSiteMembership()
		{
			string kvm = DetermineKVMName();
			if (kvm == null)
			{
				return SiteMembership.NA;
			}
			using (new AdhocTransaction(TransactionReqs.Supported, kvm))
			{
				return Sites.GetSite(Sites.GetSiteName()) != null ? SiteMembership.Member : SiteMembership.Nonmember;
			}
		}

		/// <summary>
		/// The database users of all sites of the master.
		/// </summary>
		public static List<string> GetSiteUsers()
		{
			List<string> users = new List<string>();
			foreach (Site site in Sites.GetAllSites())
			{
				if (site.SiteUser != null && site.SiteUser.Length > 0 && !users.Contains(site.SiteUser))
				{
					users.Add(site.SiteUser);
				}
			}
			return users;
		}

		/// <summary>
		/// Locks the database for all sites in the active transaction (released when it ends).
		/// </summary>
		public static void LockDatabase(string databaseName)
		{
			SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(LOCK_DATABASE_SP, true);
			parameters[0].Direction = ParameterDirection.ReturnValue;
			parameters[1].Value = databaseName;
			parameters[2].Value = DBNull.Value;

			SqlAccess.ExecuteDataset(CommandType.StoredProcedure, LOCK_DATABASE_SP, parameters);

			if ((int)parameters[0].Value == 1)
			{
				throw new CoreException(CoreErrCodes.DatabaseLocked);
			}
		}

		/// <summary>
		/// A transaction on the knowledge vault master, by its configured name, as the System user.
		/// </summary>
		public class LegacyTransaction : IDisposable
		{
			private AdhocTransaction m_transaction;

			public LegacyTransaction(TransactionReqs transactionReqs)
			{
				m_transaction = new AdhocTransaction(transactionReqs, DatabaseConfiguration.Instance().SystemDatabase.Name);
			}

			public void SetComplete()
			{
				m_transaction.SetComplete();
			}

			public void SetAbort()
			{
				m_transaction.SetAbort();
			}

			public void Dispose()
			{
				m_transaction.Dispose();
			}
		}
	}
}
