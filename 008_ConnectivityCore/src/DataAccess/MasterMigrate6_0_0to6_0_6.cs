namespace Connectivity.Core.DataAccess
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using Connectivity.Core.Database;
    using Connectivity.Core.Objects;
    using Connectivity.Core.Util;
    using Microsoft.Win32;
    using System.IO;


    /// <summary>
    /// Routines to Migrate from Vault 6 to Vault 6 Update 5
    /// This is a Migration step to replace what would be a simple script
    /// due to permissions issues on hosted environments.
    /// </summary>
    internal class MasterMigrate6_0_0to6_0_6 : CodeMigrationOperation
    {
        /// <summary>
        /// The script runs first, so the stored procedures used below must already exist when those
        /// steps call them.
        /// </summary>
        private const string MIGRATE_SCRIPT = "MasterSchema_6.0.0_to_6.0.6.sql";
        private const string MIGRATE_SITE = "MIGRATEsite";
        private const string FILTER_CONFIG_OPTION = "DesignService.FilterConfig";
        private const string FILTER_CONFIG_DATE_OPTION = "DesignService.FilterConfigDate";
        private const string SET_BIG_KNOWLEDGE_OPTION_SPROC = "MIGRATE_SetBigKnowledgeOption";

        public MasterMigrate6_0_0to6_0_6(string databaseName) : base(databaseName)
        {
        }
       

        /// <summary>
        /// One hard-coded method that migrates us from Vault6, Master Schema version 6.0.0
        /// to the next.
        /// </summary>
        public override void Execute()
        {

            //always go to Master in this Migration
            ScriptMigrationOperation.ExecuteMigrationScript(MIGRATE_SCRIPT);

            //fixes for problems identified with filter
            MigrateSite();
            MigrateFilterConfig();

            // If on Sql Server 9 or later you also need VIEW ANY DEFINITION
            Version serverVersion = new Version(Transaction.ActiveTransactionContext.Connection.ServerVersion);
            // The Version parsing relies on ServerVersion being a dotted numeric string such as
            // "10.50.1600". Major 9 and above gets the extra grant.
            if (9 <= serverVersion.Major)
            {
                // The grant goes through its own Transaction scope against master as Admin.
                GrantSQLPermissions("VIEW ANY DEFINITION", DatabaseConfiguration.Instance().SystemUser);
            }

            // we are Migrating something above this level.  We need to destroy
            // our cached version on all the Sites
            KnowledgeMasters.DeleteDatabaseAccessors();            
        }



        
        private static void GrantSQLPermissions(string permisson, string user)
        {
            string sql;
            using (Transaction tx = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresMaster, DatabaseUser.Admin))
            {
                sql = "GRANT {0} TO {1}";
                // Only the user name is quoted. The permission text is inserted as-is, so it has
                // to be a constant.
                SqlAccess.ExecuteNonQuery(CommandType.Text, string.Format(sql, permisson, DataUtils.QuoteName(user)));
            }
        }



        /// <summary>
        /// Migrate the site table.  This is a temp fix.  Hopefully as a data fix we
        /// can move this to a SQL script.
        /// </summary>
        private static void MigrateSite()
        {
            WebserverSection ws = WebserverSection.Instance();
            // Create SQL Login
            KnowledgeMasters.CreateSQLLogin(DatabaseUser.Site);

            // Migrate site data
            SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(MIGRATE_SITE);
            // Parameter positions must match the procedure's declared order; the trailing comments
            // name the expected parameters.
            parameters[0].Value = Sites.GetSiteName();                     // @name
            parameters[1].Value = ws.port;                                 // @port
            parameters[2].Value = DatabaseConfiguration.Instance().SiteUser;    // @username
            // An empty string goes to @dateUpdated, so the procedure has to accept or convert it.
            parameters[3].Value = string.Empty;                             //@dateUpdated

            // running in master so use master.  
            SqlAccess.ExecuteNonQuery( CommandType.StoredProcedure, MIGRATE_SITE, parameters);
        }


        /// <summary>
        /// Incorrect Permissions and access on the Ident folder and files causes missing filter data
        /// Unfortunately Debug operations are file level so no help and such constrained cases
        /// can escape exception management up the stack.  
        /// The best way to get the Filterconfig out of the condition it's in is to read it right off
        /// the local Filehold and write it back out.   FilterConfle is 277KB as of 12/2012 so that's
        /// not much data to hold in memory.
        /// </summary>
        private static void MigrateFilterConfig()
        {
            string filterconfigFileName = "FilterConfig.xml";
            string filterconfigLocation = string.Empty;
            // Keys are tried newest first, so the most recent install that has the file wins. Keys
            // that do not exist yield null and are handled downstream.
            RegistryKey[] keys = new RegistryKey[] {
                Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\PLM\Autodesk Data Management Server 6.0\Common"),
                Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\PLM\Autodesk Data Management Server 5.1\Common"),
                Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\PLM\Autodesk Data Management Server 5.0\Common"),
                Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\PLM\V5.0\Autodesk Data Management Server 4.1\Common"),
                Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\PLM\V5.0\Autodesk Data Management Server 4\Common"),
                Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\Plm\V4.0\Common"),
                Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Autodesk\Plm\V3.0\Common")
            };

            foreach (RegistryKey key in keys)
            {
                // A null key or empty InstallLocation falls back to the bare file name, which
                // resolves against the process working directory.
                filterconfigLocation = GetFilterConfigLocation(filterconfigFileName, key);

                if (File.Exists(filterconfigLocation))
                {
                    string filterconfig;
                    using (StreamReader sr = new StreamReader(filterconfigLocation))
                    {
                        filterconfig = sr.ReadToEnd();
                    }
                    
                    // The big-option procedure is used here because the file contents can be
                    // large; the date goes through the ordinary option setter.
                    SqlParameter[] parameters = SqlParameterCache.GetSpParameterSet(SET_BIG_KNOWLEDGE_OPTION_SPROC);
                    parameters[0].Value = FILTER_CONFIG_OPTION;                     // @optionName
                    parameters[1].Value = filterconfig;                             // @optionValue
                    SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, SET_BIG_KNOWLEDGE_OPTION_SPROC, parameters);

                    // The timestamp is written with the current culture's format, so how it is
                    // parsed later depends on that culture.
                    LegacyVersions.SetOptionValue(FILTER_CONFIG_DATE_OPTION,
                        System.DateTime.Now.ToUniversalTime().ToString());

                    // first find is good
                    break;
                }
            }
        }
       
        private static string GetFilterConfigLocation(string indexFileName, RegistryKey regKey)
        {
            string installfolder = string.Empty;
            if (regKey != null)
            {
                installfolder = (string)regKey.GetValue("InstallLocation");
            }

            if (installfolder != null && installfolder.Length > 0)
            {   
                installfolder = Path.Combine(installfolder, (@"server\web\services"));
                installfolder = Path.Combine(installfolder, indexFileName);
            }
            else
            {
                installfolder = indexFileName;
            }

            return installfolder;
        }
    
    }
}
