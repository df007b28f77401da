/*
 * Translates between named web.config sections and the flat settings objects passed around the
 * product. Getters read from a ConfigReader and build a new object from section fields. Setters
 * take a ConfigWriter and assign onto the section objects it holds; these changes reach disk only
 * when the writer's Configuration is saved, as ConfigWriter.Dispose does. GetConfiguration is the
 * general lookup used by singletons such as ServiceConfiguration: it tries the running
 * application's configuration first, otherwise reads the Active web.config directly, and builds a
 * legacy handler's result from raw XML through LoadSectionHandler.
 */
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using System;
using System.Configuration;
using System.Xml;
using System.Web.Configuration;
using System.Security.Principal;
using System.Security.Permissions;

namespace Connectivity.Core.Util
{
    #region ConfigServiceUtil 1.1

    /// <summary>
    /// The ConfigServiceUtil class provides
    /// configuration settings for the Connectivity 
    /// product.
    /// </summary>
    public class ConfigServiceUtil
    {
        /// <summary>
        /// These are the paths passed to Configuration.GetSection. Each result is cast to a fixed
        /// section class, so a path must name a section declared with the matching type or the cast
        /// yields null.
        /// </summary>
        private const string identitySection     = "system.web/identity";
        private const string httpruntimeSection  = "system.web/httpRuntime";
        private const string emailSection        = "connectivity.core/email/settings";
        private const string webserverSection    = "connectivity.web/server";
        private const string optionsSection      = "connectivity.core/serveroptions";
        private const string databaseSection     = "connectivity.core/database";

        #region GetConfiguration, SetConfiguration 1.0

        /// <summary>
        /// Gets the web.config configuration.
        /// </summary>
        /// <param name="sectionname">The configuration section name.</param>
        /// <returns>Section or IConfigurationSectionHandler</returns>
        public static object GetConfiguration(string sectionname)
        {
            // The application's own configuration is tried first. Only when it lacks the section
            // is a ConfigReader opened, and that constructor throws CoreException with IllegalPath
            // if web.config is not found.
            object value = ConfigurationManager.GetSection(sectionname);
            if (value == null)
            {
                value = new ConfigReader(ConfigReader.ConfigSource.Active).Configuration.GetSection(sectionname);
                // A DefaultSection holds only raw XML and a declared type name, so it is turned
                // into a handler result. Any other section object, or null, is returned unchanged.
                if (value is DefaultSection)
                {
                    return LoadSectionHandler(value as DefaultSection);
                }
            }
            return value;
        }

        #endregion

        #region ImpersonatingUser 1.0

        /// <summary>
        /// Returns the impersonating user's settings.
        /// </summary>
        /// <returns>ImpersonatingUser</returns>
        public static ImpersonatingUser GetImpersonatingUser()
        {
            // Each call opens a new reader on the Active web.config rather than reusing one.
            return GetImpersonatingUser(new ConfigReader(ConfigReader.ConfigSource.Active));
        }

        /// <summary>
        /// Returns the impersonating user's settings, 
        /// from a given ConfigReader.
        /// </summary>
        /// <param name="reader">The ConfigReader parameter.</param>
        /// <returns>ImpersonatingUser</returns>
        public static ImpersonatingUser GetImpersonatingUser(ConfigReader reader)
        {
            IdentitySection identity = reader.Configuration.GetSection(identitySection) as IdentitySection;
            // Null signals no impersonation. It is returned when the identity section is absent,
            // impersonation is off, or the user name is empty.
            if (identity == null || 
                !identity.Impersonate ||
                identity.UserName == String.Empty)
            {
                return null;
            }

            return new ImpersonatingUser(identity.UserName, identity.Password);
        }

        /// <summary>
        /// Updates the impersonating user's settings.
        /// </summary>
        /// <param name="writer">The ConfigWriter object.</param>
        /// <param name="impersonator">The impersonating user's settings.</param>
        public static void SetImpersonatingUser(ConfigWriter writer, ImpersonatingUser impersonator)
        {
            IdentitySection identity = writer.Configuration.GetSection(identitySection) as IdentitySection;
            // Setting a user always switches impersonation on; the change stays in memory until
            // the writer saves.
            identity.Impersonate = true;
            identity.UserName = impersonator.UserName;
            identity.Password = impersonator.Password;

        }

        #endregion

        #region ConnectionParameter 1.0

        /// <summary>
        /// Returns the ConnectionParameter settings using
        /// a ConfigReader.
        /// </summary>
        /// <param name="reader">The ConfigReader.</param>
        /// <returns>ConnectionParameter</returns>
        public static ConnectionParameter GetConnectionParameter(ConfigReader reader)
        {
            HttpRuntimeSection httpruntime = reader.Configuration.GetSection(httpruntimeSection) as HttpRuntimeSection;
            // The httpRuntime execution timeout is handed over as read, and SetConnectionParameter
            // converts back through GetExecutionTimeoutSpan.
            return new ConnectionParameter(httpruntime.ExecutionTimeout);
        }

        /// <summary>
        /// Sets the ConnectionParameter settings using
        /// a ConfigWriter.
        /// </summary>
        /// <param name="writer">The ConfigWriter.</param>
        /// <param name="param">The ConnectionParameter.</param>
        public static void SetConnectionParameter(ConfigWriter writer, ConnectionParameter param)
        {
            HttpRuntimeSection httpruntime = writer.Configuration.GetSection(httpruntimeSection) as HttpRuntimeSection;
            httpruntime.ExecutionTimeout = param.GetExecutionTimeoutSpan();
        }

        #endregion

        #region EmailConfiguration 1.0

        /// <summary>
        /// Returns the email configuration object using the 
        /// ConfigReader as the data source.
        /// </summary>
        /// <param name="reader">The ConfigReader.</param>
        /// <returns>EmailConfiguration</returns>
        public static EmailConfiguration GetEmailConfiguration(ConfigReader reader)
        {
            Connectivity.Core.Util.EmailSection email = 
                reader.Configuration.GetSection(emailSection) as Connectivity.Core.Util.EmailSection;
            WebserverSection webserver =
                reader.Configuration.GetSection(webserverSection) as WebserverSection;

            // Values come from two sections: the sender and SMTP settings from the email section,
            // and EnableSSL from the web server section's sslRequired flag.
            return new EmailConfiguration()
            {
                EmailFrom = email.fromAddress,
                SmtpServerName = email.smtpserver.name,
                SmtpServerPort = email.smtpserver.port,
                SmtpUsername = email.smtpserver.authenticate.username,
                SmtpPassword = email.smtpserver.authenticate.password,
                EnableEmailNotification = email.enabled,
                EnableSmtpAuthentication = email.smtpserver.authenticate.enabled,
                EnableSSL = webserver.sslRequired
            };
        }

        /// <summary>
        /// Sets the email configuration using the ConfigWriter as the
        /// configuration target.
        /// </summary>
        /// <param name="writer">The ConfigWriter.</param>
        /// <param name="emailconfig">The EmailConfiguration.</param>
        public static void SetEmailConfiguration(ConfigWriter writer, EmailConfiguration emailconfig)
        {
            Connectivity.Core.Util.EmailSection email =
                writer.Configuration.GetSection(emailSection) as Connectivity.Core.Util.EmailSection;
            WebserverSection webserver =
                writer.Configuration.GetSection(webserverSection) as WebserverSection;

            // Each field is assigned onto the section objects the writer holds, so nothing is
            // written until the writer's Configuration is saved.
            email.fromAddress = emailconfig.EmailFrom;
            email.smtpserver.name = emailconfig.SmtpServerName;
            email.smtpserver.port = emailconfig.SmtpServerPort;
            email.smtpserver.authenticate.username = emailconfig.SmtpUsername;
            email.smtpserver.authenticate.password = emailconfig.SmtpPassword;
            email.enabled = emailconfig.EnableEmailNotification;
            email.smtpserver.authenticate.enabled = emailconfig.EnableSmtpAuthentication;
            // EnableSSL is stored in the web server section, so changing it through the email
            // settings also changes that server-wide flag.
            webserver.sslRequired = emailconfig.EnableSSL;
        }

        #endregion

        #region RemoteDatabase 1.1

        /// <summary>
        /// Copies the three remote-server values of the database section into a new RemoteDatabase.
        /// </summary>
        public static RemoteDatabase GetRemoteDatabaseConfiguration(ConfigReader reader)
        {
            DatabaseSection dbConfig =
                reader.Configuration.GetSection(databaseSection) as DatabaseSection;

            return new RemoteDatabase()
            {
                Enabled = dbConfig.RemoteServer.Enabled,
                Protocol = dbConfig.RemoteServer.Protocol,
                TransferLocation = dbConfig.RemoteServer.TransferLocation
            };
        }

        /// <summary>
        /// Writes those same three values back onto the writer's database section in place.
        /// </summary>
        public static void SetRemoteDatabaseConfiguration(ConfigWriter writer, RemoteDatabase remoteServer)
        {
            DatabaseSection dbConfig =
                writer.Configuration.GetSection(databaseSection) as DatabaseSection;

            dbConfig.RemoteServer.Enabled = remoteServer.Enabled;
            dbConfig.RemoteServer.Protocol = remoteServer.Protocol;
            dbConfig.RemoteServer.TransferLocation = remoteServer.TransferLocation;
        }

        #endregion

        /// <summary>
        /// Rebuilds a legacy IConfigurationSectionHandler result from a DefaultSection by parsing
        /// its raw XML, resolving the declared type, instantiating it and letting it build its
        /// object.
        /// </summary>
        private static object LoadSectionHandler(DefaultSection section)
        {
            XmlDocument document = new XmlDocument();

            // GetRawXml yields the section element itself, so DocumentElement is the section node
            // the handler receives. For ServiceConfiguration, the service children of that node
            // are then read.
            document.LoadXml(section.SectionInformation.GetRawXml());

            // Type.GetType without a throw flag returns null for a name it cannot resolve, which
            // becomes a null result instead of an exception.
            System.Type t = System.Type.GetType(section.SectionInformation.Type);
            if (t == null)
            {
                return null;
            }

            IConfigurationSectionHandler sectionhandler = 
                Activator.CreateInstance(t) as IConfigurationSectionHandler;

            // A type that does not implement the handler interface also yields null.
            if (sectionhandler == null)
            {
                return null;
            }

            // Parent and context are passed as null, so the handler sees only this section's XML
            // with no parent settings.
            return sectionhandler.Create(null, null, document.DocumentElement);
        }
    }

    #endregion
}
