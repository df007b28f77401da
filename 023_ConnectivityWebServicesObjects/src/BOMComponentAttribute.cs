using System;
using Srvr = Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects
{
    /// <summary>
    /// Web copy of a server component attribute. The short XML type and attribute names form the
    /// wire format.
    /// </summary>
    [System.Xml.Serialization.XmlType( "BOMCompAttr" )]
    public class BOMComponentAttribute
    {
        /// <summary>
        /// Only these public fields are serialized; the get-only properties are skipped. A value of
        /// -1 means it was never set.
        /// </summary>
        [System.Xml.Serialization.XmlAttribute( AttributeName = "Id" )]
        public Int64 m_id = -1;

        public Int64 Id
        {
            get { return m_id; }
        }

        [System.Xml.Serialization.XmlAttribute( AttributeName = "CompId" )]
        public Int64 m_compId = -1;

        public Int64 CompId
        {
            get { return m_compId; }
        }

        [System.Xml.Serialization.XmlAttribute( AttributeName = "PropId" )]
        public Int64 m_propertyId = -1;

        public Int64 PropertyId
        {
            get { return m_propertyId; }
        }

        /// <summary>
        /// When the value is null, XmlSerializer omits the Val attribute, so it reads back as null.
        /// </summary>
        [System.Xml.Serialization.XmlAttribute( AttributeName = "Val" )]
        public string m_value = null;

        public string Value
        {
            get { return m_value; }
        }

        #region -- Methods --
        /// <summary>
        /// XmlSerializer needs this for deserialization.
        /// </summary>
        public BOMComponentAttribute()
        {
        }

        /// <summary>
        /// Constructor to allow component's properties to be set
        /// </summary>
        /// <param name="id">The uniqueid, database assigned id of the BOMComponentAttribute</param>
        /// <param name="compId">Id of the component to whom the attribute belongs</param> 
        /// <param name="propertyId">The property type id</param>
        /// <param name="value">Attribute's value</param>
        public BOMComponentAttribute( Int64 id, Int64 compId, Int64 propertyId, string value )
        {
            m_id = id;
            m_compId = compId;
            m_propertyId = propertyId;
            m_value = value;
        }

        /// <summary>
        /// Constructor from server object
        /// </summary>
        /// <param name="srvobj">BOMComponentAttribute server object</param>
        public BOMComponentAttribute( Srvr.BOMComponentAttribute srvobj )
        {
            Set( srvobj );
        }

        /// <summary>
        /// Converts server object array to web equivalent
        /// </summary>
        /// <param name="srvobjs">Server BOMComponentAttribute[]</param>
        /// <returns></returns>
        public static BOMComponentAttribute[] ToArray( Srvr.BOMComponentAttribute[] srvobjs )
        {
            // Null or empty input returns null rather than an empty array.
            BOMComponentAttribute[] objs = null;

            if (srvobjs != null && srvobjs.Length > 0)
            {
                var count = srvobjs.Length;
                objs = new BOMComponentAttribute[count];

                for (var i = 0; i < count; i++) 
                {
                    // A null server element throws from Set.
                    objs[i] = new BOMComponentAttribute( srvobjs[i] );
                }
            }
            return objs;
        }

        /// <summary>
        /// Converts web object array to server equivalent
        /// </summary>
        /// <param name="webobjs">Web BOMComponentAttribute[]</param>
        /// <returns></returns>
        public static Srvr.BOMComponentAttribute[] ToArray( BOMComponentAttribute[] webobjs )
        {
            Srvr.BOMComponentAttribute[] objs = null;

            if (webobjs != null && webobjs.Length > 0)
            {
                var count = webobjs.Length;
                objs = new Srvr.BOMComponentAttribute[count];

                for ( int i = 0; i < count; i++ )
                {
                     // Null web elements map to null server elements.
                     objs[i] = webobjs[i] == null ? null : new Srvr.BOMComponentAttribute(webobjs[i].Id, webobjs[i].CompId, webobjs[i].PropertyId, webobjs[i].Value);
                }
            }
            return objs;
        }

        /// <summary>
        /// Set method to map server object to the web object
        /// </summary>
        /// <param name="srvobj">BOMComponentAttribute server object</param>
        public void Set( Srvr.BOMComponentAttribute srvobj )
        {
            if ( srvobj == null ) throw new XmlSerializeException( typeof( Srvr.BOMComponentAttribute ) );

            // The server's ComponentAttributeId becomes Id here.
            m_id = srvobj.ComponentAttributeId;
            m_compId = srvobj.CompId;
            m_propertyId = srvobj.PropertyId;
            m_value = srvobj.Value;
        }
        #endregion
    }
}
