using System;
using System.Xml;
using System.Configuration;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Resources;

namespace Connectivity.Core.Util
    {
    /// <summary>
    /// Information about a facility.
    /// </summary>
    [XmlRoot( "facility" )]
    public class Facility
        {
        /// <summary>
        /// Facility name must be unique.
        /// </summary>
        /// <remarks>
        /// The name serves as a unique key for this facility.
        /// </remarks>
        [XmlAttribute( "name" )]
        public string Name = string.Empty;

        /// <summary>
        /// The facility as it appears to users in the user interface.
        /// </summary>
        [XmlAttribute( "displayname" )]
        public string DisplayName = string.Empty;

        /// <summary>
        /// Covert token must match what application expects.
        /// </summary>
        /// <remarks>
        /// The key determines authenticity. If the key provided for the facility matches
        /// the key hard coded into the application, a connection will be allowed.
        /// </remarks>
        [XmlAttribute( "key" )]
        public string Key = string.Empty;

        /// <summary>
        /// Overridden Equals method.
        /// </summary>
        /// <param name="obj">The object to be compared for equality.</param>
        /// <returns>A boolean indicating whether the object is equal to this facility.</returns>
        public override bool Equals( object obj )
            {
            // Only Name decides equality, which matches the name-keyed dictionary and GetHashCode.
            Facility that = obj as Facility;
            if ( that != null && that.Name == this.Name )
                return true;
            return false;
            }

        /// <summary>
        /// Overridden GetHashCode method.
        /// </summary>
        /// <returns>The hash code if the current facility.</returns>
        public override int GetHashCode()
            {
            // Name must not be null; a null name throws here.
            return this.Name.GetHashCode();
            }
        }

    /// <summary>
    /// Utility class for managing facility configurations with
    /// key protection.
    /// </summary>
    /// <remarks>
    /// The FacilityConfigurations class is used by the web service to test
    /// clients for connection authentication, and by the WinTalk client
    /// to provide connection credentials.
    ///
    /// The configuration for this section contains a mapping
    /// of facilities and their security keys. Each facility must
    /// provid a unique name, and a unique key.
    /// </remarks>
    public class FacilityConfiguration : IConfigurationSectionHandler
        {
        ResourceManager m_resources = new ResourceManager( "Connectivity.Core.Util.CoreUtilResources" , typeof( Connectivity.Core.Util.ResourceStrings ).Assembly );
        private Dictionary<string, Facility> m_facilities = new Dictionary<string, Facility>();

        /// <summary>
        /// Singleton facility configuration instance.
        /// </summary>
        private static FacilityConfiguration m_instance = null;

        /// <summary>
        /// Collection of facilities managed by this configuration.
        /// </summary>
        public Dictionary<string, Facility> Facilities
            {
            get { return m_facilities; }
            }

        /// <summary>
        /// Check the configuration for a specific facility and key match.
        /// </summary>
        /// <param name="facilityName">The name of the facility being checked.</param>
        /// <returns>True on match found, false otherwise.</returns>
        /// <remarks>
        /// Facility names and keys are mapped 1-to-1. Each facility name may
        /// only map to a single key. Each key may only map to a single facility name.
        /// For each match found, the web service knows to allow the client to connect and
        /// the client knows to use the given key for authentication.
        /// </remarks>
        public bool CheckFacility( string facilityName )
            {
            return m_facilities.ContainsKey( facilityName );
            }

        /// <summary>
        /// Count of facilities configured.
        /// </summary>
        public int Count
            {
            get { return m_facilities.Count; }
            }

        public static FacilityConfiguration Instance()
            {
            // The first call loads the section and later calls reuse it. There is no locking, so
            // concurrent first calls may each load it.
            if ( m_instance == null )
                {
                m_instance = ConfigServiceUtil.GetConfiguration( "connectivity.core/facilities" ) as FacilityConfiguration;
                }

            return m_instance;
            }

        #region IConfigurationSectionHandler Members

        /// <summary>
        /// Configure the session facilities.
        /// </summary>
        /// <param name="parent">Parent object of configuration section</param>
        /// <param name="configContext"></param>
        /// <param name="section">Section being configured.</param>
        /// <remarks>
        /// Look for known facility names by examining connections in the configuration. Ensure that
        /// the set of names has no duplicate. Require that the key associated with a facility name matches
        /// the resources version. This helps protect the configuration against tampering.
        /// </remarks>
        public object Create( object parent, object configContext, XmlNode section )
            {
            Dictionary<string, object> names = new Dictionary<string, object>();
            XmlNodeList list = section.SelectNodes( "facility" );
            foreach ( XmlNode node in list )
                {
                // Each facility element is deserialized separately, so one bad element stops the
                // whole section from loading.
                XmlSerializer s = new XmlSerializer( typeof( Facility ) );
                Facility facility = s.Deserialize( new XmlNodeReader( node ) ) as Facility;

                // ensure unique names
                if ( names.ContainsKey( facility.Name ) )
                    throw new Exception( "Facilities must have unique names" );

                // ensure keys match code
                if ( m_resources.GetString( "FacilityKey:" + facility.Name ) != facility.Key )
                    throw new Exception( "Invalid key for " + facility.Name + " facility." );

                names[ facility.Name ] = null; // dictionary-as-set idiom

                // Once the key has been checked it is blanked, so the stored facilities never hold
                // the configured key.
                facility.Key = string.Empty; // clear key before copying
                // Dictionary.Add would also throw on a duplicate name, but the earlier check
                // reports it with a clearer message.
                m_facilities.Add( facility.Name, facility );
                }

            // The handler returns itself, so Instance receives this populated object.
            return this;
            }

        #endregion
        }
    }
