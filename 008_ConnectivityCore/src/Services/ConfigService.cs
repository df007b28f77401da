using System;
using System.IO;
using System.Collections;
using System.Management;
using System.Web;
using System.Security;
using System.Security.Principal;
using System.Security.Permissions;
using System.Security.AccessControl;
using System.Runtime.InteropServices;


using Connectivity.Core;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Core.Services;
using Connectivity.Core.Operations;
using System.Net.NetworkInformation;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// Summary description for ConfigService.
	/// </summary>
	/// 
	[Service()]
	public class ConfigService : ContextBoundObject
	{
		/**************************************** Impersonating User ****************************/

		/// <summary>
		/// Gets the impersonating user.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
		public ImpersonatingUser GetImpersonatingUser()
		{
			return (ConfigServiceUtil.GetImpersonatingUser(new ConfigReader(ConfigReader.ConfigSource.Active)));
		}

		/// <summary>
		/// Gets the default impersonating user.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
		public ImpersonatingUser GetDefaultImpersonatingUser()
		{
			return (ConfigServiceUtil.GetImpersonatingUser(new ConfigReader(ConfigReader.ConfigSource.Backup)));
		}

		/// <summary>
		/// Sets the impersonating user.
		/// </summary>
		/// <param name="user">The user.</param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.RequiresDatabaseAdmin)]
		public void SetImpersonatingUser(ImpersonatingUser user)
		{
            if (user == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

			using (ConfigWriter writer = new ConfigWriter())
			{
				GivePermissionsToImpersonator(user);
				ConfigServiceUtil.SetImpersonatingUser(writer, user);
			}
		}


		/**************************************** Connection Parameters ****************************/

		/// <summary>
		/// Gets the connection parameter.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserRead )]
		public ConnectionParameter GetConnectionParameter()
		{
			return (ConfigServiceUtil.GetConnectionParameter(new ConfigReader(ConfigReader.ConfigSource.Active)));
		}

		/// <summary>
		/// Gets the default connection parameter.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserRead)]
		public ConnectionParameter GetDefaultConnectionParameter()
		{
			return (ConfigServiceUtil.GetConnectionParameter(new ConfigReader(ConfigReader.ConfigSource.Backup)));
		}

		/// <summary>
		/// Sets the connection parameter.
		/// </summary>
		/// <param name="param">The param.</param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserUpdate)]
		public void SetConnectionParameter( ConnectionParameter param )
		{
            if (param == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

			using (ConfigWriter writer = new ConfigWriter())
			{
				ConfigServiceUtil.SetConnectionParameter(writer, param);
			}
		}

		/**************************************** EMail Parameters ****************************/

		/// <summary>
		/// Gets the email configuration.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserRead)]
		public EmailConfiguration GetEmailConfiguration()
		{
			return (ConfigServiceUtil.GetEmailConfiguration(new ConfigReader(ConfigReader.ConfigSource.Active)));
		}

		/// <summary>
		/// Gets the default email configuration.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserRead)]
		public EmailConfiguration GetDefaultEmailConfiguration()
		{
			return (ConfigServiceUtil.GetEmailConfiguration(new ConfigReader(ConfigReader.ConfigSource.Backup)));
		}

		/// <summary>
		/// Sets the email configuration.
		/// </summary>
		/// <param name="ec">The ec.</param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserUpdate)]
		public void SetEmailConfiguration( EmailConfiguration ec )
		{
            if (ec == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

			using (ConfigWriter writer = new ConfigWriter())
			{
				ConfigServiceUtil.SetEmailConfiguration(writer, ec);
			}
		}

		/************************************ Remote Database configuration ************************/

		/// <summary>
		/// Gets the remote database configuration.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserRead)]
		public RemoteDatabase GetRemoteDatabaseConfiguration()
		{
			return (ConfigServiceUtil.GetRemoteDatabaseConfiguration(new ConfigReader(ConfigReader.ConfigSource.Active)));
		}

		/// <summary>
		/// Gets the default remote database configuration.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserRead)]
		public RemoteDatabase GetDefaultRemoteDatabaseConfiguration()
		{
			return (ConfigServiceUtil.GetRemoteDatabaseConfiguration(new ConfigReader(ConfigReader.ConfigSource.Backup)));
		}

		/// <summary>
		/// Sets the remote database configuration.
		/// </summary>
		/// <param name="remoteServer">The remote server.</param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserUpdate)]
		public void SetRemoteDatabaseConfiguration( RemoteDatabase remoteServer )
		{
            if (remoteServer == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

			using (ConfigWriter writer = new ConfigWriter())
			{
				ConfigServiceUtil.SetRemoteDatabaseConfiguration(writer, remoteServer);
			}
			
            // Setting the active database config in memory after making sure it is completely commited to the registry.
			DatabaseConfiguration.Refresh();
		}



		/*********************** private methods ***************************/
        
		private void GivePermissionsToImpersonator( ImpersonatingUser user )
		{
			NTAccount account = new NTAccount(user.UserName);

			// add the logged in user the permission for accessing the webservices directory
			// some files in the webservices directory should be re-written
			//
			String dir = Utilities.FindWebServicesDirectory();
			SecurityUtil.GrantPathPermission(dir, account,
				FileSystemRights.ReadData | FileSystemRights.WriteData | FileSystemRights.AppendData |
				FileSystemRights.ReadExtendedAttributes | FileSystemRights.WriteExtendedAttributes |
				FileSystemRights.ExecuteFile | FileSystemRights.ReadAttributes | FileSystemRights.WriteAttributes |
				FileSystemRights.ReadPermissions | FileSystemRights.Synchronize);

			// add the logged in user permission for accessing the Temporary ASP.NET Files directory
			//
			String aspentemp_dir = Path.Combine(RuntimeEnvironment.GetRuntimeDirectory(), "Temporary ASP.NET Files"); 
			SecurityUtil.GrantPathPermission(aspentemp_dir, account, 
				FileSystemRights.ReadData | FileSystemRights.WriteData | FileSystemRights.AppendData |
				FileSystemRights.ReadExtendedAttributes | FileSystemRights.WriteExtendedAttributes |
				FileSystemRights.ExecuteFile | FileSystemRights.DeleteSubdirectoriesAndFiles | 
				FileSystemRights.ReadAttributes | FileSystemRights.WriteAttributes |
				FileSystemRights.ReadPermissions | FileSystemRights.Synchronize);
			
			String systemStorePath = DatabaseConfiguration.Instance().SystemFileStore;
			if (IOUtil.IsPathRemote(systemStorePath) == false)
			{
				// add the logged in user permission for accessing the system file store
				//
				SecurityUtil.GrantPathPermission(systemStorePath, account,
					FileSystemRights.ReadData | FileSystemRights.WriteData | FileSystemRights.AppendData |
					FileSystemRights.ReadExtendedAttributes | FileSystemRights.WriteExtendedAttributes |
					FileSystemRights.DeleteSubdirectoriesAndFiles |	FileSystemRights.ReadAttributes | 
                    FileSystemRights.WriteAttributes | FileSystemRights.ReadPermissions | 
                    FileSystemRights.Synchronize);
			}

			// give file system permission to account for all the knowledge vaults
			// because security access will vary since we are switching users
			//
			ArrayList vaults = KnowledgeVaults.GetAllKnowledgeVaults();
			foreach (KnowledgeVault vault in vaults)
			{
				if (IOUtil.IsPathRemote(vault.NTFSRoot) == false)
				{
					SecurityUtil.GrantPathPermission(vault.NTFSRoot, account, FileSystemRights.FullControl);
				}
				else
				{
					// for a remote vault, update the login information of the
					// existing full text search catalog of the vault instead

					FullContentInfo info =  KnowledgeVaults.GetFullContentInfo(vault);
					if (info.CatalogName != string.Empty)
					{
						IndexingService indexServer = new IndexingService();
						VaultCatalog catalog = indexServer.GetVaultCatalog(info.CatalogName);

						if (catalog != null)
						{
							catalog.UpdateLoginInfo(vault.NTFSRoot, user.UserName, user.Password);
						}
					}					
				}
			}
		}

		/********************** Incremental Backup and Restore Configuration **********************/

		/// <summary>
		/// Gets the incremental backup restore configuration.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, Permission.SystemPermission.AdminUserRead)]
		public bool GetIncrementalBackupRestoreConfiguration()
		{
			return (KnowledgeMasters.IncrementalBackupRestore.Enabled);
		}

		/// <summary>
		/// Gets the default incremental backup restore configuration.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, Permission.SystemPermission.AdminUserRead)]
		public bool GetDefaultIncrementalBackupRestoreConfiguration()
		{
			return (KnowledgeMasters.IncrementalBackupRestore.EnabledDefault);
		}

		/// <summary>
		/// Sets the incremental backup restore configuration.
		/// </summary>
		/// <param name="enable">if set to <c>true</c> [enable].</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresSystem, Permission.SystemPermission.AdminUserUpdate)]
		public void SetIncrementalBackupRestoreConfiguration( bool enable )
		{
			KnowledgeMasters.IncrementalBackupRestore.Enabled = enable;
		}
	}
}
