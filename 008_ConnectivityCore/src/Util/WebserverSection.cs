/*
 * Exposes the web server settings read from the "connectivity.web/server" configuration section: a
 * port that defaults to 80 and an SSL requirement that defaults to false. Instance keeps the
 * section after the first lookup that returns a WebserverSection, and a failed lookup is retried
 * on later calls.
 */
using System.Configuration;

namespace Connectivity.Core.Util
    {
    public class WebserverSection : ConfigurationSection
        {
        // the configuration
        private const string portProperty = "port";
        /// <summary>
        /// The default of 80 applies when the port attribute is absent.
        /// </summary>
        [ConfigurationProperty( portProperty, DefaultValue=80 )]
        public int port
            {
            get { return ( int )this[ portProperty ]; }
            set { this[ portProperty ] = value; }
            }

        private const string sslRequiredProperty = "sslRequired";
        [ConfigurationProperty( sslRequiredProperty, DefaultValue=false )]
        public bool sslRequired
            {
            get { return ( bool )this[ sslRequiredProperty ]; }
            set { this[ sslRequiredProperty ] = value; }
            }

        private static WebserverSection m_instance = null;
        public static WebserverSection Instance()
            {
            if ( m_instance == null )
                {
                m_instance = ConfigServiceUtil.GetConfiguration( "connectivity.web/server" ) as WebserverSection;
                }

            return m_instance;
            }
        }
    }
