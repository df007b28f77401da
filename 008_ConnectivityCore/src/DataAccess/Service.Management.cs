/*
 * Lets service classes declare, per method, the transaction, database, locking, principal and
 * permission rules a call needs, and enforces them by intercepting remoting calls.
 * ServiceMgmtContextProperty puts a ServiceManagmentSink in front of each context-bound object.
 * The sink reads the called method's ServiceAPIAttribute and checks the current SystemPrincipal,
 * then wraps the forwarded call in a ServiceTransaction, which publishes the active permissions in
 * the call context, takes any database lock and sets up the transaction context. After the call
 * returns, the sink marks the transaction complete only on success, and disposing it restores the
 * earlier permissions and releases the lock. Static handlers on TransactionContext turn site
 * access and login failures into typed exceptions.
 */
using System;
using System.Runtime;
using System.Data.SqlClient;
using System.Reflection;
using System.Security;
using System.Security.Principal;
using System.Security.Permissions;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Lifetime;
using System.Runtime.Remoting.Contexts;
using System.Runtime.Remoting.Activation;
using System.Runtime.Remoting.Proxies;
using System.Diagnostics;
using System.IO;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Core.Database;
using Connectivity.Core.Security;

namespace Connectivity.Core.DataAccess
{
	#region ServiceAPI ATTRIBUTE

	/// <summary>
	/// Read by ServiceManagmentSink from the called method itself, without searching inherited
	/// attributes; a method without one is rejected with TransactionManagementError on both the
	/// sync and the async path.
	/// </summary>
	[AttributeUsage(AttributeTargets.Method)]
	public class ServiceAPIAttribute : Attribute
	{
		private TransactionReqs m_transactionRequirements;
        private Permission.SystemPermission m_permissionRequirements;
		/// <summary>
		/// No constructor takes this value, so it can only be set through LockingRequirements as a
		/// named attribute argument; left unset it holds the enum's default value.
		/// </summary>
		private LockingReqs m_lockingRequirements;
		/// <summary>
		/// Default principal rule: unless a constructor or the named property overrides it, a
		/// method refuses anonymous principals (see CheckPermissions).
		/// </summary>
		private PrincipalReqs m_principalRequirements = PrincipalReqs.RequiresSecure;
        /// <summary>
        /// Default database rule: a method gets a vault transaction unless it passes another
        /// DatabaseReqs; RequiresNone makes ServiceTransaction skip database setup entirely.
        /// </summary>
        private DatabaseReqs m_databaseRequirements = DatabaseReqs.RequiresVault;

        /// <summary>
        /// The constructor overloads cover combinations of the requirement kinds; each one sets
        /// only the fields it takes and leaves the rest at the initial values above.
        /// </summary>
        public ServiceAPIAttribute(TransactionReqs transactionRequirements)
        {
            this.m_transactionRequirements = transactionRequirements;
        }

        public ServiceAPIAttribute(TransactionReqs transactionRequirements, DatabaseReqs databaseRequirements)
        {
            this.m_transactionRequirements = transactionRequirements;
            this.m_databaseRequirements = databaseRequirements;
        }

        public ServiceAPIAttribute(TransactionReqs transactionRequirements, DatabaseReqs databaseRequirements, PrincipalReqs principalRequirements)
        {
            this.m_transactionRequirements = transactionRequirements;
            this.m_principalRequirements = principalRequirements;
            this.m_databaseRequirements = databaseRequirements;
        }

        public ServiceAPIAttribute(TransactionReqs transactionRequirements, PrincipalReqs principalRequirements)
        {
            this.m_transactionRequirements = transactionRequirements;
            this.m_principalRequirements = principalRequirements;
        }

        public ServiceAPIAttribute(TransactionReqs transactionRequirements, Permission.SystemPermission permissionRequirements)
        {
            this.m_transactionRequirements = transactionRequirements;
            this.m_permissionRequirements = permissionRequirements;
        }

        public ServiceAPIAttribute(TransactionReqs transactionRequirements, DatabaseReqs databaseRequirements, Permission.SystemPermission permissionRequirements)
        {
            this.m_transactionRequirements = transactionRequirements;
            this.m_databaseRequirements = databaseRequirements;
            this.m_permissionRequirements = permissionRequirements;
        }

        public ServiceAPIAttribute(TransactionReqs transactionRequirements, PrincipalReqs principalRequirements, Permission.SystemPermission permissionRequirements)
        {
            this.m_transactionRequirements = transactionRequirements;
            this.m_principalRequirements = principalRequirements;
            this.m_permissionRequirements = permissionRequirements;
        }

        public ServiceAPIAttribute(TransactionReqs transactionRequirements, DatabaseReqs databaseRequirements, PrincipalReqs principalRequirements, Permission.SystemPermission permissionRequirements)
		{
			this.m_transactionRequirements = transactionRequirements;
			this.m_principalRequirements = principalRequirements;
			this.m_permissionRequirements = permissionRequirements;
			this.m_databaseRequirements = databaseRequirements;
		}

        public Permission.SystemPermission PermissionRequirements
        {
            get { return m_permissionRequirements; }
            set { m_permissionRequirements = value; }
        }

        public TransactionReqs TransactionRequirements
        {
            get { return m_transactionRequirements; }
            set { m_transactionRequirements = value; }
        }

        public PrincipalReqs PrincipalRequirements
        {
            get { return m_principalRequirements; }
            set { m_principalRequirements = value; }
        }

        public DatabaseReqs DatabaseRequirements
        {
            get { return m_databaseRequirements; }
            set { m_databaseRequirements = value; }
        }

        public LockingReqs LockingRequirements
        {
            get { return m_lockingRequirements; }
            set { m_lockingRequirements = value; }
        }    
    }

	#endregion


	#region ServiceMgmtContextProperty

	/// <summary>
	/// Context property whose only job is to put a ServiceManagmentSink into the object sink chain
	/// of objects in the context; it accepts any new context and does nothing on freeze.
	/// </summary>
	public class ServiceMgmtContextProperty : IContextProperty, IContributeObjectSink
    {
		#region STATIC MEMBERS

		/// <summary>
		/// Returned by Name, which identifies this property within a context.
		/// </summary>
		public const string NAME = "Service";

		#endregion

		#region MEMBERS

		public bool IsNewContextOK(Context newCtx)
		{
			return true;
		}

		public void Freeze(Context newContext)
		{
		}

		public string Name
		{
			get { return NAME; }
		}

		#endregion

		#region IContributeObjectSink Members

		/// <summary>
		/// Called by remoting for each object in the context; the new sink is placed ahead of
		/// nextSink, so each call to the object passes through ServiceManagmentSink first.
		/// </summary>
		public IMessageSink GetObjectSink(MarshalByRefObject obj, IMessageSink nextSink)
		{
			return new ServiceManagmentSink(nextSink);
		}

		#endregion

	}

	#endregion


	#region ServiceManagmentSink

	/// <summary>
	/// Message sink that runs before each remoted call to a service object: it validates the
	/// caller, wraps the call in a ServiceTransaction and maps database and IO failures to
	/// CoreException codes.
	/// </summary>
	public class ServiceManagmentSink : IMessageSink
	{
		#region STATIC METHODS

		/// <summary>
		/// A static constructor, so the TransactionContext event hooks are attached once per
		/// application domain, the first time the sink type is used; the handlers are static and
		/// are not detached here.
		/// </summary>
		static ServiceManagmentSink()
		{
			// hookup all the static connecitons, this will happen on serve init
			TransactionContext.SiteAccessDenied += new EventHandler(OnSiteAccessDenied);
			TransactionContext.SiteLoginFailed += new EventHandler(OnSiteLoginFailed);
		}

		#endregion

		#region MEMBERS

		/// <summary>
		/// Next sink in the chain; every path through this sink that does not throw ends by
		/// forwarding to it.
		/// </summary>
		private IMessageSink m_next;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="ims"></param>
		public ServiceManagmentSink(IMessageSink ims)
		{
			m_next = ims;
		}

        /// <summary>
        /// The next sink in the chain
        /// </summary>
		public IMessageSink NextSink
		{
			get { return m_next; }
		}

        /// <summary>
        /// Process all synchronous messages in Service objects, here we can intercept any message
        /// and create a transaction context which can then be set up and torn down as needed
        /// </summary>
        /// <param name="imCall"></param>
        /// <returns></returns>
        public IMessage SyncProcessMessage(IMessage imCall)
        {
            // Make sure this is a method call (ignore these cases)
            // this is the CLR's way of activating an object
            IMethodMessage call = imCall as IMethodMessage;
            // Non-method messages and constructor calls pass straight through without attribute,
            // permission or transaction handling, so object activation needs no ServiceAPI
            // attribute.
            if (call == null || call is IConstructionCallMessage)
            {
                return m_next.SyncProcessMessage(imCall);
            }

            // grab all the requirements passed in through the attributes
            ServiceAPIAttribute attributes = GetServiceRequirements(call.MethodBase);
            // Every intercepted method must carry ServiceAPIAttribute; there is no default policy,
            // so an undecorated public method fails before any permission check.
            if (attributes == null)
            {
                throw new CoreException(CoreErrCodes.TransactionManagementError);
            }

			// check ok	
			CheckPermissions(attributes.PrincipalRequirements, attributes.PermissionRequirements);

            // The transaction is created only after the permission check passes, and the using
            // block disposes it on every way out, including the exceptions thrown below, so
            // permissions are restored and locks released even when the call fails.
            using (ServiceTransaction transaction = new ServiceTransaction(attributes))
            {
                // pass on with the transaction scope in place
                IMessage retMessage = m_next.SyncProcessMessage(imCall);
                IMethodReturnMessage mrm = retMessage as IMethodReturnMessage;
                if (mrm != null)
                {
                    // SetComplete is reached only when the call returned without an exception and
                    // a transaction context holding a database transaction exists; otherwise the
                    // transaction is disposed without it.
                    if (mrm.Exception == null)
                    {
                        if (transaction.TransactionContext != null)
                        {
                            if (transaction.TransactionContext.Transaction != null)
                            {
                                // standard database calls increment this status value
                                if (attributes.DatabaseRequirements == DatabaseReqs.RequiresVault ||
                                    attributes.DatabaseRequirements == DatabaseReqs.RequiresLibrary)
                                {
                                    // record the change when incremental backup and restore is in use
                                    if (KnowledgeMasters.IncrementalBackupRestore.CheckFacility())
                                    {
                                        // Only vault and library calls record a user change, and
                                        // only when the incremental backup and restore facility
                                        // check passes; the called method's name is recorded
                                        // against the transaction's database.
                                        MetadataState.Instance.SetUserChanged(transaction.TransactionContext.DatabaseName,
                                            mrm.MethodName);
                                    }
                                }
                                // all done, we can shut this guy down
                                transaction.SetComplete();
                            }
                        }
                    }
                    else
                    {
                        // any database exceptions translate directly to general database errors
                        if (mrm.Exception is System.Data.Common.DbException)
                        {
                            // Exceptions from the called method arrive inside the return message
                            // rather than being thrown; database and IO failures are rethrown here
                            // as CoreException with the original as inner exception, and any other
                            // exception stays in retMessage for the caller.
                            throw new CoreException(CoreErrCodes.DatabaseError, mrm.Exception);
                        }
                        // any io errors translate directly to general IO errors
                        else if (mrm.Exception is IOException)
						{
							throw new CoreException(CoreErrCodes.IOError, new string[]{mrm.Exception.Message}, mrm.Exception);
						}
                    }
                }
                return retMessage;
            }
        }

        /// <summary>
        /// Passes asynchronous messages on to the next sink
        /// </summary>
        /// <param name="im"></param>
        /// <param name="ims"></param>
        /// <returns></returns>
        public IMessageCtrl AsyncProcessMessage(IMessage im, IMessageSink ims)
        {
            // Async calls get the same attribute and permission checks as sync calls but no
            // ServiceTransaction, lock or exception mapping; the message is forwarded unchanged.
            IMethodMessage call = im as IMethodMessage;
            if (call != null && !(call is IConstructionCallMessage))
            {
                ServiceAPIAttribute attributes = GetServiceRequirements(call.MethodBase);
                if (attributes == null)
                {
                    throw new CoreException(CoreErrCodes.TransactionManagementError);
                }
                CheckPermissions(attributes.PrincipalRequirements, attributes.PermissionRequirements);
            }
            return m_next.AsyncProcessMessage(im, ims);
        }

		/// <summary>
		/// Returns the first ServiceAPIAttribute declared directly on the method, or null when
		/// there is none; AttributeUsage leaves AllowMultiple at false, so at most one can be
		/// declared.
		/// </summary>
		private ServiceAPIAttribute GetServiceRequirements(MemberInfo methodbase)
		{
			object[] attributes = methodbase.GetCustomAttributes(typeof(ServiceAPIAttribute), false);
			if (attributes.Length > 0)
			{
				return ((ServiceAPIAttribute)attributes[0]);
			}
			return null;
		}

		/// <summary>
		/// Throws on the first unmet requirement; PrincipalReqs is tested bit by bit, so one
		/// attribute can demand several, e.g. RequiresSecure together with RequiresDatabaseAdmin
		/// rejects an anonymous caller and also a signed-in caller who is not a database admin.
		/// </summary>
		private void CheckPermissions(PrincipalReqs principalRequirements, Permission.SystemPermission permissionRequirements)
		{
			SystemPrincipal principal = SystemPrincipal.CurrentPrincipal;
            if (principal == null)
            {
                throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);
            }
			if (principal.IsAnonymous && ((principalRequirements & PrincipalReqs.RequiresSecure) != 0))
			{
				throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);

			}
			if (!principal.IsDatabaseAdmin && ((principalRequirements & PrincipalReqs.RequiresDatabaseAdmin) != 0))
			{
				throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);
			}
			if (!principal.IsWindowsAdmin && ((principalRequirements & PrincipalReqs.RequiresWindowsAdmin) != 0))
			{
				throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);
			}

			// AllowAny skips the lookup; any other value is passed to HasPermission as a long, and
			// a refusal raises PermissionDenied as an EncodableException rather than a
			// CoreException.
			if (permissionRequirements != Permission.SystemPermission.AllowAny && !principal.HasPermission((long)permissionRequirements))
			{
				throw new EncodableException(SecurityErrCodes.PermissionDenied);
			}
		}

		#endregion

		#region EVENT HANDLERS

		/// <summary>
		/// Raised through TransactionContext.SiteLoginFailed and always throws:
		/// IncompatibleKnowledgeMaster with the name from DetermineKVMName when site membership is
		/// NA, otherwise NonmemberSite with this machine's name.
		/// </summary>
		internal static void OnSiteLoginFailed(object sender, EventArgs args)
		{
			if (LegacySystems.GetSiteMembership() == SiteMembership.NA)
			{
				throw new EncodableException(SecurityErrCodes.IncompatibleKnowledgeMaster, new string[] {LegacySystems.DetermineKVMName()});
			}
			throw new CoreException(CoreErrCodes.NonmemberSite, new string[] {System.Environment.MachineName});
		}

		/// <summary>
		/// Raised through TransactionContext.SiteAccessDenied with the context as sender; it throws
		/// a database-specific incompatibility error when the site is not Compatible with that
		/// database, and otherwise goes on to the locking checks so access can proceed.
		/// </summary>
		internal static void OnSiteAccessDenied(object sender, EventArgs args)
		{
			TransactionContext cur = sender as TransactionContext;
			switch(cur.DatabaseType)
			{
				case KnowledgeDatabaseType.Vault:
					if (SiteCompatibility.GetSiteCompatibilityWithKnowledgeVault(cur.DatabaseName).Status != CompatibilityStatus.Compatible)
					{
						throw new EncodableException(SecurityErrCodes.IncompatibleKnowledgeVault, new string[] {cur.DatabaseName});
					}
					break;
				case KnowledgeDatabaseType.Library:
					if (SiteCompatibility.GetSiteCompatibilityWithKnowledgeLibrary(cur.DatabaseName).Status != CompatibilityStatus.Compatible)
					{
						throw new EncodableException(SecurityErrCodes.IncompatibleKnowledgeLibrary, new string[] {cur.DatabaseName});
					}
					break;
				case KnowledgeDatabaseType.KnowledgeVaultMaster:
					if (SiteCompatibility.GetSiteCompatibilityWithKnowledgeMaster().Status != CompatibilityStatus.Compatible)
					{
						throw new EncodableException(SecurityErrCodes.IncompatibleKnowledgeMaster, new string[] {cur.DatabaseName});
					}
					break;
				// A database type outside the three known ones fails as UnknownVersion before any
				// locking call.
				default:
					throw new CoreException(CoreErrCodes.UnknownVersion);
			}

			// check also with database locking global access, 
			// this will allow any global locks to block,
			// which ensures federated sites wait
			if (cur.DatabaseType != KnowledgeDatabaseType.KnowledgeVaultMaster)
			{
				// For vault and library databases the system database is passed to AllowSiteAccess
				// before the target database, so a global lock on either makes the site wait; the
				// master database only checks itself.
				DatabaseLocking.AllowSiteAccess(Util.DatabaseConfiguration.Instance().SystemDatabase.Name);
			}
			DatabaseLocking.AllowSiteAccess(cur.DatabaseName);
		}
		#endregion
	}

	#endregion

	#region ServiceTransaction

	/// <summary>
	/// Scope object created per intercepted sync call: the constructor publishes the method's
	/// permission requirement in the call context and opens the database side, and Dispose undoes
	/// both.
	/// </summary>
	internal class ServiceTransaction : Transaction
	{
		private DatabaseLocking.DatabaseLock m_databaselock;
		/// <summary>
		/// Field initializers run before the constructor body, so this captures the permission
		/// value in effect before the constructor overwrites it, letting a nested service call give
		/// the outer call its value back on dispose.
		/// </summary>
		private Permission.SystemPermission? m_previousPermissions = ActivePermissionRequirements;
        public ServiceTransaction(ServiceAPIAttribute attributes)
        {
            // set the current active permissions
            Utilities.SetCallcontextData<Permission.SystemPermission?>(attributes.PermissionRequirements);
            // If locking or transaction setup throws, the sink's using block never receives an
            // object to dispose, so this catch cleans up itself: it restores the permissions,
            // releases any lock taken and rethrows.
            try
            {

			// is this permission gatekeeper for system calls
            if (attributes.DatabaseRequirements == DatabaseReqs.RequiresNone)
            {
                // Gatekeeper-only methods: permissions are set in the call context, but no
                // database, lock or transaction context is created.
                return;
            }
			
			// Resolves which database the call targets from its requirement; the lock below and
			// the transaction context use this name. When a lock is held, SetupTransactionContext
			// runs as DatabaseUser.Admin instead of DatabaseUser.Service.
			_TransactionDatabase transdatabase = new _TransactionDatabase(attributes.DatabaseRequirements);

			// create a lock if needed
			switch (attributes.LockingRequirements)
			{
				case LockingReqs.RequiresLocal:
					m_databaselock = DatabaseLocking.LockDatabaseLocal(transdatabase.Name);
					break;
				case LockingReqs.RequiresGlobal:
					m_databaselock = DatabaseLocking.LockDatabaseGlobal(transdatabase.Name);
					break;
				case LockingReqs.RequiresAll:
					m_databaselock = DatabaseLocking.LockAllDatabases();
					break;
			}
			// setup environment
			SetupTransactionContext(attributes.TransactionRequirements, transdatabase, m_databaselock != null ? DatabaseUser.Admin : DatabaseUser.Service); 
            }
            catch
            {
                Utilities.SetCallcontextData<Permission.SystemPermission?>(m_previousPermissions);
                if (m_databaselock != null)
                    m_databaselock.Dispose();
                throw;
            }
        }

		/// <summary>
		/// Restores the caller's permission value first, then lets the base class clean up the
		/// database work, and only then releases the lock, so the lock stays held until that
		/// cleanup has finished.
		/// </summary>
		public override void Dispose()
		{
            Utilities.SetCallcontextData<Permission.SystemPermission?>(m_previousPermissions);
            // call database cleanup first
			base.Dispose ();
			if (m_databaselock != null)
				m_databaselock.Dispose();
        }

        /// <summary>
        /// Reads the permission requirement most recently set in the call context by a
        /// ServiceTransaction constructor or restored by a Dispose.
        /// </summary>
        public static Permission.SystemPermission? ActivePermissionRequirements
        {
            get { return Utilities.GetCallcontextData<Permission.SystemPermission?>(); }
        }
	}

	#endregion

}
