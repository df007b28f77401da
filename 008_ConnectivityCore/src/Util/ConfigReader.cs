using System.IO;
using System.Web.Configuration;
using System.Configuration;
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.Util
{
    /// <summary>
    /// The ConfigReader is a read only configuration
    /// provider.
    /// </summary>
    public class ConfigReader
    {
        /// <summary>
        /// The configuration used by ConfigReader.
        /// </summary>
        private Configuration m_configuration;

        /// <summary>
        /// The ConfigSource enumeration.
        /// </summary>
        public enum ConfigSource
        {
            /// <summary>
            /// Active, web.config file
            /// for runtime usage.
            /// </summary>
            Active,

            /// <summary>
            /// Backup, web.config.def file
            /// to restore configuration changes.
            /// </summary>
            Backup
        }

        /// <summary>
        /// Constructs a new ConfigReader.
        /// </summary>
        /// <param name="configsource"></param>
        public ConfigReader(ConfigSource configsource)
        {
            if (!ValidateConfigsource(configsource))
            {
                if (configsource == ConfigSource.Backup &&
                    ValidateConfigsource(ConfigSource.Active))
                {
                    configsource = ConfigSource.Active;
                }
                else
                {
                    throw new CoreException(CoreErrCodes.IllegalPath, GetConfigpath(configsource));
                }
            }

            string configname = GetConfigname(configsource);

            System.Web.Configuration.VirtualDirectoryMapping vdm =
                new System.Web.Configuration.VirtualDirectoryMapping(Utilities.FindWebServicesDirectory(), true, configname);
            System.Web.Configuration.WebConfigurationFileMap wcfm =
                new System.Web.Configuration.WebConfigurationFileMap();
            wcfm.VirtualDirectories.Add("/", vdm);
            m_configuration = System.Web.Configuration.WebConfigurationManager.OpenMappedWebConfiguration(wcfm, "/");
        }

        /// <summary>
        /// Returns the configuration file as a Configuration
        /// object.
        /// </summary>
        public Configuration Configuration
        {
            get { return m_configuration; }
        }

        /// <summary>
        /// Returns the config file name, based on the
        /// config source paramamter.
        /// </summary>
        /// <param name="configsource">The ConfigSource parameter,
        /// indicating which .config file to return.</param>
        private string GetConfigname(ConfigSource configsource)
        {
            string[] configsources = new string[] {"web.config", "web.config.def"};
            return configsources[(int)configsource];
        }

        /// <summary>
        /// Verifies a file path.
        /// </summary>
        /// <param name="configsource">The ConfigSource parameter,
        /// indicating which config file to retrieve..</param>
        /// <returns>bool</returns>
        internal bool ValidateConfigsource(ConfigSource configsource)
        {
            return File.Exists(GetConfigpath(configsource));
        }

        /// <summary>
        /// Returns the absolute physical path of a given
        /// .config file.
        /// </summary>
        /// <param name="configsource">The ConfigSource parameter,
        /// indicating which .config file to return.</param>
        /// <returns></returns>
        internal string GetConfigpath(ConfigSource configsource)
        {
            return Path.Combine(Utilities.FindWebServicesDirectory(), GetConfigname(configsource));
        }
    }
}
