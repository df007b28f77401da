/*
 * Provides the administrative operations for the vault master database: backup and verification,
 * three kinds of restore, creating, attaching, detaching and migrating the master, file transfer
 * to and from the database server, index defragmentation, site records and database logins. Every
 * public method except the constructor carries a ServiceAPI attribute that declares its
 * transaction, database, principal and permission requirements. Long-running methods follow one
 * pattern: build an operation object, wrap the caller's OnProgressDelegate in a ProgressState,
 * register it with SetProgressListener, call Notify once, then call Execute. RestoreWithBackup and
 * IncrementalRestore first open a system-database Transaction to read or validate state, then a
 * master Transaction as the Admin user to run the job. The class holds no fields, so calls share
 * only the singletons they read, such as DatabaseConfiguration.Instance() and
 * MetadataState.Instance.
 */
using System;
using System.IO;
using Connectivity.Core.Security;
using Connectivity.Core.Objects;
using System.Collections;
using static Connectivity.Core.Util.IOUtil;
using Connectivity.Core.Operations;
using Connectivity.Core.Util;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.DataAccess;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Data.SqlClient;
using System.Xml.XPath;
using System.Xml.Xsl;
using SystemPermission = Connectivity.Core.Objects.Permission.SystemPermission;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// Has no fields and an empty constructor, so each call depends only on its arguments and on
	/// the shared configuration and metadata singletons.
	/// </summary>
	[Service]
	public class KnowledgeMasterService: System.ContextBoundObject
	{
		public KnowledgeMasterService()
		{
		}

		#region Backup/Restore
		/// <summary>
		/// Requires a secure principal who is a Windows administrator, plus the VaultBackup
		/// permission and all locks. The method opens no Transaction of its own. It returns the
		/// operation's ActualBackupPath instead of echoing backupPath.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem,
		 PrincipalReqs.RequiresSecureAndWindowsAdmin, SystemPermission.VaultBackup,
		 LockingRequirements = LockingReqs.RequiresAll)]
		public string Backup(string backupPath, BackupOptions backupoptions, OnProgressDelegate onProgress)
		{
			// A whitespace-only path counts as missing. For example, "  ".Trim() is empty, so it
			// raises IllegalNullParam just as null does. The later methods repeat this check.
			if (backupPath == null || backupPath.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
                
			// The rights are granted on backupPath through the disposable returned here. The using
			// block disposes it when the backup finishes or throws. Write, append and delete
			// rights are included because the backup writes into this path.
			using (SecurityUtil.TransientPathPermission.AllowAllUsers(backupPath, FileSystemRights.ReadData |
																				  FileSystemRights.WriteData |
																				  FileSystemRights.AppendData |
																				  FileSystemRights.ReadExtendedAttributes |
																				  FileSystemRights.WriteExtendedAttributes |
																				  FileSystemRights.ExecuteFile |
																				  FileSystemRights.DeleteSubdirectoriesAndFiles |
																				  FileSystemRights.ReadAttributes |
																				  FileSystemRights.WriteAttributes |
																				  FileSystemRights.ReadPermissions |
																				  FileSystemRights.Synchronize))
			{
				Backup backupOperation = new Backup(backupPath, backupoptions);
				// The listener is attached before Notify and Execute, so the opening notification
				// and all later progress from the operation reach onProgress.
				ProgressState progressState = new ProgressState(onProgress);
				backupOperation.SetProgressListener(progressState);
				progressState.Notify();
				backupOperation.Execute();
				return backupOperation.ActualBackupPath;
			}
		}
		
		/// <summary>
		/// Restores without first removing anything: unlike RestoreWithBackup, it deletes no
		/// existing vaults, libraries or master. It also calls ValidateEmptyFileStorePaths without
		/// a vault list.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin)]
		public void Restore(string restorePath, string toFSLocation, string toDBLocation, OnProgressDelegate onProgress)
		{
			if (restorePath == null || restorePath.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Pooled connections are dropped before the System login is created, so later
			// connections are opened fresh rather than reused from before the restore.
			MySqlConnector.MySqlConnection.ClearAllPools();
			// Calling CreateSQLLogin to make sure to create the database user denoted by KVMSystem connection
			// string. 
			KnowledgeMasters.CreateSQLLogin(DatabaseUser.System);

			// Only read rights are granted, because the restore only reads from restorePath.
			using (SecurityUtil.TransientPathPermission.AllowAllUsers(restorePath, 
				FileSystemRights.ReadData | FileSystemRights.ReadExtendedAttributes | FileSystemRights.ExecuteFile |
				FileSystemRights.ReadAttributes | FileSystemRights.ReadPermissions | FileSystemRights.Synchronize))
			{
				BackupSource backupSource = new BackupSource(restorePath);
				Restore restoreJob;
				
				// IsFullBackup picks the job type: a full backup uses FullRestore and anything
				// else uses FullIncrementalRestore. Both constructors take the database location
				// before the file store location, which is the reverse of this method's parameter
				// order.
				if(backupSource.IsFullBackup)
				{
					restoreJob = new FullRestore(backupSource, toDBLocation, toFSLocation);
				} else
				{
					// Incremental backup.
					restoreJob = new FullIncrementalRestore(backupSource, toDBLocation, toFSLocation);
				}

				ProgressState progressState = new ProgressState(onProgress);
				restoreJob.SetProgressListener(progressState);
				
				progressState.Notify();
				
				// Both checks run before Execute inside one master transaction as Admin, so a
				// rejected backup or location throws before any restore work starts.
				using(new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
				{
					RestoreUtil.CheckDBBackup(backupSource);
					RestoreUtil.ValidateEmptyFileStorePaths(backupSource, toFSLocation);
					restoreJob.Execute();
				}
			}
		}

		/// <summary>
		/// Replaces the current master. Every attached vault and library is deleted, then the
		/// master itself, then the backup is restored. On top of the admin rights that Restore
		/// needs, it requires a secure principal and the VaultDelete permission.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresSecure | PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin,
			 SystemPermission.VaultDelete)]
		public void RestoreWithBackup(string restorePath, string toFSLocation, string toDBLocation, OnProgressDelegate onProgress)
		{
			if (restorePath == null || restorePath.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			using (SecurityUtil.TransientPathPermission.AllowAllUsers(restorePath, 
					FileSystemRights.ReadData | FileSystemRights.ReadExtendedAttributes | FileSystemRights.ExecuteFile |
					FileSystemRights.ReadAttributes | FileSystemRights.ReadPermissions | FileSystemRights.Synchronize))
			{
				BackupSource backupSource = new BackupSource(restorePath);
				Restore restoreJob;

				// Uses the same full-or-incremental choice as Restore, with the database location
				// passed first.
				if(backupSource.IsFullBackup)
				{
					restoreJob = new FullRestore(backupSource, toDBLocation, toFSLocation);
				} else
				{
					// Incremental backup.
					restoreJob = new FullIncrementalRestore(backupSource, toDBLocation, toFSLocation);
				}
				// Created outside the first transaction so that one ProgressState can be attached
				// to it together with the batch delete and the restore job.
				DeleteMaster deleteMasterOperation = new DeleteMaster();
				// The vault and library lists are read from the system database, and this
				// transaction closes before the master is deleted.
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
				{
					//Verifying that the backkup is from SQLServer.
					RestoreUtil.CheckDBBackup(backupSource);

					ArrayList vaults = KnowledgeVaults.GetAllKnowledgeVaults();
					// This overload also receives the current vault list, unlike the call in
					// Restore.
					RestoreUtil.ValidateEmptyFileStorePaths(backupSource, toFSLocation, vaults);

					ArrayList libraries = KnowledgeLibraries.GetAllKnowledgeLibraries();
					// All vaults and libraries are collected into one BatchDelete, so a single
					// Execute call removes them.
					BatchDelete batchDelete = new BatchDelete();
					batchDelete.AddDatabases(vaults);
					batchDelete.AddDatabases(libraries);

					// One ProgressState is shared by all three operations, so deletion, master
					// removal and restore are all reported through the same onProgress. Notify is
					// sent once, before any of them runs.
					ProgressState progressState = new ProgressState(onProgress);
					batchDelete.SetProgressListener(progressState);
					deleteMasterOperation.SetProgressListener(progressState);
					restoreJob.SetProgressListener(progressState);
					
					progressState.Notify();

					batchDelete.Execute();
				}
				
				//Transaction is required on Master to perform delete operation
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
				{
					// Order matters here. The master is deleted before restoreJob runs, and both
					// happen only after the batch delete has finished and its system transaction
					// has closed.
					deleteMasterOperation.Execute();
					restoreJob.Execute();
				}
			}
		}

		/// <summary>
		/// Applies an incremental backup to the existing master and takes no target locations. It
		/// returns the vault and library records that the backup covers, read back after the
		/// restore.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin)]
		public ArrayList IncrementalRestore(string restorePath, OnProgressDelegate onProgress)
		{
			if (restorePath == null || restorePath.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			using (SecurityUtil.TransientPathPermission.AllowAllUsers(restorePath, FileSystemRights.ReadData | FileSystemRights.ReadExtendedAttributes | FileSystemRights.ExecuteFile |
				FileSystemRights.ReadAttributes | FileSystemRights.ReadPermissions | FileSystemRights.Synchronize))
			{
				BackupSource backupSource = new BackupSource(restorePath);
				IncrementalRestore incrementalRestoreJob;
				
				// Use transaction only to detect bad incremental backup
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
				{
					// The job is built, and EnsureIncrementalIsRestoreable runs, inside the system
					// transaction. A backup that cannot be applied therefore throws before the
					// master transaction opens.
					incrementalRestoreJob = new IncrementalRestore(backupSource);
					RestoreUtil.EnsureIncrementalIsRestoreable(backupSource);
					
					ProgressState progressState = new ProgressState(onProgress);
					incrementalRestoreJob.SetProgressListener(progressState);
					
					progressState.Notify();
				}
					
				// Execute runs in a separate master transaction as Admin, after the system
				// transaction above has closed.
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
				{
					incrementalRestoreJob.Execute();
				}
				// Vaults come first in the result, then libraries, each looked up by DatabaseName
				// in a new system transaction. For example, a backup with two vaults and one
				// library yields a three-element list.
				ArrayList list = new ArrayList();
				using(new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
				{
					foreach(KnowledgeVault vault in backupSource.VaultCollection)
					{
						list.Add(KnowledgeVaults.GetKnowledgeVault(vault.DatabaseName));
					}
					foreach(KnowledgeLibrary library in backupSource.LibraryCollection)
					{
						list.Add(KnowledgeLibraries.GetKnowledgeLibraryByName(library.DatabaseName));
					}
				}
				return list;
			}
		}

		/// <summary>
		/// Builds only a VerifyBackup job, no restore job. It needs read rights on the path and
		/// declares no PrincipalReqs in its attribute.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem)]
		public void VerifyBackup(string backupPath, OnProgressDelegate onProgress)
		{
			if (backupPath == null || backupPath.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			using (SecurityUtil.TransientPathPermission.AllowAllUsers(backupPath, FileSystemRights.ReadData | FileSystemRights.ReadExtendedAttributes | FileSystemRights.ExecuteFile |
				FileSystemRights.ReadAttributes | FileSystemRights.ReadPermissions | FileSystemRights.Synchronize))
			{
				VerifyBackup verifyBackupJob = new VerifyBackup(backupPath);
				
				ProgressState progressState = new ProgressState(onProgress);
				verifyBackupJob.SetProgressListener(progressState);
                    
				progressState.Notify();
				
				verifyBackupJob.Execute();
			}
		}
		#endregion


		#region Vault Master Setup
		
		/// <summary>
		/// The pool is cleared and the System login created before CreateMaster runs.
		/// OnAdministratorOperation is called only after Execute returns, so a failed creation does
		/// not reach it.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin)]
		public void CreateKnowledgeVaultMaster()
		{
			// Clearing pool because in earlier cases the installation would skip 
			// KM creation if a knowlege vault exists on another database. This 
			// may have caused the decryption issue due to the disconnected database connection.
			MySqlConnector.MySqlConnection.ClearAllPools();
			// Calling CreateSQLLogin to make sure to create the database user denoted by KVMSystem connection
			// string. 
			KnowledgeMasters.CreateSQLLogin(DatabaseUser.System);
			CreateMaster operation = new CreateMaster();
			operation.Execute();
			MetadataState.Instance.OnAdministratorOperation();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin)]
		public bool DoesKnowledgeVaultMasterExist()
		{
			// Existence is judged by DetermineKVMName returning a non-null name, read inside a
			// master transaction as Admin.
			using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				return (LegacySystems.DetermineKVMName() != null);
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin)]
		public void AttachKnowledgeVaultMaster(string datafile, string logfile)
		{
			// Both the data file and the log file paths are required. An empty or whitespace value
			// for either one throws before any pool clearing or login creation.
			if (datafile == null || 
				datafile.Trim() == string.Empty ||
				logfile == null || 
				logfile.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			//Clear SQL Connections to provide latest information from SQL Server to the ORMapper
			MySqlConnector.MySqlConnection.ClearAllPools();
			// Calling CreateSQLLogin to make sure to create the database user denoted by KVMSystem connection
			// string. 
			KnowledgeMasters.CreateSQLLogin(DatabaseUser.System);
			AttachMaster operation = new AttachMaster(datafile, logfile);
			operation.Execute();
			MetadataState.Instance.OnAdministratorOperation();
		} 

		/// <summary>
		/// Refuses with KnowledgeVaultsAttached while any vault or library remains; for example,
		/// one library and zero vaults is enough to block it. The count check runs in a system
		/// transaction that is closed before DetachDatabase is called on the system database name.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresSecureAndDatabaseAdmin, SystemPermission.VaultDetach)]
		public void DetachKnowledgeVaultMaster()
		{
			using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem))
			{
				// detach is allowed only if there are no knowledge vaults attached otherwise
				// throw an exception 
				if ((KnowledgeVaults.GetAllKnowledgeVaults().Count > 0) ||
					(KnowledgeLibraries.GetAllKnowledgeLibraries().Count > 0))
				{
					throw new CoreException(CoreErrCodes.KnowledgeVaultsAttached);
				}
			}
			KnowledgeMasters.DetachDatabase(DatabaseConfiguration.Instance().SystemDatabase.Name);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster,
			SystemPermission.VaultOptionsGet)]
		public void GetDatabaseFiles(string databasename, out string mdfFile, out string ldlFile)
		{
			if (databasename == null || databasename.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// mdfFile and ldlFile are filled only by GetDBFiles. A blank databasename throws
			// before they are assigned.
			KnowledgeMasters.GetDBFiles(databasename, out mdfFile, out ldlFile);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public string GetDefaultDatabaseLocation()
		{
			// Passes true and is open to anonymous callers on the system database.
			// GetSqlDefaultDatabaseLocation passes false instead.
			return KnowledgeMasters.GetDefaultDatabaseLocation(true);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin)]
		public string GetSqlDefaultDatabaseLocation()
		{
			using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
			{
				// Runs as Admin in a master transaction, because this method's attribute requests
				// no database of its own.
				return KnowledgeMasters.GetDefaultDatabaseLocation(false);
			}
		}

		/// <summary>
		/// Returns all data and log file paths of attached Knowledge Vault Master and attached knowledge vaults.
		/// </summary>
		/// <returns>ArrayList of HashTables.</returns>
		/// HashTable has three entries: DBName, DataFile, LogFile
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public ArrayList GetAllDatabaseFiles()
		{
			return KnowledgeMasters.GetAllDBFiles();
		}	

		/// <summary>
		/// Returns the compatibility data of the current knowledge vault system instance with the knowledge vault master.
		/// </summary>
		/// <returns>CompatibilityData</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
		public CompatibilityData GetSiteCompatibilityWithKnowledgeMaster()
		{
			return SiteCompatibility.GetSiteCompatibilityWithKnowledgeMaster();
		}

		/// <summary>
		/// Refuses on a site whose membership is Nonmember and puts the site name in the error. The
		/// migration itself runs before any transaction is opened here.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin)]
		public void MigrateKnowledgeVaultMaster(OnProgressDelegate onProgress)
		{
			if(LegacySystems.GetSiteMembership() == SiteMembership.Nonmember)
			{
				throw new CoreException(CoreErrCodes.NonmemberSite, Sites.GetSiteName());
			}

			MigrateMaster migrateMasterOperation = new MigrateMaster();
			ProgressState progressState = new ProgressState(onProgress);
			migrateMasterOperation.SetProgressListener(progressState);
			progressState.Notify();
			migrateMasterOperation.Execute();
			using (Transaction systemTx = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.System))
			{
				// Metadata is signalled only when at least one migration was applied. A run with
				// zero migrations still goes on to revoke site access.
				if (migrateMasterOperation.MigrationsCount > 0)
				{
					MetadataState.Instance.OnAdministratorOperation();
				}

				// Site access is revoked on the system database first, then on every vault and
				// every library.
				DatabaseLocking.RevokeSiteAccess(DatabaseConfiguration.Instance().SystemDatabase.Name, null);
				this.RevokeSiteAccess(KnowledgeVaults.GetAllKnowledgeVaults());
				this.RevokeSiteAccess(KnowledgeLibraries.GetAllKnowledgeLibraries());
			}
		}

		/// <summary>
		/// Calls RevokeSiteAccess with a null second argument for each element, and does nothing
		/// for an empty list. Each element must be a KnowledgeDatabase, or the foreach cast throws
		/// InvalidCastException.
		/// </summary>
		private void RevokeSiteAccess(ArrayList knowledgeDatabases)
		{
			foreach (KnowledgeDatabase kd in knowledgeDatabases)
			{
				DatabaseLocking.RevokeSiteAccess(kd.DatabaseName, null);
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.AllowsAnonymous)]
		public bool IsValidSqllogin(string name, string pass)
		{
			// Only name is checked. pass is handed on as given, so an empty or null password
			// reaches IsValidSqllogin.
			if(name == null || name.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			return KnowledgeMasters.IsValidSqllogin(name,pass);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, SystemPermission.VaultOptionsGet)]
		public long GetKnowledgeMasterDBSize()
		{
			return KnowledgeMasters.GetDatabaseSize(DatabaseConfiguration.Instance().SystemDatabase.Name);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, SystemPermission.VaultOptionsGet)]
		public bool IsDBIndexesFragmented()
		{
			// Returns true when at least one index meets the configured criteria. A null result
			// and an empty list both leave the result false.
			bool fragmented = false;
			int minPageCount = DatabaseConfiguration.Instance().FragmentationCriteria.MinPageCount;
			int minScanDensity = DatabaseConfiguration.Instance().FragmentationCriteria.MinScanDensity;
			int maxLogicalFrag = DatabaseConfiguration.Instance().FragmentationCriteria.MaxLogicalFrag;

			// Note the argument order: scan density first, then logical fragmentation, then page
			// count. This differs from the order in which the values are read above.
			ArrayList indices = KnowledgeMasters.GetFragmentedIndexes(minScanDensity, maxLogicalFrag, minPageCount);
			if(indices != null &&  indices.Count >0) 
			{
				fragmented = true;
			}

			return fragmented;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, SystemPermission.VaultOptionsSet, 
			 LockingRequirements = LockingReqs.RequiresGlobal)]
		public void DefragmentDatabaseIndexes(OnProgressDelegate callback)
		{
			// Unlike the other progress methods, the callback is mandatory here, and no Notify is
			// sent before the work starts.
			if (callback == null)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			int minPageCount = DatabaseConfiguration.Instance().FragmentationCriteria.MinPageCount;
			int minScanDensity = DatabaseConfiguration.Instance().FragmentationCriteria.MinScanDensity;
			int fragLevel = DatabaseConfiguration.Instance().FragmentationCriteria.MaxLogicalFrag;
			
			// get list of fragmented indexes
			ArrayList indices = KnowledgeMasters.GetFragmentedIndexes(minScanDensity, fragLevel, minPageCount);

			// When the list is null or empty, the method returns without creating a ProgressState,
			// so the callback is never called.
			if (indices != null)
			{
				if (indices.Count > 0)
				{
					ProgressState progressState = new ProgressState(callback);
					// Total is the number of fragmented indexes. IncrementAndNotify is called
					// before each DefragmentTable, so three indexes give three notifications
					// against a Total of 3, each sent as an index starts.
					progressState.Total = indices.Count;
				
					// defragment one index at a time  
					foreach(string index in indices) 
					{
						progressState.IncrementAndNotify();

						KnowledgeMasters.DefragmentTable(index);
					}
				}
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, SystemPermission.VaultOptionsGet)]
		public int GetNumberOfDaysSinceLastBackup()
		{
			return KnowledgeMasters.GetNumberOfDaysSinceLastBackup();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin)]
		public ArrayList GetDBServerFixedDrives()
		{
			return KnowledgeMasters.GetDBServerFixedDrives();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin)]
		public void GetDBServerFolderChildren(string parentFolder, out ArrayList files, out ArrayList folders)
		{
			// Files and folders under parentFolder are returned separately through the two out
			// lists.
			if (parentFolder == null || parentFolder.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			KnowledgeMasters.GetDBServerFolderChildren(parentFolder, out files, out folders);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin)]
		public bool UploadFileToDBServer(FileInfo sourceFile, FileInfo destinationFile)
		{
			if (sourceFile == null || destinationFile == null)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Only the source is checked for existence. A missing source throws IllegalPath with
			// its full path, while the destination is not checked.
			if (!sourceFile.Exists)
			{
				throw new CoreException(CoreErrCodes.IllegalPath, sourceFile.FullName);
			}
			// With RemoteServer enabled, the file is copied under its own name into a transient
			// folder beneath TransferLocation, overwriting any file of that name, and
			// CopyFileAtDBServer moves it onward. The result of that call is returned.
			DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();

			// If the using technote does not need it, lets not do it
			if (dbConfig.RemoteServer.Enabled)
			{
				// Using statement is used because SQL server creates lock on file when it perform file operations
				// till SQL server releases the lock temporary transient folder is deleted staight away
				using (TransientFolder transferFolder = new TransientFolder(new DirectoryInfo(dbConfig.RemoteServer.TransferLocation)))
				{
					// Copy file to transfer location
					FileInfo source = sourceFile.CopyTo(Path.Combine(transferFolder.FullName, sourceFile.Name), true);
				
					// Copy file to destination location
					return KnowledgeMasters.CopyFileAtDBServer(source.FullName, destinationFile.FullName);
				}

			}
			else
			{
				// The impersonation is undone in finally, whether the copy succeeds or throws. In
				// this branch, true is returned only after File.Copy completes, and an existing
				// destination is overwritten.
				WindowsImpersonationContext wiContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
				try
				{ 
					File.Copy(sourceFile.FullName, destinationFile.FullName, true);
					return true;
				}
				finally
				{
					wiContext.Undo();
				}
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin)]
		public bool DownloadFileFromDBServer(FileInfo sourceFile, FileInfo destinationFile)
		{
			if (sourceFile == null || destinationFile == null)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// With RemoteServer enabled, the server first copies sourceFile into a transient
			// folder under the destination's file name. The local copy to destinationFile follows
			// only if that call returns true.
			DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();

			// If the using technote does not need it, lets not do it
			if (dbConfig.RemoteServer.Enabled)
			{
				// Using statement is used because SQL server creates lock on file when it perform file operations
				// till SQL server releases the lock temporary transient folder is deleted staight away
				using (TransientFolder transferFolder = new TransientFolder(new DirectoryInfo(dbConfig.RemoteServer.TransferLocation)))
				{
					// Copy file to transfer location
					string copyAt = Path.Combine(transferFolder.FullName, destinationFile.Name);
					// When the server copy returns false, control leaves the using block and falls
					// through to return false.
					if(KnowledgeMasters.CopyFileAtDBServer(sourceFile.FullName, copyAt))
					{
						// Copy file to destination location
						File.Copy(copyAt, destinationFile.FullName, true);
						return true;
					}
				}
			} 
			else
			{
				WindowsImpersonationContext wiContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
				try
				{ 
					File.Copy(sourceFile.FullName, destinationFile.FullName, true);
					return true;
				}
				finally
				{
					wiContext.Undo();
				}
			}
			// Reached only when RemoteServer is enabled and CopyFileAtDBServer returns false.
			return false;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin)]
		public bool PathExistsAtDBServer(FileSystemInfo path)
		{
			if (path == null)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// With RemoteServer enabled, the check is delegated to the server. Otherwise it runs
			// locally under Windows admin impersonation, which finally undoes.
			DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();

			// If the backup and restore does not need it, lets not do it
			if (dbConfig.RemoteServer.Enabled)
			{
				return KnowledgeMasters.PathExistsAtDBServer(path.FullName);
			}

			WindowsImpersonationContext wiContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
			try
			{ 
				// This is an exact type comparison. A FileSystemInfo that is neither exactly
				// FileInfo nor exactly DirectoryInfo yields false.
				if (path.GetType() == typeof(FileInfo))
				{
					return File.Exists(path.FullName);
				} 
				else if (path.GetType() == typeof(DirectoryInfo))
				{
					return Directory.Exists(path.FullName); 
				}
				return false; 
			}
			finally
			{
				wiContext.Undo();
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin)]
		public void DeleteFileAtDBServer(FileInfo filePath)
		{
			if (filePath == null)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// Locally, a file that does not exist is skipped without error. In the remote branch,
			// that case is left to DeleteFileAtDBServer.
			DatabaseConfiguration dbConfig = DatabaseConfiguration.Instance();

			// If the using technote does not need it, lets not do it
			if (dbConfig.RemoteServer.Enabled)
			{
				KnowledgeMasters.DeleteFileAtDBServer(filePath.FullName);
			} 
			else
			{
				WindowsImpersonationContext wiContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
				try 
				{ 
					if (filePath.Exists)
					{
						File.Delete(filePath.FullName);
					}
				}
				finally
				{
					wiContext.Undo();
				}
			}
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem)]
		public BackupRestoreInfo GetBackupRestoreInfo()
		{
			return KnowledgeMasters.GetBackupRestoreInfo();
		}
		
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem)]
		public IncrementalBackupRestoreInfo GetIncrementalBackupRestoreInfo()
		{
			return KnowledgeMasters.GetIncrementalBackupRestoreInfo();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone)]
		public Hashtable GetFilePathsFromResourceChangeLog(string path)
		{
			// Reads a serialized resource change log and returns, for each key, an ArrayList of
			// file paths whose change action is not D. Keys left with no such path are dropped.
			if (path == null || path.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			Hashtable allResourceChanges = null;
			// Unlike the backup and restore methods, the read rights are granted to the current
			// user only.
			using (SecurityUtil.TransientPathPermission.AllowCurrentUser(path, FileSystemRights.ReadData | FileSystemRights.ReadExtendedAttributes | FileSystemRights.ExecuteFile |
				FileSystemRights.ReadAttributes | FileSystemRights.ReadPermissions | FileSystemRights.Synchronize))
			{
				allResourceChanges = RestoreUtil.DeserializeResourceChangeLog(path);
			}
            
			// A null from deserialization is passed straight back to the caller, not an empty
			// table.
			if (allResourceChanges == null)
			{
				return null;
			}

			Hashtable correctResourceChanges = new Hashtable();
			foreach (string key in allResourceChanges.Keys)
			{
				// Each value must be a ResourceChange array, or the cast throws
				// InvalidCastException.
				ResourceChange[] resourceChanges = (ResourceChange[])allResourceChanges[key];
				ArrayList filesValices = new ArrayList();
				foreach (ResourceChange change in resourceChanges)
				{
					// Both sides are trimmed before the case-sensitive comparison, so an action
					// stored as "D " still counts as D. For example, a key with three changes, one
					// of them D, yields a two-path list.
					if (ResourceAction.D.ToString().Trim() != change.Action.Trim())
					{
						filesValices.Add(change.FilePath);
					}
				}
				// A key whose changes are all D never appears in the result.
				if (filesValices.Count > 0)
				{
					correctResourceChanges.Add(key, filesValices);
				}
			}
			return correctResourceChanges;      
		}
		#endregion

		#region Site Management
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem,
			SystemPermission.ManageSite)]
		public ArrayList GetAllSites()
		{
			return Sites.GetAllSites();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public Site GetSite(string server)
		{
			if( server == null || server.Trim() == string.Empty )
			{
				throw new CoreException( CoreErrCodes.IllegalNullParam );
			}

			// Anonymous callers may read their own site. Looking up any other server needs an
			// identity with ManageSite, or PermissionDenied is thrown. The comparison ignores
			// case, so "HOST1" matches a site name of "host1" without the permission check.
			if (string.Compare(server, Sites.GetSiteName(), true) != 0)
			{
				if(SystemIdentity.CurrentIdentity == null ||
					!SystemIdentity.CurrentIdentity.HasPermission((long)SystemPermission.ManageSite))
				{
					throw new EncodableException(SecurityErrCodes.PermissionDenied);
				}
			}
            
			return Sites.GetSite( server );
		}
        
		/// <summary>
		/// Only the description changes: server, public key and active flag are written back from
		/// the stored record. Unlike the other site methods, its attribute uses
		/// TransactionReqs.Requires.
		/// </summary>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresSystem,
			SystemPermission.ManageSite)]
		public void SetSiteDescription(string server, string description)
		{
			if( server == null || server.Trim() == string.Empty )
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			Site site = Sites.GetSite( server );

			// An unknown server throws InvalidSiteName instead of reaching UpdateSite.
			if( site == null )
			{
				throw new CoreException(CoreErrCodes.InvalidSiteName);
			}

			Sites.UpdateSite( site.Server, description, site.PublicKey, site.Active );
		}

		
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, 
			 PrincipalReqs.RequiresSecureAndDatabaseAdmin,
			SystemPermission.ManageSite)]
		public void RemoveSite(string server)
		{
			if( server == null || server.Trim() == string.Empty )
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Existence is checked first, so an unknown server raises InvalidSiteName instead of
			// reaching RemoveSite.
			if( Sites.GetSite( server ) == null )
			{
				throw new CoreException( CoreErrCodes.InvalidSiteName );
			}

			Sites.RemoveSite( server );
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.RequiresDatabaseAdmin)]
		public void AddSite()
		{
			// The current site is added only when the status is exactly Compatible. Any other
			// status throws IncompatibleKnowledgeMaster before Sites.AddSite(false) runs.
			if (SiteCompatibility.GetSiteCompatibilityWithKnowledgeMaster().Status != CompatibilityStatus.Compatible)
			{
				throw new EncodableException(SecurityErrCodes.IncompatibleKnowledgeMaster);
			}

			Sites.AddSite(false);
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
		public SiteMembership GetSiteMembership()
		{
			return LegacySystems.GetSiteMembership();
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous, SystemPermission.AllowAny)] 
		public void EnableCurrentSite(bool benable)
		{
			// Sets the current site's active flag and keeps its description and key. If no record
			// exists for the current site name, the call does nothing and raises no error.
			Site site = Sites.GetSite(Sites.GetSiteName());
			if(site != null)
			{
				Sites.UpdateSite(site.Server, site.Description, site.PublicKey, benable);
			}
		}
		#endregion

		#region SQL Security 
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
		public bool CheckSQLPermissions()
		{
			bool result = KnowledgeMasters.CheckSQLPermissions();
			return result;
		}

		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.RequiresDatabaseAdmin)]
		public void GrantSQLPermissions()
		{
			KnowledgeMasters.GrantSQLPermissions();
		}

		/// <summary>
		/// Service to update SQL logins for system and site. These logins are changed for KVM server specified
		/// in the technote.
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, 
			 PrincipalReqs.RequiresDatabaseAdmin)]
		public void UpdateSQLLogins()
		{
			// The System login is updated before the Site login. The legacy revoke then targets
			// the master name from DetermineKVMName together with the configured SiteUser.
			KnowledgeMasters.UpdateSQLLogin(DatabaseUser.System);
			KnowledgeMasters.UpdateSQLLogin(DatabaseUser.Site);
			DatabaseLocking.LegacyRevokeSiteAccess(LegacySystems.DetermineKVMName(),DatabaseConfiguration.Instance().SiteUser);
		}
		#endregion
	}
}
