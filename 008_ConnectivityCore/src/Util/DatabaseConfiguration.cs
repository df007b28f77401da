/*
 * Maps the connectivity.core/database configuration section onto typed elements for credentials,
 * the system database, file and script folders, timeouts, fragmentation thresholds and
 * remote-server settings. DatabaseConfiguration wraps that section and, in its constructor, works
 * out the runtime server name and site user from it. A shared instance is created on the first
 * call to Instance and reused until Refresh discards it. GetDatabaseConnectionString turns a
 * server string in the configured style into a MariaDB connection string, using MySqlConnector and
 * the configured connection timeout.
 */
using System;
using System.Configuration;
using System.Data.SqlClient;
using System.Security.Cryptography;

namespace Connectivity.Core.Util
{
    /// <summary>
    /// The generic element holds one attribute named value. The server, file store and script store
    /// settings all use it with string.
    /// </summary>
    public class ValueElement<TType> : ConfigurationElement
    {
        [ConfigurationProperty(valueProperty)]
        public TType Value
        {
            get { return (TType)this[valueProperty]; }
            set { this[valueProperty] = value; }
        }

        private const string valueProperty = "value";
    }

    /// <summary>
    /// User and password attributes both default to an empty string when they are left out.
    /// </summary>
    public class Security : ConfigurationElement
    {
        [ConfigurationProperty(userProperty, DefaultValue = "")]
        public string User
        {
            get { return (string)this[userProperty]; }
            set { this[userProperty] = value; }
        }

        [ConfigurationProperty(passwordProperty, DefaultValue = "")]
        public string Password
        {
            get { return (string)this[passwordProperty]; }
            set { this[passwordProperty] = value; }
        }

        private const string userProperty = "user";
        private const string passwordProperty = "password";
    }

    /// <summary>
    /// Adds generateUser; when it is true, the DatabaseConfiguration constructor replaces the
    /// configured site user with one derived from the machine name.
    /// </summary>
    public class SiteSecurity : Security
    {
        [ConfigurationProperty(generateuserProperty, DefaultValue = false)]
        public bool GenerateUser
        {
            get { return (bool)this[generateuserProperty]; }
            set { this[generateuserProperty] = value; }
        }


        private const string generateuserProperty = "generateUser";
    }

    /// <summary>
    /// Plain integers whose units are set by the code that reads them. Connection is later cast to
    /// uint and used as the MySqlConnector connection timeout.
    /// </summary>
    public class Timeouts : ConfigurationElement
    {
        [ConfigurationProperty(connectionProperty, DefaultValue = 15)]
        public int Connection
        {
            get { return (int)this[connectionProperty]; }
            set { this[connectionProperty] = value; }
        }

        [ConfigurationProperty(defaultCommandProperty, DefaultValue = 100)]
        public int DefaultCommand
        {
            get { return (int)this[defaultCommandProperty]; }
            set { this[defaultCommandProperty] = value; }
        }

        [ConfigurationProperty(longCommandProperty, DefaultValue = 1800)]
        public int LongCommand
        {
            get { return (int)this[longCommandProperty]; }
            set { this[longCommandProperty] = value; }
        }

        private const string connectionProperty = "connection";
        private const string defaultCommandProperty = "defaultCommand";
        private const string longCommandProperty = "longCommand";
    }

    /// <summary>
    /// Defaults of 25, 40 and 10 are used when the attributes are absent.
    /// </summary>
    public class FragmentationCriteria : ConfigurationElement
    {
        [ConfigurationProperty(minPageCountProperty, DefaultValue = 25)]
        public int MinPageCount
        {
            get { return (int)this[minPageCountProperty]; }
            set { this[minPageCountProperty] = value; }
        }

        [ConfigurationProperty(minScanDensityProperty, DefaultValue = 40)]
        public int MinScanDensity
        {
            get { return (int)this[minScanDensityProperty]; }
            set { this[minScanDensityProperty] = value; }
        }

        [ConfigurationProperty(maxLogicalFragProperty, DefaultValue = 10)]
        public int MaxLogicalFrag
        {
            get { return (int)this[maxLogicalFragProperty]; }
            set { this[maxLogicalFragProperty] = value; }
        }

        private const string minPageCountProperty = "minPageCount";
        private const string minScanDensityProperty = "minScanDensity";
        private const string maxLogicalFragProperty = "maxLogicalFrag";
    }

    /// <summary>
    /// The name is stored under the attribute value, like ValueElement, and has a fixed default;
    /// the collation defaults to empty.
    /// </summary>
    public class SystemDatabase: ConfigurationElement
    {        
        [ConfigurationProperty(valueProperty, DefaultValue="KnowledgeVaultMaster")]
        public string Name
        {
            get { return (string)this[valueProperty]; }
            set { this[valueProperty] = value; }
        }

        [ConfigurationProperty(defaultCollationProperty, DefaultValue = "")]
        public string DefaultCollation
        {
            get { return (string)this[defaultCollationProperty]; }
            set { this[defaultCollationProperty] = value; }
        }

        private const string valueProperty = "value";
        private const string defaultCollationProperty = "defaultCollation";
    }

    /// <summary>
    /// Off by default, with protocol defaulting to tcp; the DatabaseConfiguration constructor
    /// prefixes the server name with the protocol only when the element is enabled and the protocol
    /// is not empty.
    /// </summary>
    public class RemoteServer: ConfigurationElement
    {
        [ConfigurationProperty(enabledProperty, DefaultValue = false)]
        public bool Enabled
        {
            get { return (bool)this[enabledProperty]; }
            set { this[enabledProperty] = value; }
        }

        [ConfigurationProperty(protocolProperty, DefaultValue = "tcp")]
        public string Protocol
        {
            get { return (string)this[protocolProperty]; }
            set { this[protocolProperty] = value; }
        }

        [ConfigurationProperty(transferLocationProperty, DefaultValue="")]
        public string TransferLocation
        {
            get { return (string)this[transferLocationProperty]; }
            set { this[transferLocationProperty] = value; }
        }

        private const string enabledProperty = "enabled";
        private const string protocolProperty = "protocol";
        private const string transferLocationProperty = "transferLocation";
    }
    

    /// <summary>
    /// Every child element is read-only here and is produced by the configuration system from the
    /// matching XML element name below.
    /// </summary>
    public class DatabaseSection : ConfigurationSection
    {
        [ConfigurationProperty(systemSecurityProperty)]
        public Security SystemSecurity
        {
            get { return (Security)this[systemSecurityProperty]; }
        }

        [ConfigurationProperty(siteSecurityProperty)]
        public SiteSecurity SiteSecurity
        {
            get { return (SiteSecurity)this[siteSecurityProperty]; }
        }

        [ConfigurationProperty(systemDatabaseProperty)]
        public SystemDatabase SystemDatabase
        {
            get { return (SystemDatabase)this[systemDatabaseProperty]; }
        }

        [ConfigurationProperty(systemFileStoreProperty)]
        public ValueElement<string> FileStore
        {
            get { return (ValueElement<string>)this[systemFileStoreProperty]; }
        }

        [ConfigurationProperty(systemScriptsProperty)]
        public ValueElement<string> ScriptStore
        {
            get { return (ValueElement<string>)this[systemScriptsProperty]; }
        }        
        
        [ConfigurationProperty(serverProperty)]
        public ValueElement<string> Server
        {
            get { return (ValueElement<string>)this[serverProperty]; }
        }

        [ConfigurationProperty(timeoutsProperty)]
        public Timeouts Timeouts
        {
            get { return (Timeouts)this[timeoutsProperty]; }
        }

        [ConfigurationProperty(fragmentationCriteriaProperty)]
        public FragmentationCriteria FragmentationCriteria
        {
            get { return (FragmentationCriteria)this[fragmentationCriteriaProperty]; }
        }
        
        [ConfigurationProperty(remoteServerProperty)]
        public RemoteServer RemoteServer
        {
            get { return (RemoteServer)this[remoteServerProperty]; }
        }
        
        private const string systemSecurityProperty = "systemSecurity"; 
        private const string siteSecurityProperty = "siteSecurity";
        private const string systemDatabaseProperty = "systemDatabase";
        private const string systemFileStoreProperty = "systemFileStore";
        private const string systemScriptsProperty = "systemScripts";
        private const string serverProperty = "server";
        private const string timeoutsProperty = "timeouts";
        private const string fragmentationCriteriaProperty = "fragmentationCriteria";
        private const string remoteServerProperty = "remoteServer";
    }


    public class DatabaseConfiguration
    {
        /// <summary>
        /// m_database must be assigned first, because the RemoteServer property used further down
        /// reads through it.
        /// </summary>
        public DatabaseConfiguration(DatabaseSection database)
        {
            m_database = database;
            m_runtimeDatabaseserver = m_database.Server.Value;
            m_runtimeSiteuser = m_database.SiteSecurity.User;
            const string s_localhostprefix = ".\\";

            // A server of .\SQLEXPRESS on a machine named HOST1 becomes HOST1\SQLEXPRESS. This
            // check has to run before the protocol prefix is added, or the value would no longer
            // start with .\.
            if (m_runtimeDatabaseserver.StartsWith(s_localhostprefix))
            {
                m_runtimeDatabaseserver = string.Format("{0}\\{1}",
                    System.Environment.MachineName,
                    m_runtimeDatabaseserver.Remove(0, s_localhostprefix.Length));
            }

            // Continuing the example, enabled with protocol tcp gives tcp:HOST1\SQLEXPRESS.
            if (RemoteServer.Enabled && RemoteServer.Protocol.Length > 0)
            {
                m_runtimeDatabaseserver = string.Format("{0}:{1}",
                    RemoteServer.Protocol,
                    m_runtimeDatabaseserver);
            }

            // The generated name overrides any configured user, but SitePassword is still read
            // from configuration.
            if (m_database.SiteSecurity.GenerateUser)
            {
                m_runtimeSiteuser = string.Format("ADMS-{0}",
                    System.Environment.MachineName);
            }
        }

        public SystemDatabase SystemDatabase
        {
            get { return m_database.SystemDatabase; }
        }

        public string SystemUser
        {
            get { return m_database.SystemSecurity.User; }
        }

        public string SystemPassword
        {
            get { return m_database.SystemSecurity.Password; }
        }

        public string SystemDatabaseServer
        {
            get { return m_runtimeDatabaseserver; }
        }

        public string SiteUser
        {
            get { return m_runtimeSiteuser; }
        }

        public string SitePassword
        {
            get { return m_database.SiteSecurity.Password; }
        }

        public string SystemFileStore
        {
            get { return m_database.FileStore.Value; }
        }

        public string SystemScriptsStore
        {
            get { return m_database.ScriptStore.Value; }
        }

        /// <summary>
        /// Always the Migration subfolder of the script store, built with Path.Combine.
        /// </summary>
        public string SystemMigrateScriptsStore
        {
            get { return System.IO.Path.Combine(SystemScriptsStore, "Migration"); }
        }
        
        public Timeouts Timeouts
        {
            get { return m_database.Timeouts; }
        }

        public FragmentationCriteria FragmentationCriteria
        {
            get { return m_database.FragmentationCriteria; }
        }

        public RemoteServer RemoteServer
        {
            get { return m_database.RemoteServer; }
        }

        /// <summary>
        /// Rereads the section only when no instance is cached. If the section is of another type,
        /// the as cast passes null and the constructor throws.
        /// </summary>
        public static DatabaseConfiguration Instance()
        {
            if (m_instance == null)
            {
                m_instance = new DatabaseConfiguration(ConfigServiceUtil.GetConfiguration("connectivity.core/database") as DatabaseSection);
            }

            return m_instance;
        }

        /// <summary>
        /// Only clears the cache; the next Instance call rebuilds the configuration and applies the
        /// constructor's rules again.
        /// </summary>
        public static void Refresh()
        {
            m_instance = null;
        }

        public string GetDatabaseConnectionString(string server, string database, string user, string password)
        {
            // The database server is MariaDB: "host", "host,port" or "host:port", with an optional
            // protocol prefix ("tcp:") and an instance name ("host\\instance") that MariaDB has no use for.
            string host = server == null ? string.Empty : server.Trim();
            // The port used when the server string names none.
            uint port = 3306;
            // Strips a protocol prefix such as tcp:, which is the form the constructor adds;
            // matching ignores case.
            System.Text.RegularExpressions.Match prefix = System.Text.RegularExpressions.Regex.Match(host, @"^(tcp|np|lpc|admin):", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            if (prefix.Success)
                host = host.Substring(prefix.Length);
            // The last comma or colon is taken as the port separator, so tcp:HOST1\SQLEXPRESS,3307
            // gives port 3307 once the prefix is gone. Text after it that is not a number makes
            // uint.Parse throw.
            int portSeparator = host.LastIndexOfAny(new char[] { ',', ':' });
            if (portSeparator >= 0)
            {
                port = uint.Parse(host.Substring(portSeparator + 1).Trim());
                host = host.Substring(0, portSeparator);
            }
            // The instance name is dropped after the port is removed; HOST1\SQLEXPRESS becomes
            // HOST1.
            int instanceSeparator = host.IndexOf('\\');
            if (instanceSeparator >= 0)
                host = host.Substring(0, instanceSeparator);

            // AllowUserVariables lets SQL use @ variables, IgnoreCommandTransaction stops
            // MySqlConnector requiring each command's Transaction to match the connection's active
            // one, and ConvertZeroDateTime reads zero dates as DateTime.MinValue instead of
            // throwing.
            var connectionBuilder = new MySqlConnector.MySqlConnectionStringBuilder
            {
                Server = host,
                Port = port,
                Database = database,
                UserID = user,
                Password = password,
                ConnectionTimeout = (uint)Timeouts.Connection,
                AllowUserVariables = true,
                IgnoreCommandTransaction = true,
                ConvertZeroDateTime = true
            };

            return connectionBuilder.ConnectionString;
        }

        private DatabaseSection m_database;
        private string m_runtimeSiteuser;
        private string m_runtimeDatabaseserver;

        /// <summary>
        /// Shared across all callers; it is set by Instance and cleared by Refresh.
        /// </summary>
        private static DatabaseConfiguration m_instance = null;
    }
}
