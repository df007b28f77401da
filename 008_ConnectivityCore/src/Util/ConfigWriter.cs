using System;
using System.IO;
using System.Configuration;
using System.Web.Configuration;
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.Util
{
    /// <summary>
    /// The ConfigWriter class derives
    /// from ConfigReader and augments it
    /// with write functionality.
    /// </summary>
    public class ConfigWriter :  ConfigReader, IDisposable
    {
        /// <summary>
        /// Constructs a new ConfigWriter
        /// object.
        /// </summary>
        public ConfigWriter() : base(ConfigReader.ConfigSource.Active)
        {
            string configname = GetConfigpath(ConfigReader.ConfigSource.Active);
            
            if ((File.GetAttributes(configname) & FileAttributes.ReadOnly) > 0)
            {
                throw new CoreException(CoreErrCodes.ReadOnlyFile, configname);
            }

            string configbackup = GetConfigpath(ConfigSource.Backup);
            if (!File.Exists(configbackup))
            {
                File.Copy(configname, configbackup);
            }
        }

        #region IDisposable Members

        /// <summary>
        /// The IDispose member.
        /// </summary>
        public void Dispose()
        {
            // save the configuration
            Configuration.Save();
        }

        #endregion
    }
}
