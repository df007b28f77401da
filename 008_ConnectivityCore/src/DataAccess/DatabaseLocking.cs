using System;
using System.Data.SqlClient;
using System.Data;

using Exceptions = Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// Provides methods to lock and unlock databases.
    /// </summary>
    public class DatabaseLocking
    {
        // SP Names
        const string ALLOW_SITE_ACCESS_SP = "AllowSiteAccess";
        const string REVOKE_SITE_ACCESS_SP = "RevokeSiteAccess";
        const string LOCK_DATABASE_SP = "LockDatabase";

        /// <summary>
        /// Locks the legacy knowledge master under the name given by LegacySystems.
        /// </summary>
        internal static LegacyDBLock LockLegacyKVM()
        {
            return new LegacyDBLock(LegacySystems.DetermineKVMName());
        }

        /// <summary>
        /// Locks all databases.  Returns an IDisposable object
        /// that releases the lock on all databases when disposed.
        /// This class can be used inside a using block to get automatic
        /// releases of the database locks when an exception is thrown.
        /// </summary>
        /// <returns></returns>
        public static DatabaseLock LockAllDatabases()
        {
            // With null for both database and site, the lock procedure is asked to cover every
            // database and every site.
            return new DatabaseLock(null, null);
        }

        /// <summary>
        /// Locks the database, by removing site access for the current site.
        /// </summary>
        /// <param name="databasename"></param>
        /// <returns></returns>
        public static DatabaseLock LockDatabaseLocal(string databasename)
        {
            // Revokes access for this site only; other sites keep using the database.
            return new DatabaseLock(databasename, Sites.GetSiteName());
        }

        /// <summary>
        /// Locks a database, by removing all site access for all sites.  This may require
        /// a database to cycle.
        /// </summary>
        /// <param name="databasename"></param>
        /// <returns></returns>
        public static DatabaseLock LockDatabaseGlobal(string databasename)
        {
            return new DatabaseLock(databasename, null);
        }

        /// <summary>
        /// Restores a site access after locking the database
        /// </summary>
        /// <param name="databaseName"></param>
        public static void AllowSiteAccess(string databaseName)
        {
            SqlParameter[] parameters;

            using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.System))
            {
                // Setting ReadUncommitted first lets this call read lock state while other
                // transactions still hold locks.
                SetIsolationLevel(IsolationLevel.ReadUncommitted);

                parameters = SqlParameterCache.GetSpParameterSet(ALLOW_SITE_ACCESS_SP, true);
                // The first cached parameter is the return code; the procedure's own parameters
                // follow it.
                parameters[0].Direction = ParameterDirection.ReturnValue;
                parameters[1].Value = databaseName;
                parameters[2].Value = Sites.GetSiteName();

                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ALLOW_SITE_ACCESS_SP, parameters);

                // A return of 0 or any code not listed here means access was restored. 1 means the
                // site is not a member, 2 that the database is locked, 3 that the vault is
                // disabled.
                int result = (int)parameters[0].Value;

                switch (result)
                {
                    case 1:
                        throw new Exceptions.CoreException(Exceptions.CoreErrCodes.NonmemberSite, Sites.GetSiteName());

                    case 2:
                        throw new Exceptions.CoreException(Exceptions.CoreErrCodes.DatabaseLocked);
                    case 3:
                        throw new Exceptions.CoreException(Exceptions.CoreErrCodes.VaultDisabled);

                    case 0:
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Revokes site access to a given database
        /// </summary>
        /// <param name="databaseName"></param>
        /// <param name="server"></param>
        public static void RevokeSiteAccess(string databaseName, string server)
        {
            SqlParameter[] parameters;

            // RequiresNone, so the revoke runs in whatever transaction is active, including the
            // locking one opened by LockDatabaseInternal.
            using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.System))
            {
                parameters = SqlParameterCache.GetSpParameterSet(REVOKE_SITE_ACCESS_SP);

                parameters[0].Value = databaseName;
                parameters[1].Value = server;

                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, REVOKE_SITE_ACCESS_SP, parameters);
            }
        }

        /// <summary>
        /// The lock procedure returns code 1 when a database is already locked, and otherwise
        /// returns the databases to revoke access on. The new transaction is detached and stays
        /// open until the lock is disposed.
        /// </summary>
        private static TransactionContext LockDatabaseInternal(string databaseName, string server)
        {
            SqlParameter[] parameters;

            // Lock all databases.  Fails if any of our databases are currently locked.
            using (Transaction transaction = new Transaction(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, DatabaseUser.System))
            {
                parameters = SqlParameterCache.GetSpParameterSet(LOCK_DATABASE_SP, true);
                parameters[0].Direction = ParameterDirection.ReturnValue;
                parameters[1].Value = databaseName;
                parameters[2].Value = server;

                DataSet set = SqlAccess.ExecuteDataset(CommandType.StoredProcedure, LOCK_DATABASE_SP, parameters);

                int result = (int)parameters[0].Value;

                switch (result)
                {
                    case 1:
                        throw new Exceptions.CoreException(Exceptions.CoreErrCodes.DatabaseLocked);
                    case 0:
                    default:

                        if (set.Tables.Count > 0)
                        {
                            DataTable databases = set.Tables[0];

                            foreach (DataRow row in databases.Rows)
                            {
                                // The first column of each row is taken as a database name; access
                                // on it is revoked for the given server, or for all sites when
                                // that is null.
                                RevokeSiteAccess(row[0].ToString(), server);
                            }
                        }

                        // Detaching stops the using block from ending the transaction, so the lock
                        // lasts until the DatabaseLock is disposed.
                        return transaction.DetachContext();
                }
            }
        }


        /// <summary>
        /// Sets the Isolation level of the transaction that has already been created.
        /// </summary>
        /// <param name="level">The isolation level to set on the connection of the active transaction.</param>
        private static void SetIsolationLevel(IsolationLevel level)
        {
            //We cannot start a transaction, set its isolation level, and let it fall out of scope.
            //Since they may concede a rollback, the isolation
            //level will be reset to the original isolation level.
            //As a result, we force a transaction to NOT be used, and set the
            //active sqltransaction directly.  It HAS to have a transaction to
            //set the isolation level though, so we just commit it instead.
            System.Data.Common.DbConnection conn = TransactionBase.ActiveTransactionContext.Connection;
            // The isolation level belongs to the connection, so it stays in force after this short
            // transaction commits.
            System.Data.Common.DbTransaction tran = conn.BeginTransaction(level);
            tran.Commit();
        }

        /// <summary>
        /// Revokes site access for legacy databases
        /// </summary>
        /// <param name="databasename"></param>
        /// <param name="username"></param>
        public static void LegacyRevokeSiteAccess(string databasename, string username)
        {
            string str;

            using (Transaction transaction = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.System))
            {
                // Both names are quoted to keep them out of the SQL syntax. db_owner membership is
                // dropped only when the user exists, so missing users raise no error.
                str = "use " + DataUtils.QuoteName(databasename) + " if exists (select 1 from sysusers where name = " + DataUtils.QuoteString(username) + " )\r\n                    BEGIN\r\n                        EXEC sp_droprolemember 'db_owner', " + DataUtils.QuoteString(username) + "\r\n                    END";

                SqlAccess.ExecuteNonQuery(CommandType.Text, str);
            }
        }

        private static TransactionContext LockLegacyInternal(string databasename)
        {
            // A new transaction holds the legacy lock together with the revokes; it is detached
            // and stays open until the lock object is disposed.
            using (Transaction transaction = new Transaction(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, DatabaseUser.System))
            {
                LegacySystems.LockDatabase(databasename);

                foreach (string str in LegacySystems.GetSiteUsers())
                {
                    LegacyRevokeSiteAccess(databasename, str);
                }

                return transaction.DetachContext();
            }

        }
        /// <summary>
        /// Represents a lock on the database.  Use this inside a using block to get automatic lock
        /// release on scope exit or exceptions.  If disposed, the lock on the database will
        /// remove itself and site access will be restored.  (All of the databases must already exist, 
        /// as this class relies on a transaction for the lock).
        /// </summary>
        public class DatabaseLock : IDisposable
        {
            private TransactionContext m_lockingTransaction;

            internal DatabaseLock(string database, string sitename)
            {
                m_lockingTransaction = LockDatabaseInternal(database, sitename);
            }

            #region IDisposable Members

            public void Dispose()
            {
                // Disposing aborts the lock transaction, which rolls back the lock and the access
                // revokes and so restores site access.
                m_lockingTransaction.SetAbort();
                m_lockingTransaction.Close();
            }

            #endregion
        }

        /// <summary>
        /// Represents a lock a legacy database.  Use this inside a using block to retian active database locks on legacy database.  These locks
        /// are only released if this object is disposed or is allowed to fall out of scope (through errors)
        /// </summary>
        public class LegacyDBLock : IDisposable
        {
            private TransactionContext m_lockingTransaction;

            internal LegacyDBLock(string databasename)
            {
                m_lockingTransaction = LockLegacyInternal(databasename);
            }

            #region IDisposable Members

            public void Dispose()
            {
                // Aborting rolls back the legacy lock and the db_owner removals made under it.
                m_lockingTransaction.SetAbort();
                m_lockingTransaction.Close();
            }

            #endregion
        }
    }

}
