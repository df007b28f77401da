using System;
using System.Xml;
using System.Xml.Serialization;
using System.Configuration;
using System.Collections.Generic;
using System.Diagnostics;

namespace Connectivity.Core.Util
{
    /// <summary>
    /// The configuration handler for
    /// the service setting in 
    /// connectivity-config.xml.
    /// </summary>
    public class ServiceConfiguration : IConfigurationSectionHandler
    {
        private static ServiceConfiguration m_instance;
        private Dictionary<string, ProductService> m_services = new Dictionary<string, ProductService>();

        /// <summary>
        /// Constructs a new ServiceConfiguration instance.
        /// </summary>
        public ServiceConfiguration()
        {
        }

        /// <summary>
        /// Gets the list of enabled services.
        /// </summary>
        public Dictionary<string, ProductService> Services
        {
            get { return m_services; }
        }

        /// <summary>
        /// Returns the singleton instance of
        /// the ServicesConfiguration class.
        /// </summary>
        /// <returns>ServiceConfiguration</returns>
        public static ServiceConfiguration Instance()
        {
            if (m_instance == null)
            {
                m_instance = ConfigServiceUtil.GetConfiguration("connectivity.core/services") as ServiceConfiguration;
            }

            return m_instance;
        }

        #region IConfigurationSectionHandler Members

        /// <summary>
        /// Cretes a new ServicesConfiguration object.
        /// </summary>
        /// <param name="parent">The configuration settings in a corresponding parent
        /// configuration section.</param>
        /// <param name="configContext">Reserved. pointer to additional information of the
        /// configuration section.</param>
        /// <param name="section">An XmlNode that contains the configuration information from
        /// the configuration file. Provides direct access to the XML contents
        /// of the configuration file.</param>
        /// <returns></returns>
        object IConfigurationSectionHandler.Create(object parent, object configContext, XmlNode section)
        {
            try
            {
                XmlNodeList nodes = section.SelectNodes("service");

                foreach (XmlNode node in nodes)
                {
                    XmlSerializer SerializedSettings = new XmlSerializer(typeof(ProductService));
                    System.Xml.XmlNodeReader reader = new XmlNodeReader(node);
                    ProductService ehsection = SerializedSettings.Deserialize(reader) as ProductService;
                    m_services.Add(ehsection.ServiceName, ehsection);
                }
            }
            catch(Exception e)
            {
                System.Diagnostics.Trace.WriteLine("Error loading Services Configuration");
                Exception tempE;
                do
                {
                    System.Diagnostics.Trace.WriteLine(e.Message);
                    tempE = e.InnerException;
                    e = tempE;
                } while (tempE != null);

                System.Diagnostics.Trace.WriteLine(section.OuterXml);
            }

            return this;
        }

        #endregion
    }
}
