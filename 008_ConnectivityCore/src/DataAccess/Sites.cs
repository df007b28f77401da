/*
 * Stores and reads site records, vault-to-site bindings and replication schedules through stored
 * procedures, each call filling a cached parameter array by position and running it through
 * SqlAccess. The current site is identified by the machine name, and a key pair generated once per
 * process is written as this site's public key whenever CreateSiteCryptographer finds the stored
 * value differs. SetVaultSite ties the parts together: enabling a binding first checks and claims
 * the file store directory, then writes the binding, and may queue an immediate replication
 * through ReplicateNow and AddReplication. Dates are sent to the database in UTC and converted
 * back to local time when read.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Web;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Connectivity.Proxies.Utils;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;
using Connectivity.Core.Util;
using Connectivity.Core.Objects;

namespace Connectivity.Core.DataAccess
{
	public class Sites
	{
		/// <summary>
		/// Each constant is passed both to SqlParameterCache to fetch the parameter set and to the
		/// execute call, so one name serves both and must match the stored procedure.
		/// </summary>
		const string ADD_SITE_SP="AddSite";
		const string REMOVE_SITE="RemoveSite";
		const string UPDATE_SITE="UpdateSite";
		const string GET_SITE="GetSite";
		const string GET_ALL_SITES="GetAllSites";
		const string GET_VAULTSITE = "GetVaultSite";
		const string GET_VAULTSITEBYNAME = "GetVaultSiteByName";
		const string GET_VAULTSITEBYFSPATH = "GetVaultSiteByFSPath";
		const string GET_ALL_VAULTSITES = "GetAllVaultSites";
		const string DISABLE_VAULTSITES = "DisableVaultSites";
		const string SET_VAULTSITE = "SetVaultSite";
		const string ADD_REPLICATIONSCHEDULE = "AddReplicationSchedule";
		const string DELETE_REPLICATIONSCHEDULE = "DeleteReplicationSchedule";
		const string UPDATE_REPLICATIONSCHEDULE = "UpdateReplicationSchedule";
		const string GET_REPLICATIONSCHEDULE = "GetReplicationSchedule";
		const string SET_VAULTSITE_LASTREPLICATION = "SetLastReplicVaultSite";

		// Generated and kept in memory.
		static CryptoExchange m_siteSessionkey=CryptoExchange.Generate();

		/// <summary>
		/// The machine name is the server key for this site in site and vault-site lookups, so a
		/// renamed host no longer finds its existing site row through GetSite.
		/// </summary>
		public static string GetSiteName()
		{
			return System.Environment.MachineName;
		}

		/// <summary>
		/// The key pair lives in a static field created when the class is initialized, so a key
		/// stored by an earlier process is replaced here whenever its serialized form does not
		/// match.
		/// </summary>
		public static CryptoExchange CreateSiteCryptographer()
		{
			Site site=GetSite(GetSiteName());
			if(site==null)
				throw new CoreException(CoreErrCodes.NonmemberSite,GetSiteName());
			string publicKey=CryptoExchange.SerializeToXML(m_siteSessionkey);
			if(publicKey!=site.PublicKey)
				UpdateSite(site.Server,site.Description,publicKey,site.Active);
			return m_siteSessionkey;
		}

		/// <summary>
		/// Registers this machine as a site under the System database user and creates the site SQL
		/// login before inserting the row.
		/// </summary>
		public static void AddSite(bool canTakeOwnership)
		{
			using(Transaction t=new Transaction(TransactionReqs.RequiresNone,DatabaseReqs.RequiresSystem,DatabaseUser.System))
			{
				// Without the Multi-Site facility only one site may exist: an unregistered machine
				// is refused unless canTakeOwnership is set, in which case every site row for
				// another server is removed so this machine is left alone.
				if(!FacilityConfiguration.Instance().CheckFacility("Multi-Site"))
				{
					if(!canTakeOwnership && GetSite(GetSiteName())==null)
						throw new EncodableException(SecurityErrCodes.FeatureNotAvailable,"Multi-Site");
					foreach(Site site in GetAllSites())
						if(site.Server!=GetSiteName())
							RemoveSite(site.Server);
				}
				WebserverSection ws=WebserverSection.Instance();
				KnowledgeMasters.CreateSQLLogin(DatabaseUser.Site);
                // Parameters are set by index, so their order must follow the stored procedure's
                // parameter list: server, port, site user, public key.
                SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADD_SITE_SP);
                parms[0].Value = GetSiteName();
                parms[1].Value = ws.port;
                parms[2].Value = DatabaseConfiguration.Instance().SiteUser;
                // The key starts empty; CreateSiteCryptographer stores the real one on its first
                // call because the empty value never matches.
                parms[3].Value = String.Empty;  // Public key
                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_SITE_SP, parms);
			}
		}

		public static void RemoveSite(string server)
		{
            // Opens its own transaction as the Admin user, whereas AddSite, which calls this
            // method in its loop, uses the System user.
            using (Transaction t = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.Admin))
            {
                SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(REMOVE_SITE);
                parms[0].Value = server;
                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, REMOVE_SITE, parms);
            }
		}

        /// <summary>
        /// Opens no transaction of its own and relies on the caller's database context.
        /// </summary>
        public static void UpdateSite(string server, string description, string publickey, bool benable)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(UPDATE_SITE);
            parms[0].Value = server;
            parms[1].Value = description;
            parms[2].Value = publickey;
            parms[3].Value = benable;
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, UPDATE_SITE, parms);
        }

        /// <summary>
        /// Returns null when the procedure yields no row; if several rows come back only the first
        /// is used.
        /// </summary>
        public static Site GetSite(string server)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_SITE);
            parms[0].Value = server;
            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_SITE, parms))
            {
                if (dr.Read())
                    return BuildSite(dr);
            }
            return null;
        }

        /// <summary>
        /// Returns an empty list when there are no sites; each element is a Site.
        /// </summary>
        public static ArrayList GetAllSites()
        {
            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_SITES))
            {
                ArrayList sites = new ArrayList();
                while (dr.Read())
                {
                    Site site = BuildSite(dr);
                    sites.Add(site);
                }
                return sites;
            }
        }

        /// <summary>
        /// Reads by column position: id, server, description, public key, user name, creating user
        /// id, enabled flag, so the procedures' column order must stay in this shape.
        /// </summary>
        private static Site BuildSite(DbDataReader dr)
        {
            long id=dr.GetInt64(0);
            string server=dr.GetSqlString(1).ToString();
            string description=dr.GetSqlString(2).ToString();
            string publickey=dr.GetSqlString(3).ToString();
            string username=dr.GetSqlString(4).ToString();
            long createuserid=dr.GetInt64(5);
            bool bEnable=dr.GetBoolean(6);
            return new Site(id,server,description,publickey,username,createuserid,bEnable);
        }

        public static void DisableVaultSites(Guid vaultguid)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(DISABLE_VAULTSITES);
            // The vault GUID is sent as its string form here and in every other vault procedure.
            parms[0].Value = vaultguid.ToString();
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DISABLE_VAULTSITES, parms);
        }

        /// <summary>
        /// Throws IllegalPath when the directory is missing and FileStoreMismatch when another
        /// vault owns it; an unowned directory is claimed for this vault, and any other ownership
        /// result leaves it as it is.
        /// </summary>
        public static void ValidateResourcePath(Guid vaultguid, string fspath)
        {
            if (!System.IO.Directory.Exists(fspath))
                throw new CoreException(CoreErrCodes.IllegalPath, new Exception(fspath));
            ResourceStore.Ownership o = ResourceStore.GetResourceStoreOwnership(fspath, vaultguid);
            if (o == ResourceStore.Ownership.AnotherVault)
                throw new CoreException(CoreErrCodes.FileStoreMismatch);
            else if (o == ResourceStore.Ownership.NoVault)
                ResourceStore.TakeResourceStoreOwnership(fspath, vaultguid);
        }

        /// <summary>
        /// Options are flags. Example: Enable|Replicate validates the path, stores an enabled
        /// binding and queues a full replication; Enable|Validate queues a validate-only run; with
        /// both flags Replicate wins; without Enable the path is not checked, the binding is stored
        /// disabled and nothing is queued.
        /// </summary>
        public static void SetVaultSite(string server, Guid vaultguid, string fspath, VaultSiteOptions options)
        {
            // Validation runs before the write, so a bad or foreign path throws with the stored
            // binding unchanged.
            if ((options & VaultSiteOptions.Enable) == VaultSiteOptions.Enable)
                ValidateResourcePath(vaultguid, fspath);
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(SET_VAULTSITE);
            parms[0].Value = server;
            parms[1].Value = vaultguid.ToString();
            parms[2].Value = fspath;
            parms[3].Value = (options & VaultSiteOptions.Enable) == VaultSiteOptions.Enable;
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_VAULTSITE, parms);
            if ((options & VaultSiteOptions.Enable) == VaultSiteOptions.Enable)
            {
                if ((options & VaultSiteOptions.Validate) == VaultSiteOptions.Validate
                    || (options & VaultSiteOptions.Replicate) == VaultSiteOptions.Replicate)
                {
                    // validateOnly is true only when Replicate is absent, which here means
                    // Validate alone was set.
                    ReplicateNow(server, vaultguid, !((options & VaultSiteOptions.Replicate) == VaultSiteOptions.Replicate));
                }
            }
        }

        /// <summary>
        /// Stamps the current time in UTC as the last replication of this machine's binding for the
        /// vault.
        /// </summary>
        public static void SetVaultSiteLastReplication(Guid vaultguid)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(SET_VAULTSITE_LASTREPLICATION);
            parms[0].Value = GetSiteName();
            parms[1].Value = vaultguid.ToString();
            parms[2].Value = DateTime.Now.ToUniversalTime();
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_VAULTSITE_LASTREPLICATION, parms);
        }

        /// <summary>
        /// Returns null when this server has no binding for the vault.
        /// </summary>
        public static VaultSite GetVaultSite(string server, Guid vaultguid)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_VAULTSITE);
            parms[0].Value = server;
            parms[1].Value = vaultguid.ToString();
            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_VAULTSITE, parms))
            {
                if (dr.Read())
                    return BuildVaultSite(dr);
            }
            return null;
        }

        public static VaultSite GetVaultSiteByName(string server, string vaultname)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_VAULTSITEBYNAME);
            parms[0].Value = server;
            parms[1].Value = vaultname;
            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_VAULTSITEBYNAME, parms))
            {
                if (dr.Read())
                    return BuildVaultSite(dr);
            }
            return null;
        }

        public static VaultSite GetVaultSiteByFSPath(string server, string fspath)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_VAULTSITEBYFSPATH);
            parms[0].Value = server;
            parms[1].Value = fspath;
            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_VAULTSITEBYFSPATH, parms))
            {
                if (dr.Read())
                    return BuildVaultSite(dr);
            }
            return null;
        }

        /// <summary>
        /// Returns an empty list when the server has no vault bindings; elements are VaultSite.
        /// </summary>
        public static ArrayList GetAllVaultSites(string server)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_ALL_VAULTSITES);
            parms[0].Value = server;
            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_ALL_VAULTSITES, parms))
            {
                ArrayList vaults = new ArrayList();
                while (dr.Read())
                {
                    VaultSite vault = BuildVaultSite(dr);
                    vaults.Add(vault);
                }
                return vaults;
            }
        }

        /// <summary>
        /// Columns are server, vault GUID as text, path, last run, vault name, enabled; a null last
        /// run becomes DateTime.MaxValue, a null name stays null and a null enabled flag reads as
        /// false.
        /// </summary>
        private static VaultSite BuildVaultSite(DbDataReader dr)
        {
            string server = dr.GetSqlString(0).ToString();
            Guid vaultguid = dr.GetSqlString(1).ToSqlGuid().Value;
            string fspath = dr.GetSqlString(2).ToString();
            DateTime lastrun = dr.IsDBNull(3) ? DateTime.MaxValue : dr.GetDateTime(3).ToLocalTime();
            string vaultname = dr.IsDBNull(4) ? null : dr.GetSqlString(4).ToString();
            bool bEnable = dr.IsDBNull(5) ? false : dr.GetBoolean(5);

            return new VaultSite(server, vaultguid, vaultname, lastrun, fspath, bEnable);
        }



        /// <summary>
        /// Issues one AddReplication call per schedule entry, each as a separate procedure call.
        /// </summary>
        public static void AddReplicationSchedule(ReplicationSchedule repsched)
        {
            foreach (Schedule sched in repsched.Schedules)
            {
                AddReplication(repsched.Server, repsched.VaultGuid, sched.NextReplicateDate, sched.Frequency, sched.ValidateOnly);
            }
        }

        /// <summary>
        /// The date is converted to UTC before storage, so the DateTime.Now passed by ReplicateNow
        /// is stored as the matching UTC instant.
        /// </summary>
        public static void AddReplication(string server, Guid vaultguid, DateTime nextReplication, long frequency, bool validateOnly)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADD_REPLICATIONSCHEDULE);
            parms[0].Value = server;
            parms[1].Value = vaultguid.ToString();
            parms[2].Value = nextReplication.ToUniversalTime();
            parms[3].Value = frequency;
            parms[4].Value = validateOnly;
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_REPLICATIONSCHEDULE, parms);
        }

        public static void DeleteReplicationSchedule(string server, Guid vaultguid, bool includeNonRecurring)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(DELETE_REPLICATIONSCHEDULE);
            parms[0].Value = server;
            parms[1].Value = vaultguid.ToString();
            parms[2].Value = includeNonRecurring;
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_REPLICATIONSCHEDULE, parms);
        }

        /// <summary>
        /// A null date is assigned as a null parameter value; any other date is converted to UTC
        /// first.
        /// </summary>
        public static void UpdateReplicationSchedule(long rsid, DateTime? nextReplication)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(UPDATE_REPLICATIONSCHEDULE);
            parms[0].Value = rsid;
            parms[1].Value = (nextReplication == null ? null : (object)((DateTime)nextReplication).ToUniversalTime());
            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, UPDATE_REPLICATIONSCHEDULE, parms);
        }

        /// <summary>
        /// Always returns a ReplicationSchedule, with an empty schedule list when no rows match.
        /// </summary>
        public static ReplicationSchedule GetReplicationSchedule(string server, Guid vaultguid, bool includeNonRecurring)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(GET_REPLICATIONSCHEDULE);
            parms[0].Value = server;
            parms[1].Value = vaultguid.ToString();
            parms[2].Value = includeNonRecurring;
            using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_REPLICATIONSCHEDULE, parms))
            {
                List<Schedule> schedules = new List<Schedule>();
                while (dr.Read())
                {
                    schedules.Add(BuildSchedule(dr));
                }
                return new ReplicationSchedule(server, vaultguid, schedules);
            }
        }

        /// <summary>
        /// Queues a one-off entry due now with frequency 0; SetVaultSite uses this for its
        /// immediate replicate or validate request.
        /// </summary>
        public static void ReplicateNow(string server, Guid vaultguid, bool validateOnly)
        {
            AddReplication(server, vaultguid, DateTime.Now, 0, validateOnly);
        }

        /// <summary>
        /// Columns are id, next date stored in UTC and converted to local time, frequency,
        /// validate-only flag.
        /// </summary>
        private static Schedule BuildSchedule(DbDataReader dr)
        {
            long rsid = dr.GetInt64(0);
            DateTime nextReplication = dr.GetDateTime(1).ToLocalTime();
            long frequency = dr.GetInt64(2);
            bool validateOnly = dr.GetBoolean(3);
            return new Schedule(rsid, nextReplication, frequency, validateOnly);
        }

	}
}
