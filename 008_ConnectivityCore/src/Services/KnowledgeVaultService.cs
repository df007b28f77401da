using System;
using System.Collections;
using System.Xml;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Operations;
using Connectivity.Proxies.Utils;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Core.Services;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Web;
using System.Web.Services;
using static Connectivity.Core.Objects.Permission;


namespace Connectivity.Core.Services
{
    /// <summary>
    /// Stateless web service facade over vault administration; each public method's ServiceAPI
    /// attribute declares the transaction, database and principal requirements and the permission
    /// checked before the body runs.
    /// </summary>
    [Service()]
    public class KnowledgeVaultService : ContextBoundObject
    {
        // Upper limit for a request in KB
        private const long ServerMaxRequestSize = 122880;

        // Request overhead in KB
        private const long ServerOverhead = 1024;

        /// <summary>
        /// Constructor.  This class is stateless.
        /// </summary>
        public KnowledgeVaultService()
        {
        }

        /// <summary>
        /// This operation creates a knowledge vault.  It first adds an
        /// instance of the KnowledgeVault class, and then executes a
        /// CreateVault operation to create all the underlying database
        /// constructs, as well as the Knowledge Master entries. A
        /// Transaction object will be created as required. An
        /// exception will be thrown if any error occurs, and
        /// the transaction will be rolled back.  If the transaction
        /// commits successfully, the modifications to the knowledge
        /// vaults and knowledge masters will be reflected in main memory.
        /// </summary>
        /// <param name="vaultName">The name for the new knowledge
        /// vault.</param>
        /// <returns>The newly created knowledge vault.</returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNew, 
             DatabaseReqs.RequiresSystem, SystemPermission.VaultCreate)]
        public KnowledgeVault AddKnowledgeVault
            (string vaultName)
        {
			// Whitespace-only names are rejected as well as null, with the same error code as a
			// null argument.
			if(vaultName == null || vaultName.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
            CreateVault op = new CreateVault(vaultName);
            KnowledgeVault kv = op.Execute();

            // Notifies the metadata cache that administrative state changed; done only after
            // Execute returns, so a failed operation does not trigger it.
            MetadataState md = MetadataState.Instance;
            md.OnAdministratorOperation();

            return kv;
        }

        /// <summary>
        /// This operation creates a knowledge vault with specified vault 
        /// name and a specific filestore.  It first adds an
        /// instance of the KnowledgeVault class, and then executes a
        /// CreateVault operation to create all the underlying database
        /// constructs, as well as the Knowledge Master entries. A
        /// Transaction object will be created as required. An
        /// exception will be thrown if any error occurs, and
        /// the transaction will be rolled back.  If the transaction
        /// commits successfully, the modifications to the knowledge
        /// vaults and knowledge masters will be reflected in main memory.
        /// </summary>
        /// <param name="vaultName">The name for the new knowledge
        /// vault.</param>
        /// <param name="filestore">The location of
		/// the filestore for this vault.</param>
        /// <returns>The newly created knowledge vault.</returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNew, 
             DatabaseReqs.RequiresSystem,
             PrincipalReqs.RequiresSecureAndWindowsAdmin, SystemPermission.VaultCreate)]
        public KnowledgeVault AddKnowledgeVault
            (string vaultName, string filestore)
        {
			if(vaultName == null || vaultName.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			// Unlike the single-argument overload, this one requires an explicit filestore
			// location and a secure Windows administrator principal.
			if(filestore == null || filestore.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
            CreateVault op = new CreateVault(vaultName, filestore);
            KnowledgeVault kv = op.Execute();

            MetadataState md = MetadataState.Instance;
            md.OnAdministratorOperation();

            return kv;
        }

        /// <summary>
        /// This operation deletes a knowledge vault. It first adds an
        /// instance of the KnowledgeVault class based on the
        /// useful fields of the given instance, and then executes a
        /// DeleteVault operation to remove the underlying database
        /// constructs, as well as the associated Knowledge Master entry.
        /// A Transaction object will be created as required. An
        /// exception will be thrown if any error occurs, and
        /// the transaction will be rolled back.  If the transaction
        /// commits successfully, the modifications to the knowledge
        /// vaults and knowledge masters will be reflected in main memory.
        /// </summary>
        /// <param name="vaultId">The indentifier for the knowledge
        /// vault to be deleted.</param>
		/// <param name="onProgress">The callback function.</param>
        /// <exception cref="CoreException"> if the knowledge vault or
        /// database is not found or if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
             DatabaseReqs.RequiresSystem, PrincipalReqs.RequiresSecureAndWindowsAdmin,
			 SystemPermission.VaultDelete)]
        public void DeleteKnowledgeVault
            (long vaultId, OnProgressDelegate onProgress)
        {
			// Vault lookup happens before the delete so a missing id surfaces as
			// KnowledgeVaultDoesNotExist rather than an error from inside the operation.
			KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(vaultId);
			if(vault == null)
			{
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
			}
            DeleteVault op = new DeleteVault(vault);

            // Set the progress listener
            ProgressState progressState = new ProgressState(onProgress);
            // The listener must be attached before Execute so progress from the operation reaches
            // the caller; Notify sends an initial report before any work starts.
            op.SetProgressListener(progressState);
            progressState.Notify();

            op.Execute();

            MetadataState md = MetadataState.Instance;
            md.OnAdministratorOperation();
        }

        /// <summary>
        /// Retrieves the list of knowledge vaults accessible to the user.
        /// </summary>
        /// <returns>The list of knowledge vaults.</returns>
        /// <exception cref="CoreException"> if a database
        /// error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public ArrayList GetAllKnowledgeVaults()
        {
            return KnowledgeVaults.GetAllKnowledgeVaults();
        }

        /// <summary>
        /// Searches for a knowledge vault by its unique identifier.   If
        /// the knowledge vault does not exist, or cannot be accessed by the
        /// user, an exception is thrown.
        /// </summary>
        /// <param name="vaultId">The identifier for the knowledge
        /// vault.</param>
        /// <returns>The corresponding knowledge vault.</returns>
        /// <exception cref="CoreException"> if a database
        /// error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public KnowledgeVault GetKnowledgeVaultById(long vaultId)
        {
            KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(vaultId);
			if(vault == null)
			{
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
			}
            return vault;
        }

        /// <summary>
        /// Searches for one or more knowledge vaults by their unique identifiers.  If
        /// one or more of the knowledge vaults does not exist, or cannot be accessed by the
        /// user, an exception is thrown.
        /// </summary>
        /// <param name="vaultIds">The array of identifiers for the knowledge
        /// vaults.</param>
        /// <returns>The corresponding list of knowledge vaults.</returns>
        /// <exception cref="CoreException"> if a database
        /// error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public ArrayList GetKnowledgeVaultsByIds(long[] vaultIds)
        {
			// An empty array is treated like null and rejected rather than returning an empty
			// list.
			if(vaultIds == null || vaultIds.Length == 0)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			ArrayList kvs = new ArrayList(vaultIds.Length);

			KnowledgeVault vault;
			// The whole call fails on the first unknown id; no partial list is returned. Duplicate
			// ids yield the same vault more than once in the result.
			foreach(long id in vaultIds)
            {
				vault = KnowledgeVaults.GetKnowledgeVault(id);
				if(vault == null)
				{
					throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
				}
				kvs.Add(vault);
			}

            return kvs;
        }

        /// <summary>
        /// Searches for a knowledge vault by its name.   If  the knowledge vault
		/// does not exist, or cannot be accessed by the user, an exception is thrown.
        /// </summary>
        /// <param name="name">The name of the knowledge vault.</param>
        /// <returns>The corresponding knowledge vault.</returns>
        /// <exception cref="CoreException"> if a database
        /// error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public KnowledgeVault GetKnowledgeVaultByName(string name)
        {
			if(name == null || name.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(name);
			if(vault == null)
			{
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
			}
            return vault;
        }

        /// <summary>
        /// Searches for a knowledge vault by its names.  If one
		/// or more of the knowledge vaults does not exist, or cannot be accessed by the user,
		/// an exception is thrown.
        /// </summary>
        /// <param name="names">The array of names for
		/// the knowledge vault.</param>
        /// <returns>The corresponding list of knowledge vaults.</returns>
        /// <exception cref="CoreException"> if a database
        /// error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public ArrayList GetKnowledgeVaultsByNames(string[] names)
        {
			if(names == null || names.Length == 0)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			ArrayList kvs = new ArrayList(names.Length);

			KnowledgeVault vault;
			foreach(string name in names)
            {
				// A null entry is rejected here, but unlike the single-name lookup an empty or
				// whitespace entry is passed through and fails only as a missing vault.
				if(name == null)
				{
					throw new CoreException(CoreErrCodes.IllegalNullParam);
				}
				vault = KnowledgeVaults.GetKnowledgeVault(name);
				if(vault == null)
				{
					throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
				}
				kvs.Add(vault);
			}

            return kvs;
        }

        /// <summary>
        /// Searches for a knowledge vault by its guid.   If the knowledge vault
		/// does not exist, or cannot be accessed by the user, an exception is thrown.
        /// </summary>
        /// <param name="vaultGuid">The guid of the knowledge vault.</param>
        /// <returns>The corresponding knowledge vault.</returns>
        /// <exception cref="CoreException"> if a database
        /// error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public KnowledgeVault GetKnowledgeVaultByGuid(Guid vaultGuid)
        {
			KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVaultByGuid(vaultGuid);
			if(vault == null)
			{
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
			}
            return vault;
        }

        /// <summary>
        /// Searches for one or more knowledge vaults by their unique identifiers.  If
        /// one or more of the knowledge vaults does not exist, or cannot be accessed by the
        /// user, an exception is thrown.
        /// </summary>
        /// <param name="vaultGuids">The array of identifiers for the knowledge
        /// vaults.</param>
        /// <returns>The corresponding list of knowledge vaults.</returns>
        /// <exception cref="CoreException"> if a database
        /// error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public ArrayList GetKnowledgeVaultsByGuids(Guid[] vaultGuids)
        {
			if(vaultGuids == null || vaultGuids.Length == 0)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			ArrayList kvs = new ArrayList(vaultGuids.Length);

			KnowledgeVault vault;
			foreach(Guid guid in vaultGuids)
            {
				vault = KnowledgeVaults.GetKnowledgeVaultByGuid(guid);
				if(vault == null)
				{
					throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
				}
				kvs.Add(vault);
			}

            return kvs;
        }

        /// <summary>
        /// This operation returns the allowed maximum file size (KB) based 
        /// on web.config file.
        /// </summary>
        /// <returns>The maximum allowed file size in KB.</returns>
        [ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
        public long GetMaximumFileSize()
        {
            // The limit is read from the application's web.config at every call, so edits take
            // effect without a restart of this service. A missing httpRuntime element or
            // maxRequestLength attribute throws here rather than returning a default.
            string webConfigPath = System.IO.Path.Combine(HttpRuntime.AppDomainAppPath, "web.config");
            XmlDocument dom = new XmlDocument();
            // External entities and DTDs are not resolved while loading the configuration file.
            dom.XmlResolver = null;
            dom.Load(webConfigPath);
            XmlNodeList nodeList = dom.GetElementsByTagName("httpRuntime");
            return Int64.Parse(nodeList[0].Attributes["maxRequestLength"].Value);
        }

        /// <summary>
        ///   This operation determines whether the size of the file exceeded
        ///   the server limit minus overhead .
        /// </summary>
        /// <param name="fileSize">The size of file in bytes.</param>
        /// <returns>true if file size is greater than maximum allowed file size;
        ///          false otherwise.</returns>
        [ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
        public bool FileSizeExceedsServerLimit(long fileSize)
        {
            // Both the configured request length and the constants are in KB, so the file size is
            // converted to KB before comparing. Example: maxRequestLength 4096 gives a limit of
            // 4096 - 1024 = 3072 KB, so a 3,200,000 byte file (3125 KB) exceeds it.
            long maxSize = 0;

			// Take the maxRequestLength into account
            long maxRequestLength = GetMaximumFileSize();     
            // A negative configured length falls back to the fixed ceiling of 122880 KB instead of
            // producing a negative limit.
            if(maxRequestLength < 0)
            {
				maxSize = ServerMaxRequestSize;   
            }
			else if(ServerMaxRequestSize < (maxRequestLength - ServerOverhead))
			{
				maxSize = ServerMaxRequestSize;
			}
			else
			{
				// The overhead is subtracted so that the file plus request envelope still fits in
				// maxRequestLength. A maxRequestLength below 1024 yields a zero or negative limit,
				// which every file of 1 KB or more exceeds.
				maxSize = maxRequestLength - ServerOverhead;
			}

            // check if file size exceeds limit
            if((fileSize/1024) > maxSize)
            {
                return true;
            }
            else 
            {
                return false;
            }
        }
        
        /// <summary>
        /// This operation attaches an external knowledge vault to the system.  It first adds an
        /// instance of the KnowledgeVault class, and then executes an AttachVault operation to
        /// create all the underlying database constructs, as well as the Knowledge Master entries. A
        /// Transaction object will be created as required. An exception can thrown if any error occurs, and
        /// the transaction will be rolled back.  If the transaction
        /// commits successfully, the modifications to the knowledge
        /// vaults and knowledge masters will be reflected in main memory.
        /// </summary>
        /// <param name="name">The name of the vault.</param>
        /// <param name="datafile">The file path for the database file.</param>
        /// <param name="logfile">The file path for the log file.</param>
        /// <param name="filestore">The file path for the filestore.</param>
        /// <returns>The knowledge vault that is attached.</returns>
        /// <exception cref="CoreException"> if any database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNew, 
            DatabaseReqs.RequiresSystem, 
            PrincipalReqs.RequiresSecure | PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin,
            SystemPermission.VaultAttach)]
        public KnowledgeVault AttachKnowledgeVault
            (string name, string datafile, string logfile, string filestore)
        {
			// The filestore argument is not checked here and is passed to AttachVault as given.
			if(name == null || name.Trim() == string.Empty ||
			   datafile == null || datafile.Trim() == string.Empty	||
			   logfile == null || logfile.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
            AttachVault op = new AttachVault
                (name, datafile, logfile, filestore);
            KnowledgeVault kv = (KnowledgeVault) op.Execute();

            MetadataState md = MetadataState.Instance;
            md.OnAdministratorOperation();

            return kv;
        }

        /// <summary>
        /// This operation detaches an external knowledge vault from the system.  It removes
        /// the corresponding knowledge master entries and  detaches the underlying database
        /// constructs. A Transaction object will be created as required. An
        /// exception can thrown if any error occurs, and
        /// the transaction will be rolled back.  If the transaction
        /// commits successfully, the modifications to the knowledge
        /// vaults and knowledge masters will be reflected in main memory.
        /// </summary>
        /// <param name="vaultId">The id of the knowledge vault.</param>
        /// <exception cref="CoreException"> if the knowledge vault or
        ///  database is not found or if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
            DatabaseReqs.RequiresSystem, 
            PrincipalReqs.RequiresSecure | PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin,
            SystemPermission.VaultDetach)]
        public void DetachKnowledgeVault
            (long vaultId )
        {
            KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(vaultId);
            if(vault == null)
            {
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
            }

            // notify indexing service to remove items from its catalog
            if (KnowledgeMasters.DoesDbExist(vault.DatabaseName))
            {
                IndexingControl op = new IndexingControl(vault,
                    IndexingControl.Status.None);
                op.Execute();
            }

            // The master entry is removed before the database is detached.
            KnowledgeVaults.RemoveFromKnowledgeMaster(vault);
            KnowledgeMasters.DetachDatabase(vault.DatabaseName);
            
            MetadataState md = MetadataState.Instance;
            md.OnAdministratorOperation();
        }

        /// <summary>
        /// This operation moves the file store of the vault to the given folder.
        /// </summary>
        /// <param name="vaultId">The id of the vault.</param>
        /// <param name="newFileStoreFolder">The new folder for the file store.</param>
		/// <param name="onProgress">The callback function.</param>
        /// <returns>The kv with updated file store information.</returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
             DatabaseReqs.RequiresSystem, PrincipalReqs.RequiresSecureAndWindowsAdmin, SystemPermission.VaultMove)]
        public KnowledgeVault MoveFileStore
            (long vaultId, string newFileStoreFolder, OnProgressDelegate onProgress)
        {
			// The folder is checked before the vault lookup, so a blank folder reports
			// IllegalNullParam even for an unknown vault id.
			if(newFileStoreFolder == null || newFileStoreFolder.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(vaultId);
			if(vault == null)
			{
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
			}
            MoveStore op = new MoveStore(vault, newFileStoreFolder);

            // Set the progress listener
            ProgressState progressState = new ProgressState(onProgress);
            op.SetProgressListener(progressState);
            progressState.Notify();

            // Returns the vault as updated by the move; no metadata notification is sent here.
            return op.Execute();
        }

        /// <summary>
        /// Validates the site's compatibility with the vault.
        /// </summary>
        /// <param name="vaultName">The name of the vault.</param>
        /// <returns>The indication if the vault and site are compatible.</returns>
        /// <exception cref="CoreException"> if the vault
        /// name is empty.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
        public CompatibilityData GetSiteCompatibilityWithKnowledgeVault
            (string vaultName)
        {
			if(vaultName == null || vaultName.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			return SiteCompatibility.GetSiteCompatibilityWithKnowledgeVault(vaultName);
        }

        /// <summary>
        /// This operation migrates a knowledge vault.
        /// It first adds an instance of the KnowledgeVault class, and then executes a
        /// MigrateVault operation.
        /// A Transaction object will be created as required. An exception will be
        /// thrown if any error occurs, and
        /// the transaction will be rolled back.  If the transaction
        /// commits successfully, the modifications to the knowledge
        /// vaults and knowledge masters will be reflected in main memory.
        /// </summary>
        /// <param name="vaultName">The name of the knowledge vault.</param>
		/// <param name="onProgress">The callback function.</param>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresSystem,
		   PrincipalReqs.RequiresSecure | PrincipalReqs.RequiresDatabaseAdmin | PrincipalReqs.RequiresWindowsAdmin,
		   SystemPermission.VaultMigrate)]
        public void MigrateKnowledgeVault
            (string vaultName, OnProgressDelegate onProgress)
        {
			// Signs into the named vault and makes that principal current for the duration of the
			// migration; the principal is released when the block exits.
			if(vaultName == null || vaultName.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

            // Blocked database
			// Called through a variable: Mono's JIT calls new X().M() directly, past the service sink.
			SecurityService securityService = new SecurityService();
			using(SystemPrincipal principal =  
				SystemPrincipal.Assign(securityService.SignIntoVault(vaultName)))
			{
				// A global lock on the vault database keeps other work out while the schema is
				// migrated, and is released on exit even if migration throws.
				using(DatabaseLocking.DatabaseLock l = DatabaseLocking.LockDatabaseGlobal(vaultName))
				{
					MigrateVault op  = new MigrateVault(SystemPrincipal.CurrentPrincipal.KnowledgeVault);

					// Set the progress listener
					ProgressState progressState = new ProgressState(onProgress);
					op.SetProgressListener(progressState);
					progressState.Notify();

					op.Execute();

					// The change log is cleared in a separate transaction against the vault
					// database after migration completes, and only if migration did not throw.
					using(Transaction tx = 
							  new Transaction(TransactionReqs.RequiresNone,
											  DatabaseReqs.RequiresVault,
											  DatabaseUser.System))
					{
						// Empty resourcechangelog
						ResourceStore.ClearResourceChangeLog();
					}

					// Only in this case the migration really did something
					if(op.MigrationsCount > 0)	
						MetadataState.Instance.OnAdministratorOperation();
				}
			}
        }
        
        /// <summary>
        /// This method gets the default filestore root folder.
        /// </summary>        
        /// <returns>The default filestore root folder.</returns> 
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
           DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
        public string GetDefaultFileStoreRoot()
        {  
            return DatabaseConfiguration.Instance().SystemFileStore;
        }

        /// <summary>
        /// This method checks any inconsistencies with the vault 
        /// </summary>        
        /// <returns>array of VaultError. </returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public ArrayList ValidateKnowledgeVaultService()
        {
            ArrayList validate = new ArrayList();
            ArrayList allVaults = KnowledgeVaults.GetAllKnowledgeVaults();
            
            // A null or empty vault list yields an empty error list; only vaults whose database is
            // missing are reported.
            if(allVaults != null && allVaults.Count > 0)
            {
                KnowledgeVault vault;
                foreach(object obj in allVaults)
                {
                    vault = (KnowledgeVault)obj;

					//verify the vault db	    
                    if(!KnowledgeMasters.DoesDbExist(vault.DatabaseName))
                    {
						//the database is not accessible
                        validate.Add(new VaultError
                            ((long)VaultErrorCodes.DatabaseNotAccessible, 
                             vault.Id, vault.DatabaseName));
                    }
                }
            }

            return validate;
        }

        /// <summary>
        /// This method gets the aggregate size of all DBs.
        /// </summary>        
        /// <returns>DB size in kb </returns> 
        [ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresSystem, SystemPermission.AllowAny)]
        public long GetAggregateDatabaseSize()
        {
			long size = 0;
			ArrayList vaults = KnowledgeVaults.GetAllKnowledgeVaults();
            // Vaults with a missing database are skipped so one detached database does not fail
            // the total. The result is the sum of per-database sizes in KB.
            foreach(KnowledgeVault vault in vaults)
            {
				if(KnowledgeMasters.DoesDbExist(vault.DatabaseName))
				{
					size += KnowledgeMasters.GetDatabaseSize(vault.DatabaseName);
				}
			}

            return size;                 
        }

        /// <summary>
        /// This method gets the size of a DB.
        /// </summary>        
        /// <param name="vaultName">The vault name</param>
        /// <returns>DB size in kb </returns> 
        [ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresNone, SystemPermission.AllowAny)]
        public long GetVaultDatabaseSize(string vaultName)
        {
			// The name is passed through unchecked and no existence test is made, unlike the
			// aggregate size.
			return KnowledgeMasters.GetDatabaseSize(vaultName);
        }

        /// <summary>
        /// This operation enables/disables full content indexing for the
        /// given vault.  It adds an
        /// instance of the KnowledgeVault class, and then executes an
        /// IndexingControl operation to update the database.  A
        /// Transaction object will be created as required. An
        /// exception will be thrown if any error occurs, and
        /// the transaction will be rolled back.  If the transaction
        /// commits successfully, the modifications to the knowledge
        /// vaults and knowledge masters will be reflected in main memory.
        /// </summary>
        /// <param name="vaultId">The ID of the knowledge vault.</param>
        /// <param name="enable">true to enable, false to disable.</param>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
            DatabaseReqs.RequiresSystem, 
            PrincipalReqs.RequiresSecureAndWindowsAdmin, SystemPermission.VaultOptionsSet)]
        public void EnableFullcontentIndexing
            (long vaultId, bool enable)
        {
            KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(vaultId);
            if(vault == null)
            {
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
            }
            // The flag maps to Enabled or Disabled; Status.None is used only when detaching.
            IndexingControl op = new IndexingControl(vault,
                enable ? IndexingControl.Status.Enabled : IndexingControl.Status.Disabled);
            op.Execute();
        }

        /// <summary>
        /// This operation determines if indexing is enabled for the given vault.
        /// </summary>
        /// <param name="vaultId">The ID of the knowledge vault.</param>
        /// <returns>true or false.</returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
            DatabaseReqs.RequiresSystem, 
            PrincipalReqs.RequiresSecureAndWindowsAdmin, SystemPermission.VaultOptionsGet)]
        public bool IsFullcontentIndexingEnabled
            (long vaultId )
        {
            KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVault(vaultId);
            if(vault == null)
            {
                throw new CoreException(CoreErrCodes.KnowledgeVaultDoesNotExist);
            }

            return IndexingControl.GetCurrentStatus(vault) ==
                IndexingControl.Status.Enabled;            
        }

		/// <summary>
		/// This method checks if filestore has enough permission.
		/// </summary>        
		/// <returns>array of VaultError. </returns>
		/// <exception cref="CoreException"> if a database error occurs.</exception>
		[ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresVault, SystemPermission.AdminUserRead)]
		public ArrayList ValidateFileStorePermission()
		{
			ArrayList validate = new ArrayList();
			// Operates on the vault the caller is signed into, so this requires a vault database
			// rather than the system one.
			KnowledgeVault vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;

			// Results are appended to the list by the validator; an empty list means no problems
			// were found.
			PermissionValidator pm = new PermissionValidator(vault.NTFSRoot,true);
			pm.Validate(validate);
			return validate;
		}

        /// <summary>
        /// Gets a list of all of the vaults supported by the
        /// server.
        /// </summary>
        /// <param name="server">The name of the server.</param>
        /// <returns> The list of vault sites.</returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
            DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public ArrayList GetAllVaultSites(string server)
        {
			// Input validation
			if(server == null || server.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Check permission
			if(string.Compare(server, Sites.GetSiteName(), true) != 0)
			{
				// The caller does not have permission to view
				if(SystemIdentity.CurrentIdentity == null ||
				   !SystemIdentity.CurrentIdentity.HasPermission((long)SystemPermission.ManageSite))
					throw new EncodableException(SecurityErrCodes.PermissionDenied);
			}

			// Get all VaultSites
			return Sites.GetAllVaultSites(server);
        }

        /// <summary>
        /// Gets the association between a vault and a site
        /// on the specified server.
        /// </summary>
        /// <param name="server">The name of the server.</param>
        /// <param name="vaultGuid">The guid of the vault.</param>
        /// <returns> The vault site.</returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
            DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public VaultSite GetVaultSite(string server, Guid vaultGuid)
        {
			// Input validation
			if(server == null || server.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Check permission
			if(string.Compare(server, Sites.GetSiteName(), true) != 0)
			{
				// The caller does not have permission to view
				if(SystemIdentity.CurrentIdentity == null ||
				   !SystemIdentity.CurrentIdentity.HasPermission((long)SystemPermission.ManageSite))
					throw new EncodableException(SecurityErrCodes.PermissionDenied);
			}

			// Get VaultSite
			return Sites.GetVaultSite(server, vaultGuid);
        }

        /// <summary>
        /// This method maps the vault site.
        /// </summary>                
        /// <param name="vaultGuid">The guid of the vault.</param>
        /// <param name="rootPath">The root directory.</param> 
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.Requires,
        DatabaseReqs.RequiresSystem,
        SystemPermission.ManageSite)]
        public void MapVaultSite(Guid vaultGuid, string rootPath)
        {
			// Input validation
			if(rootPath == null || rootPath.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Check if the ko is available on this server
			VaultSite site = Sites.GetVaultSite(Sites.GetSiteName(), vaultGuid);
			if(site == null)
				throw new CoreException(CoreErrCodes.InvalidVaultSite);

			// Check if it has been already mapped
			if(site.RootPath != null)
				throw new CoreException(CoreErrCodes.SiteAlreadyMapped);

			// Validate root path
			SecurityUtil.EnsureFilestorePermissions(rootPath,
				SecurityUtil.EnsureOptions.EnsureFolderExists|
				SecurityUtil.EnsureOptions.EnsurePermissionsSet);

			Validation.CheckFilestorePath(rootPath,
				Validation.FilestoreChecks.ValidateAvailability|
				Validation.FilestoreChecks.ValidateRooting|
				Validation.FilestoreChecks.ValidateStructure);

			// Check that the resource file path does not exist
			// on any other site
			Sites.ValidateResourcePath(vaultGuid, rootPath);

			// Map the path
			// Do not turn on replication/validation by default.
			Sites.SetVaultSite(Sites.GetSiteName(), vaultGuid, rootPath,
				VaultSiteOptions.Disable);
		}

        /// <summary>
        /// This method unmaps the vault site.
        /// </summary>  
        /// <param name="vaultGuid">The guid of the vault.</param> 
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.Requires,
        DatabaseReqs.RequiresSystem,
        SystemPermission.ManageSite)]
        public void UnmapVaultSite(Guid vaultGuid)
        {
			// Unmap the vault site
			Sites.SetVaultSite(Sites.GetSiteName(), vaultGuid, null, 
				VaultSiteOptions.Disable);
		}

        /// <summary>
        /// This method enables/disables site access to a knowledge vault.
        /// </summary>                     
        /// <param name="server">The name of the server.</param>
        /// <param name="vaultGuid">The guid of the vault.</param> 
        /// <param name="enable">The vault is enabled if true</param> 
        /// <param name="replicate">replicate if true, validate only otherwise</param> 
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.Requires,
        DatabaseReqs.RequiresSystem,
        SystemPermission.ManageSite)]
        public void EnableVaultSite(string server, Guid vaultGuid, bool enable, bool replicate)
        {
			// Input validation
			if(server == null || server.Trim() == string.Empty)
				throw new CoreException(CoreErrCodes.IllegalNullParam);

			VaultSite site = Sites.GetVaultSite(server, vaultGuid);
			if(site == null)
				throw new CoreException(CoreErrCodes.InvalidVaultSite);

			// A site must be mapped before it can be enabled or disabled.
			if(site.RootPath == null)
				throw new CoreException(CoreErrCodes.UnmappedVaultSite);

			// Enabling always sets exactly one of Replicate or Validate; disabling clears both.
			VaultSiteOptions options = VaultSiteOptions.Disable;

			if(enable)
			{
				if(replicate)
				{
					// Replicate
					options = VaultSiteOptions.Enable|VaultSiteOptions.Replicate;
				}
				else
				{
					// Validate
					options = VaultSiteOptions.Enable|VaultSiteOptions.Validate;
				}
			}

			// Update the vault site
			Sites.SetVaultSite(server, vaultGuid, site.RootPath, options);

			// Access is revoked only after the site record is updated to disabled.
			if(!enable)
			{
				// If disabling, revoke database access rights
				DatabaseLocking.RevokeSiteAccess(site.DatabaseName, site.Server);
			}
		}

        /// <summary>
        /// This method get the vault sites replication schedule.
        /// </summary>            
        /// <param name="server">The server to get the schedule on.</param>        
        /// <param name="vaultguid">The vault whose schedules to be retrieved.</param>
        /// <returns>The schedules of the vault site.</returns>
        /// <exception cref="CoreException"> if the input
        /// parameters are not valid.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone, 
		   DatabaseReqs.RequiresSystem, SystemPermission.ManageSite)]
        public ReplicationSchedule GetReplicationSchedule(
            string server, Guid vaultguid)
        {
			// Input validation
			if(server == null || server.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Get the schedules
			return Sites.GetReplicationSchedule(server, vaultguid, false);
        }

        /// <summary>
        /// This method set the vault sites replication schedule.
        /// </summary>            
		/// <param name="schedules">The schedules to set for the vault site.</param>
        /// <exception cref="CoreException"> if the input
        /// parameters are not valid.</exception>
        [ServiceAPI(TransactionReqs.Requires,
        DatabaseReqs.RequiresSystem,
        SystemPermission.ManageSite)]
        public void SetReplicationSchedule(ReplicationSchedule schedules)
        {
			// Input validation
			if(schedules == null)
				throw new CoreException(CoreErrCodes.IllegalNullParam);

			// Check vault site
			VaultSite site = Sites.GetVaultSite(schedules.Server, schedules.VaultGuid);
			// Schedules can only be changed for an active site.
			if(site == null)
				throw new CoreException(CoreErrCodes.InvalidVaultSite);

			if(!site.Active)
				throw new CoreException(CoreErrCodes.VaultDisabled);

			// Remove schedules
			Sites.DeleteReplicationSchedule(schedules.Server, schedules.VaultGuid, false);

			// Add the new ones
			Sites.AddReplicationSchedule(schedules);
        }

        /// <summary>
        /// This method replicates/validates now.
        /// </summary>            
        /// <param name="server">The server to replicate from.</param>        
        /// <param name="vaultguid">The vault to replicate.</param>
        /// <param name="validateOnly">True if only want to do validation.</param>
        /// <exception cref="CoreException"> if the input
        /// parameters are not valid.</exception>
        [ServiceAPI(TransactionReqs.Requires,
        DatabaseReqs.RequiresSystem,
        SystemPermission.ManageSite)]
        public void ReplicateNow(string server, Guid vaultguid, bool validateOnly)
        {
			// Input validation
			if(server == null || server.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Check vault site
			VaultSite site = Sites.GetVaultSite(server, vaultguid);
			if(site == null)
				throw new CoreException(CoreErrCodes.InvalidVaultSite);

			if(!site.Active)
				throw new CoreException(CoreErrCodes.VaultDisabled);

			// Connect to server and ReplicateNow
			Sites.ReplicateNow(server, vaultguid, validateOnly);
        }

        /// <summary>
        /// This method determines if the vault site
        /// has unreplicated non-iter resources.  That is,
        /// if there exist non-iter resources and they
        /// don't have the replica set.
        /// </summary>       
        /// <param name="server">The server to check.</param>       
        /// <param name="vaultguid">The vault to check.</param>
        /// <returns>true if there exist unreplicated resources.</returns>
        /// <exception cref="CoreException"> if a database error occurs.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone,
        DatabaseReqs.RequiresSystem, SystemPermission.ManageSite)]
        public bool PossessesUnreplicatedResources(string server, Guid vaultguid)
        {
			// Input validation
			if(server == null || server.Trim() == string.Empty)
			{
                throw new CoreException(CoreErrCodes.IllegalNullParam);
			}

			// Check vault site
			VaultSite site = Sites.GetVaultSite(server, vaultguid);
			if(site == null)
				throw new CoreException(CoreErrCodes.InvalidVaultSite);

			// An unmapped site cannot hold resources, so it reports none without opening its
			// database.
			if(site.RootPath == null)
				return false;

			bool exists = false;

			// For the given site, get all nonlocal resources that
			// do not have a replica set
			using(new AdhocTransaction(TransactionReqs.RequiresNone, site.DatabaseName))
			{
				exists = ResourceStore.HasItersOnlyFoundOnSite(server);
			}
			
			return exists;
        }

        /// <summary>
        /// This method gets a summary of the non local resources.
        /// </summary>        
        /// <param name="server">The server to check.</param>        
        /// <param name="vaultguid">The vault to check.</param>
        /// <returns>The summary of non local resources.</returns>
        /// <exception cref="CoreException"> if the parameters are not valid.</exception>
        [ServiceAPI(TransactionReqs.RequiresNone,
        DatabaseReqs.RequiresSystem, SystemPermission.ManageSite)]
        public ResourceSummary GetNonlocalResourceSummary
            (string server, Guid vaultguid)
        {
			// Input validation
			VaultSite site = Sites.GetVaultSite(server, vaultguid);
			if(site == null)
				throw new CoreException(CoreErrCodes.InvalidVaultSite);

			if(!site.Active)
				throw new CoreException(CoreErrCodes.VaultDisabled);

			ResourceSummary info;

			// Connect to server and GetNonLocalResourceSummary
			using(new AdhocTransaction(TransactionReqs.RequiresNone, site.DatabaseName))
			{
				info = ResourceInfoHandler.GetNonlocalResourceSummary(server);
			}
			
			return info;
        }
    }
}
