/*
 * Upgrades a vault database by running SQL migration scripts by name, interleaved with code steps.
 * Migrate4_0_3to5_0_0 runs the 4.0.3-to-5.0.0 schema script, then a fixed sequence: the
 * 4.5.0-to-4.5.1 script, an intrinsic Document property definition, file sizes read from the file
 * store, one local option, and a cleanup script last. Migrate6_0_0to6_0_6 runs its script, then
 * moves the legacy content-indexing options into the vault's full content info and deletes them.
 * Both are built with a database name passed to CodeMigrationOperation. Their stored-procedure
 * calls fill parameter arrays from SqlParameterCache by position.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Reflection;
using System.Resources;

using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// Migrates 4.0.3 vaults to the 5.0.0 schema and then applies the 4.5.0 to 4.5.1 changes.
    /// 
    /// AddPropertyDefIntrinsic
    /// Adds the FileHidden property of Document.
    /// 
    /// UpdateFileSizes
    /// This procedure updates the file versions with filesizes from the file system.
    /// </summary>
    [TransactableOperation(true)]
    public class Migrate4_0_3to5_0_0 : CodeMigrationOperation
    {
        #region Constants
        private const string DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION = "DWF Publish Preserve Folder Hierarchy";
        private const int DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION_ID = 4103;
        private const string ADD_PROPERTY_DEF_INTRINSIC_SP = "migrate_AddPropertyDefIntrinsic";
        private const string GET_FILES_WITHOUT_FILESIZE_SP = "migrate_GetFilesWithoutFileSize";
        private const string UPDATE_FILESIZE_SP = "migrate_UpdateFileSize";
        /// <summary>
        /// The two 4.5.0-to-4.5.1 scripts bracket the code steps in Migrate4_5_0to4_5_1: the first
        /// runs before those steps and the cleanup script after them.
        /// </summary>
        private const string MIGRATE_4_5_0_TO_4_5_1 = "_Migrate4.5.0to4.5.1.sql";
        private const string MIGRATE_4_5_0_TO_4_5_1_CLEANUP = "_Migrate4.5.0to4.5.1-cleanup.sql";
        private const string SET_LOCAL_OPTION_SP = "migrate_SetLocalOption";
        private const string SCHEMA_4_TO_5 = "Schema_4.0.3_to_5.0.0.sql";
        #endregion Constants

        #region Methods
        public Migrate4_0_3to5_0_0(string databasename) : base(databasename) { }

        /// <summary>
        /// The schema script runs before the 4.5.0-to-4.5.1 steps, so if it throws, none of the
        /// later steps run.
        /// </summary>
        public override void Execute()
        {
            ScriptMigrationOperation.ExecuteMigrationScript(SCHEMA_4_TO_5);
            this.Migrate4_5_0to4_5_1();
        }

        /// <summary>
        /// The cleanup script is last, so it runs only after UpdateFileSizes has finished writing
        /// sizes. An exception in any step stops the remaining ones, including the cleanup.
        /// </summary>
        private void Migrate4_5_0to4_5_1()
		{
            ScriptMigrationOperation.ExecuteMigrationScript(MIGRATE_4_5_0_TO_4_5_1);
            // This is hack! Sets classid of FILE to 27 (88 previously)
            InitializeDocumentPropertyDefs();
            // add file size
			UpdateFileSizes();
			// add local setting
			UpdateLocalOptions(this.DbName);
			// No longer need file size information;
            ScriptMigrationOperation.ExecuteMigrationScript(MIGRATE_4_5_0_TO_4_5_1_CLEANUP);
		}

		/// <summary>
		/// Writes the DWF folder-hierarchy option with the fixed string value "FALSE" through
		/// SetLocalOption, using the id and name from the class constants.
		/// </summary>
		private void UpdateLocalOptions(string vaultName)
		{	
			SetLocalOption(DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION_ID, 
				DWF_PUBLISH_PRESERVE_FOLDER_HIERARCHY_LOCAL_OPTION, 
				"FALSE");
		}

        /// <summary>
        /// Loads the Connectivity.Document assembly by name to read the localized friendly name for
        /// FileHidden from its resources, then registers the property definition. Assembly.Load
        /// throws if that assembly cannot be found. ResourceManager.GetString returns null for a
        /// missing key, and that null is then passed on as the friendly name.
        /// </summary>
        private void InitializeDocumentPropertyDefs()
        {
            string baseName = "Connectivity.Document.DataAccess.PropertyFriendlyNameResources";
            string searchForAssemblyName = "Connectivity.Document";
            Assembly documentAssembly = System.Reflection.Assembly.Load(searchForAssemblyName);
            ResourceManager rm = new ResourceManager(baseName, documentAssembly);
            Guid PropSetDocument = new Guid("4B42BE8A-137A-401C-B9B2-2EAF8619224A");

            // Arguments map positionally: entity class 27, property definition -44, property 4,
            // the Document property set, the friendly name, column name "FileHidden" and SQL type
            // "bit".
            AddPropertyDefIntrinsic(27, -44, 4, PropSetDocument, rm.GetString("FileHidden"), "FileHidden", "bit");
        }

        /// <summary>
        /// Fills the cached parameter set of migrate_AddPropertyDefIntrinsic by index, so the
        /// argument order must match the procedure's parameter order. The property set guid is sent
        /// in its string form.
        /// </summary>
        private void AddPropertyDefIntrinsic(long entityClassID, long propertyDefID, long propertyID, Guid propertySetID,
                                            string friendlyName, string documentColumnName, string dataType)
        {
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(ADD_PROPERTY_DEF_INTRINSIC_SP);
            parms[0].Value = entityClassID;
            parms[1].Value = propertyDefID;
            parms[2].Value = propertyID;
            parms[3].Value = propertySetID.ToString();
            parms[4].Value = friendlyName;
            parms[5].Value = documentColumnName;
            parms[6].Value = dataType;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_PROPERTY_DEF_INTRINSIC_SP, parms);
        }

        /// <summary>
        /// Runs in two phases. It first reads every file version lacking a size into a list and
        /// closes the reader. Only then does it issue one update per file, so no update command
        /// runs while the reader is still open.
        /// </summary>
        private void UpdateFileSizes()
        {
            ArrayList files = new ArrayList();
            DbDataReader dr = null;
            try
            {
				dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_FILES_WITHOUT_FILESIZE_SP);

                while (dr.Read())
                {
                    long resourceId = dr.GetInt64(0);
                    long versionId = dr.GetInt64(1);
                    int version = dr.GetInt32(2);
                    string fileName = dr.GetSqlString(3).ToString();
                    // Only the extension is kept from the stored file name, with its leading dot,
                    // or empty if there is none. GetAbsoluteResourcePath builds the on-disk name
                    // from the ids, version and extension.
                    files.Add(new Resource(resourceId, versionId, version, System.IO.Path.GetExtension(fileName)));
                }
            }
            finally
            {
                // Closes the reader even when a read or column conversion throws; the exception
                // still propagates out of the method.
                if (dr != null && !dr.IsClosed)
                {
                    dr.Close();
                }
            }

            foreach (Resource resource in files)
            {
                string fsPath;
                try
                {
                    // Any failure resolving the path, such as the CoreException for a bad relative
                    // path, skips this file rather than stopping the migration.
                    fsPath = ResourceStore.GetAbsoluteResourcePath(SystemPrincipal.CurrentPrincipal.KnowledgeVault, resource);
                }
                catch
                {
                    continue;
                }
                // Files absent from the store are skipped too, so their versions get no size
                // written.
                if (System.IO.File.Exists(fsPath))
                {
                    System.IO.FileInfo fileInfo = new System.IO.FileInfo(fsPath);
                    long fileSize = fileInfo.Length;

                    // Parameters by position: the file version id, then the byte length taken from
                    // FileInfo.
                    SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(UPDATE_FILESIZE_SP);
                    parms[0].Value = resource.VersionId;
                    parms[1].Value = fileSize;

                    SqlAccess.ExecuteNonQuery(
                            CommandType.StoredProcedure,
                            UPDATE_FILESIZE_SP,
                            parms);
                }
            }
        }

        /// <summary>
        /// Sets the value of a local option.
        /// </summary>
        private void SetLocalOption(long id, string optionName, string optionValue)
        {
            // Parameters by position are option id, option name and option value, matching the
            // parameter order of migrate_SetLocalOption in the cache.
            SqlParameter[] parms = SqlParameterCache.GetSpParameterSet(SET_LOCAL_OPTION_SP);
            parms[0].Value = id;
            parms[1].Value = optionName;
            parms[2].Value = optionValue;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_LOCAL_OPTION_SP, parms);
        }
	#endregion Methods
    }

	/// <summary>
    /// Migrate6_0_0to6_0_6 moves the legacy Vault content index settings into the global full content info
	/// and deletes the legacy settings. This is not transactable.
	/// </summary>
    internal class Migrate6_0_0to6_0_6 : CodeMigrationOperation
    {
        #region Constants
        private const string MIGRATEVAULT_SCRIPT = "CoreVault_6.0.0_to_6.0.6.sql";
        private const string MIGRATE_ADDITERSITE_SP = "MIGRATEAllIterations";
        #endregion Constants

        #region Methods

        public Migrate6_0_0to6_0_6(string databaseName) : base(databaseName) { }

        /// <summary>
        /// The 6.0.6 script runs before the option data is migrated, so a script failure leaves the
        /// legacy options untouched.
        /// </summary>
        public override void Execute()
        {
            ScriptMigrationOperation.ExecuteMigrationScript(MIGRATEVAULT_SCRIPT);
            MigrateKnowledgeOptionData();
        }

        /// <summary>
        /// Reads both legacy indexing options. Only when the catalog option is non-empty does it
        /// write a FullContentInfo for the current principal's vault. In every case it then deletes
        /// both legacy options.
        /// </summary>
        private void MigrateKnowledgeOptionData()
        {
			string catalogName = LegacyVersions.GetOptionValue("Content Indexing Service Catalog");
			string isEnabled = LegacyVersions.GetOptionValue("Content Indexing Service");
			if (catalogName != null && catalogName.Length > 0)
			{
				KnowledgeVault vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
				using (SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin())
				{
					// The value may have already been munged by the security
					// and indexing system. We need to generate proper name here.
					IndexingService admin = new IndexingService();
					// The stored catalog value only decides whether to migrate. The name actually
					// written is regenerated from the vault's database name while impersonating
					// the Windows admin.
					catalogName = admin.GenerateCatalogName(vault.DatabaseName);
				}
				FullContentInfo fullContentInfo = new FullContentInfo();
				fullContentInfo.CatalogName = catalogName;
				// Enabled is false when the option is missing. Otherwise the value is upper-cased
				// and parsed, so "true" gives true. A value such as "yes" makes Boolean.Parse
				// throw FormatException before anything is saved or deleted.
				fullContentInfo.Enabled = (isEnabled != null && Boolean.Parse(isEnabled.ToUpper()));
				// Since we need to pay attention to the fullcontent data, we need to
				// do the following under the real user...
				using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.System))
				{
					// The write runs inside a Transaction created with no transaction requirement,
					// the system database and the System database user, and that Transaction is
					// disposed right after the call.
					KnowledgeVaults.SetFullContentInfo(vault, fullContentInfo);
				}
			}
			// We MUST discard these since indexing service uses the SYSTEM username
			// but 6.1.x uses a username specific to the name of the vault.
			LegacyVersions.DeleteOptionValue("Content Indexing Service Catalog");
			LegacyVersions.DeleteOptionValue("Content Indexing Service");
        }

        #endregion Methods
    }
}
