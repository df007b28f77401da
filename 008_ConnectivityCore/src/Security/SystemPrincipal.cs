using System;
using System.Data.SqlClient;
using System.Data.Common;
using MySqlConnector;
using System.Threading;
using System.Security;
using System.Security.Principal;
using Connectivity.Core.Operations;
using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.Security
{
	public class SystemPrincipal: IPrincipal, IDisposable
	{
		/// m_previous stores the previous principal object on the thread so
		/// that it can be restored upon instance disposal.
		private IPrincipal m_previous = null;
		/// Identity pointed to by this principal
		private SystemIdentity m_identity = null;
		/// Database authentication information for admin users
		private DatabaseAuth m_databaseAdminAuth;
		/// WindowsIdentity object created with Windows authentication information
		/// for super users
		private WindowsIdentity m_windowsAdminAuth;
		/// Knowledge vault associated with this principal
		private KnowledgeVault m_knowledgeVault;
		/// Knowledge library associated with this principal
		private string m_knowledgeLibrary = null;

		/// Class constructor
		private SystemPrincipal()
		{}

		/// Return a principal object representing anonymous access
		/// SystemPrincipal object
		public static SystemPrincipal Assign()
		{
			return Assign(null, null);
		}

		/// Return a principal object representing anonymous access
		/// that has a specified knowledge library.
		public static SystemPrincipal Assign(string knowledgeLibrary)
		{
			return Assign(null, knowledgeLibrary);
		}

		/// Return a principal object representing access via a specified
		/// authorization token.
		/// SystemPrincipal object
		public static SystemPrincipal Assign(Token currenttoken)
		{
			return Assign(currenttoken, null);
		}

		/// Return a principal object representing access via a specified
		/// authorization token that has a specified knowledge library.
		public static SystemPrincipal Assign(Token currenttoken, string knowledgeLibrary)
		{
			SystemPrincipal principal = new SystemPrincipal();

			if (currenttoken != null)
			{
				principal.m_identity = new SystemIdentity(currenttoken);
				principal.m_knowledgeVault = currenttoken.KnowledgeVault;
				
				principal.m_databaseAdminAuth = currenttoken.DatabaseAdminAuth;
				principal.m_windowsAdminAuth = currenttoken.WindowsAdminAuth;
			}

			principal.m_knowledgeLibrary = knowledgeLibrary;

			principal.m_previous = Thread.CurrentPrincipal;
			Thread.CurrentPrincipal = principal;

			return principal;
		}

		/// Implementation of IDisposable
		public void Dispose()
		{
			Thread.CurrentPrincipal = m_previous;
		}

		/// Knowledge Vault associated with this principal
		public KnowledgeVault KnowledgeVault
		{
			get { return m_knowledgeVault; }
		}

		/// Knowledge Library associated with this principal
		public string KnowledgeLibrary
		{
			get { return m_knowledgeLibrary; }
		}

		/// Indicates whether or not this is an anonymous principal.
		public bool IsAnonymous
		{
			get { return m_identity == null; }
		}

		/// Indicates whether principal has database rights.
		public bool IsDatabaseAdmin
		{
			get { return m_databaseAdminAuth != null; }
		}

		/// Indicates whether principal has super user rights.
		public bool IsWindowsAdmin
		{
			get { return m_windowsAdminAuth != null; }
		}

		/// Returns a security token for the current principal.
		public Token Token
		{
			get
			{
				if (IsAnonymous)
					return null;

				
				return new Token(m_identity.User, KnowledgeVault, m_identity.Permissions, m_identity.LoginTimestamp,
					m_databaseAdminAuth, m_windowsAdminAuth);
			}
		}

		/// Determines whether the principal possesses a specified permission.
		/// Permission
		/// true/false based on permission
		public bool HasPermission(long permission)
		{
			if ( IsAnonymous )
				return false;

			return m_identity.HasPermission(permission);
		}

		/// Impersonates Windows admin user.
		/// WindowsImpersonationContext
		/// CoreException
		public WindowsImpersonationContext ImpersonateWindowsAdmin()
		{
			if ( !IsWindowsAdmin )
				throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);

			return m_windowsAdminAuth.Impersonate();
		}

		/// Set credentials for database admin user.
		/// DatabaseAuth
		public void AllowDatabaseAdmin(DatabaseAuth adminauth)
		{
			m_databaseAdminAuth = adminauth;
		}

		/// Revoke privileges for database admin user.
		public void RevokeDatabaseAdmin()
		{
			m_databaseAdminAuth = null;
		}

		/// Set credentials for Windows admin user.
		/// WindowsIdentity
		public void AllowWindowsAdmin(WindowsIdentity adminauth)
		{
			m_windowsAdminAuth = adminauth;
		}

		/// Revoke privileges for Windows admin user.
		public void RevokeWindowsAdmin()
		{
			m_windowsAdminAuth = null;
		}

		/// Determines the name of the database associated with the current state.
		/// DatabaseReqs
		/// DatabaseName
		public string ResolveDatabaseName(DatabaseReqs databasereqs)
		{
			DatabaseConfiguration configuration = DatabaseConfiguration.Instance();

			switch(databasereqs)
			{
				case DatabaseReqs.RequiresLibrary:
				{ 
					if ( m_knowledgeLibrary == null )
						throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);
				
					return m_knowledgeLibrary;
				}
				case DatabaseReqs.RequiresVault:
				{
					if ( m_knowledgeVault == null )
						throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);

					return m_knowledgeVault.DatabaseName;
				}
				
				case DatabaseReqs.RequiresSystem:
				{
					return configuration.SystemDatabase.Name;
				}
				
				case DatabaseReqs.RequiresMaster:
				{	
					return "master";
				}
	
				default:
					throw new CoreException(CoreErrCodes.TransactionManagementError);			
			}
		}

		/// Obtains a connection to the current database for a given user type.
		/// Database name
		/// DatabaseUser
		/// SqlConnection object
		public DbConnection GetDatabaseConnection(string databasename, DatabaseUser databaseuser)
		{
			DatabaseConfiguration configuration = DatabaseConfiguration.Instance();
			string user;
			string password;

			switch ( databaseuser )
			{
				case DatabaseUser.Site:
				{
					user = configuration.SiteUser;
					password = configuration.SitePassword;
					break;
				}
				case DatabaseUser.System:
				{
					user = configuration.SystemUser;
					password = configuration.SystemPassword;
					break;
				}
				case DatabaseUser.Admin:
				{	
					if ( !IsDatabaseAdmin )
						throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);

					user =  m_databaseAdminAuth.User;
					password = m_databaseAdminAuth.Password;
					break;
				}
				default:
					throw new ApplicationException();
			}

			return new MySqlConnection(configuration.GetDatabaseConnectionString(configuration.SystemDatabaseServer, databasename, user, password));
		}

		#region IPrincipal Members

		IIdentity IPrincipal.Identity
		{
			get { return this.m_identity; }
		}

		bool IPrincipal.IsInRole(string role)
		{
			return true;
		}

		#endregion

		/// Static properties to obtain current principal
		public static SystemPrincipal CurrentPrincipal
		{
			get { return Thread.CurrentPrincipal as SystemPrincipal; }
		}
	}
}
