/*
 * Exposes the email settings from the application configuration as typed properties: a section
 * with an enabled flag, a sender, a handler name and a nested SMTP server element, which in turn
 * nests an authentication element. Each property reads and writes the base ConfigurationSection
 * indexer under its constant attribute name, so changing a constant changes the attribute the
 * configuration file must use. Callers reach the loaded section through Instance, which caches it
 * after the first lookup that succeeds.
 */
using System.Configuration;

namespace Connectivity.Core.Util
    {
    public class EmailSection : ConfigurationSection
        {
        private const string enabledProperty = "enabled";
        /// <summary>
        /// When the attribute is absent, the base class supplies false, so email stays off unless
        /// the configuration turns it on.
        /// </summary>
        [ConfigurationProperty( enabledProperty, DefaultValue=false )]
        public bool enabled
            {
            get { return ( bool )this[ enabledProperty ]; }
            set { this[ enabledProperty ] = value; }
            }

        private const string fromAddressProperty = "fromAddress";
        [ConfigurationProperty( fromAddressProperty )]
        public string fromAddress
            {
            get { return (string)this[ fromAddressProperty ]; }
            set { this[ fromAddressProperty ] = value; }
            }

        private const string handlerProperty = "handler";
        [ConfigurationProperty( handlerProperty )]
        public string handler
            {
            get { return (string)this[ handlerProperty ]; }
            set { this[ handlerProperty ] = value; }
            }

        private const string smtpserverProperty = "smtpserver";
        [ConfigurationProperty( smtpserverProperty )]
        public SmtpServer smtpserver
            {
            // This nested element has only a getter because the configuration system creates it;
            // its own values are set through the returned object.
            get { return ( SmtpServer )this[ smtpserverProperty ]; }
            }

        private static EmailSection m_instance = null;
        public static EmailSection Instance()
            {
            // If the lookup returns null or a section of another type, the "as" cast gives null
            // and nothing is cached, so the next call repeats the lookup.
            if ( m_instance == null )
                {
                m_instance = ConfigServiceUtil.GetConfiguration( "connectivity.core/email/settings" ) as EmailSection;
                }

            return m_instance;
            }

        public class SmtpServer : ConfigurationElement
            {
            private const string nameProperty = "name";
            /// <summary>
            /// A missing name falls back to "localhost".
            /// </summary>
            [ConfigurationProperty( nameProperty, DefaultValue="localhost" )]
            public string name
                {
                get { return (string)this[ nameProperty ]; }
                set { this[ nameProperty ] = value; }
                }

            private const string portProperty = "port";
            /// <summary>
            /// -1 is not a valid TCP port, so a caller can test for it to see that no port was
            /// configured.
            /// </summary>
            [ConfigurationProperty( portProperty, DefaultValue=-1 )]
            public int port
                {
                get { return (int)this[ portProperty ]; }
                set { this[ portProperty ] = value; }
                }

            private const string authenticateProperty = "authenticate";
            [ConfigurationProperty( authenticateProperty )]
            public SmtpAuthentication authenticate
                {
                get { return ( SmtpAuthentication )this[ authenticateProperty ]; }
                }
            }

        /// <summary>
        /// Optional credentials element under smtpserver; authentication stays disabled unless its
        /// enabled attribute is set.
        /// </summary>
        public class SmtpAuthentication : ConfigurationElement
            {
            private const string enabledProperty = "enabled";
            [ConfigurationProperty( enabledProperty, DefaultValue=false )]
            public bool enabled
                {
                // The literal "enabled" has the same value as enabledProperty, so this reads the
                // attribute declared just above.
                get { return ( bool)this[ "enabled" ]; }
                set { this[ "enabled" ] = value; }
                }

            private const string usernameProperty = "username";
            [ConfigurationProperty( usernameProperty )]
            public string username
                {
                get { return (string)this[ usernameProperty ]; }
                set { this[ usernameProperty ] = value; }
                }

            private const string passwordProperty = "password";
            [ConfigurationProperty( passwordProperty )]
            public string password
                {
                get { return (string)this[ passwordProperty ]; }
                set { this[ passwordProperty ] = value; }
                }
            }
        }
    }
