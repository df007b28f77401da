/*
 * Opens a database connection for a named database and user, optionally inside a read-uncommitted
 * transaction, and makes it the active context for the logical call so nested work can share it. A
 * TransactionBase subclass calls SetupTransactionContext, which either reuses the already active
 * context when IsCompatibleContext accepts it, or creates a new TransactionContext and makes it
 * active. Code votes through SetComplete or SetAbort. Dispose then closes an owned context,
 * committing only on a Complete vote, and puts the previous context back. OnSqlException turns
 * driver errors into CoreException codes or the static site events.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using MySqlConnector;
using System.Runtime.Remoting.Messaging;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Database
{
	public abstract class TransactionDatabase
	{
        public abstract string Name
        {
            get;
        }

        public abstract KnowledgeDatabaseType Type
        {
            get;
        }
	}

    /// <summary>
    /// Being Serializable and implementing ILogicalThreadAffinative marks the object, for the
    /// remoting call context, as data that flows with the logical call.
    /// </summary>
    [Serializable]
    public class TransactionContext : ILogicalThreadAffinative
    {
        private enum TransactionState
        {
            Unknown = 0,
            Abort = 1,
            Complete = 2
        }

        /// <summary>
        /// SqlServerErrorNumber maps driver codes only onto the login, user, permission and
        /// stored-procedure numbers, so INCORRECT_DBVERSION and TOO_MANY_BACKUPDEVICES match only
        /// when the server's own number equals them.
        /// </summary>
        internal const int INVALID_LOGIN_SQL_CODE = 18456;
        internal const int INVALID_USER_SQL_CODE = 4060;
        internal const int INCORRECT_DBVERSION = 3169;
        internal const int TOO_MANY_BACKUPDEVICES = 3205;
        internal const int INSUFFICIENT_PERMISSIONS = 229;
        internal const int STOREDPROC_NOT_FOUND = 2812;

        /// <summary>
        /// Raised by OnSqlException for a Site user instead of throwing; the sender is the failing
        /// context and the handlers are shared by every context.
        /// </summary>
        public static event EventHandler SiteAccessDenied;
        public static event EventHandler SiteLoginFailed;

        private DbConnection m_connection;
        private DbTransaction m_transaction;
        private TransactionState m_transactionState;
        private TransactionDatabase m_database;
        private DatabaseUser m_databaseUser;

        /// <summary>
        /// The connection comes from the current SystemPrincipal for database.Name and the user. On
        /// any failure the connection is disposed, so no half-open context escapes.
        /// EncodableException instances propagate unchanged and anything else is wrapped as
        /// TransactionManagementError.
        /// </summary>
        internal TransactionContext(TransactionDatabase database, DatabaseUser databaseUser, bool transact)
        {
            try
            {
                m_database = database;
                m_databaseUser = databaseUser;

                m_connection = SystemPrincipal.CurrentPrincipal.GetDatabaseConnection(database.Name, databaseUser);
                try
                {
                    m_connection.Open();
                }
                catch (MySqlException error)
                {
                    // A failed open clears the driver's pool for this connection. OnSqlException
                    // then either throws, or raises a site event and returns for the Site cases it
                    // handles, after which the open is retried once. A second failure reaches the
                    // outer catch.
                    MySqlConnection.ClearPool((MySqlConnection)m_connection);
                    OnSqlException(error);
                    m_connection.Open();
                }

                if (transact)
                {
                    // Only Requires and RequiresNew ask for a transaction; ReadUncommitted lets
                    // reads see rows other transactions have not committed.
                    m_transaction = m_connection.BeginTransaction(IsolationLevel.ReadUncommitted);
                }
            }
            catch (Exception error)
            {
                if (m_connection != null)
                {
                    m_connection.Dispose();
                }

                if (error is EncodableException)
                {
                    throw;
                }

                throw new CoreException(CoreErrCodes.TransactionManagementError, error);
            }
        }

        /// <summary>
        /// Settles the transaction by its vote, then closes the connection in finally, so it is
        /// released even when Commit or Rollback throws. An Unknown vote rolls back.
        /// </summary>
        internal void Close()
        {
            try
            {
                if (m_transaction != null)
                {
                    if (m_transactionState == TransactionState.Complete)
                    {
                        m_transaction.Commit();
                    }
                    else
                    {
                        m_transaction.Rollback();
                    }
                }
            }
            finally
            {
                m_transaction = null;
                m_connection.Close();
            }
        }

        /// <summary>
        /// Checks run in this order: login failure by user, Site access failures, incompatible
        /// server, otherwise rethrow. Example: a Site user with AccessDenied maps to
        /// INVALID_LOGIN_SQL_CODE, raises SiteLoginFailed and returns normally. A System or Admin
        /// login failure throws. Other users fall through the switch to the checks below.
        /// </summary>
        public void OnSqlException(MySqlException e)
        {
            int number = SqlServerErrorNumber(e);

            // site store does special error handling.		
            if (number == INVALID_LOGIN_SQL_CODE)
            {
                switch (m_databaseUser)
                {
                    case DatabaseUser.Site:
                        OnSiteLoginFailed();
                        return;

                    // log on failed as System or Admin user.
                    case DatabaseUser.System:
                        throw new CoreException(CoreErrCodes.InvalidSystemDbLogin);

                    case DatabaseUser.Admin:
                        throw new CoreException(CoreErrCodes.InvalidAdminDbLogin, e);
                }
            }

            // site store does speical error handling.
            if (m_databaseUser == DatabaseUser.Site)
            {
                if (number == INVALID_USER_SQL_CODE ||
                    number == INSUFFICIENT_PERMISSIONS ||
                    number == STOREDPROC_NOT_FOUND)
                {
                    OnSiteAccessDenied();
                    return;
                }
            }

            // The server you're talking to is of the wrong version.
            // raise a common error.
            if (number == INCORRECT_DBVERSION ||
                number == TOO_MANY_BACKUPDEVICES)
            {
                throw new CoreException(CoreErrCodes.DatabaseServerNotCompatible);
            }

            throw e;
        }

        /// <summary>
        /// The SQL Server error number of a MariaDB error that OnSqlException tests for (a login
        /// refused, a database unknown or not granted, a command not granted, a procedure missing),
        /// else MariaDB's own number.
        /// </summary>
        internal static int SqlServerErrorNumber(MySqlException e)
        {
            switch (e.ErrorCode)
            {
                case MySqlErrorCode.AccessDenied:
                    return INVALID_LOGIN_SQL_CODE;
                case MySqlErrorCode.UnknownDatabase:
                case MySqlErrorCode.DatabaseAccessDenied:
                    return INVALID_USER_SQL_CODE;
                case MySqlErrorCode.TableAccessDenied:
                case MySqlErrorCode.ColumnAccessDenied:
                case MySqlErrorCode.PrecedureAccessDenied:
                    return INSUFFICIENT_PERMISSIONS;
                case MySqlErrorCode.StoredProcedureDoesNotExist:
                    return STOREDPROC_NOT_FOUND;
                default:
                    return e.Number;
            }
        }

        internal void OnSiteAccessDenied()
        {
            SiteAccessDenied(this, EventArgs.Empty);
        }
        internal void OnSiteLoginFailed()
        {
            SiteLoginFailed(this, EventArgs.Empty);
        }

        public DbConnection Connection
        {
            get { return m_connection; }
        }

        public DbTransaction Transaction
        {
            get { return m_transaction; }
        }

        public String DatabaseName
        {
            get { return m_database.Name; }
        }

        public KnowledgeDatabaseType DatabaseType
        {
            get { return m_database.Type; }
        }

        public DatabaseUser DatabaseUser
        {
            get { return m_databaseUser; }
        }

        /// <summary>
        /// Abort always wins, while SetComplete only moves from Unknown, so after any abort Close
        /// rolls back.
        /// </summary>
        public void SetAbort()
        {
            m_transactionState = TransactionState.Abort;
        }

        public void SetComplete()
        {
            if (m_transactionState == TransactionState.Unknown)
            {
                m_transactionState = TransactionState.Complete;
            }
        }
    }

    /// <summary>
    /// Ties a TransactionContext to the lifetime of a disposable object. m_previousContext is read
    /// by the field initializer at construction, so nesting follows the order in which objects are
    /// built; Dispose puts that context back.
    /// </summary>
    public abstract class TransactionBase : IDisposable
    {
        private TransactionContext m_previousContext = TransactionBase.ActiveTransactionContext;
        private TransactionContext m_currentContext;
        private TransactionContext m_reusedContext;

        public virtual void Dispose()
        {
            TeardownTransactionContext(true);
        }

        /// <summary>
        /// Votes only on a context this object created, so an inner scope that reused an outer
        /// context cannot commit it.
        /// </summary>
        public void SetComplete()
        {
            if (m_currentContext != null)
            {
                m_currentContext.SetComplete();
            }
        }

        /// <summary>
        /// Unlike SetComplete, an abort also reaches a reused outer context, so a failing nested
        /// scope makes the outer transaction roll back.
        /// </summary>
        public void SetAbort()
        {
            if (m_currentContext != null)
            {
                m_currentContext.SetAbort();
            }
            else if (m_reusedContext != null)
            {
                m_reusedContext.SetAbort();
            }
        }

        public TransactionContext TransactionContext
        {
            get { return m_currentContext; }
        }

        /// <summary>
        /// Checks run in order: same type and name; requested user not above the context's user in
        /// DatabaseUser order; then the requirement. Example: Requires with an active context that
        /// holds a transaction returns true. RequiresNew returns false once past the first checks,
        /// which forces a new context.
        /// </summary>
        internal static bool IsCompatibleContext(TransactionContext context, TransactionReqs transactionReqs, TransactionDatabase database, DatabaseUser databaseUser)
        {
            if (context == null)
            {
                return false;
            }

            // false if it is not the same database and the same user
            if ((database.Type != context.DatabaseType) || (database.Name != context.DatabaseName))
            {
                return false;
            }

            if (databaseUser > context.DatabaseUser)
            {
                return false;
            }

            // check supported -> any context is usable
            if (transactionReqs == TransactionReqs.Supported)
            {
                return true;
            }

            // check requires/requires new -> the context must not be null
            //						   requires -> the context must have a transaction
            if (transactionReqs == TransactionReqs.RequiresNew || (transactionReqs == TransactionReqs.Requires && context.Transaction == null))
            {
                return false;
            }

            // check unsupported -> the context must not have a transaction
            if (transactionReqs == TransactionReqs.Unsupported && context.Transaction != null)
            {
                return false;
            }

            return true;
        }

        protected void SetupTransactionContext(TransactionReqs transactionReqs, TransactionDatabase database, DatabaseUser databaseUser)
        {
            // compatible context exists, so use that one.
            if (!IsCompatibleContext(m_previousContext, transactionReqs, database, databaseUser))
            {
                bool transact = (transactionReqs == TransactionReqs.Requires || transactionReqs == TransactionReqs.RequiresNew);
                m_currentContext = new TransactionContext(database, databaseUser, transact);
                Utilities.SetCallcontextData<TransactionContext>(m_currentContext);
            }
            else
            {
                m_reusedContext = m_previousContext;
            }
        }

        /// <summary>
        /// With closeContext false the connection stays open for the DetachContext caller. The
        /// previous context is restored in finally, so a failing Close leaves nothing stale active.
        /// Nothing happens if this object reused a context or was already torn down, so a second
        /// Dispose does nothing.
        /// </summary>
        private void TeardownTransactionContext(bool closeContext)
        {
            if (m_currentContext != null)
            {
                try
                {
                    if (closeContext)
                    {
                        m_currentContext.Close();
                    }
                }
                finally
                {
                    Utilities.SetCallcontextData<TransactionContext>(m_previousContext);
                    m_currentContext = null;
                }
            }
        }

        /// <summary>
        /// Hands the owned context to the caller without committing or closing it; the caller then
        /// owns Close, and a later Dispose does nothing.
        /// </summary>
        internal TransactionContext DetachContext()
        {
            TransactionContext result = m_currentContext;
            TeardownTransactionContext(false);
            return result;
        }

        public static TransactionContext ActiveTransactionContext
        {
            get { return Utilities.GetCallcontextData<TransactionContext>(); }
        }
    }
}
