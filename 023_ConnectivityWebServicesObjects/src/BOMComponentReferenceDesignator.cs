using System;
using Srvr = Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects
{
    /// <summary>
    /// Web copy of a server reference designator link. The short XML type and attribute names keep
    /// messages compact and form the wire format, so renaming them breaks existing clients.
    /// </summary>
    [System.Xml.Serialization.XmlType( "BOMCompRefDesig" )]
    public class BOMComponentReferenceDesignator
    {
        #region -- Properties --
        /// <summary>
        /// XmlSerializer writes only public read/write members, so these public fields carry the
        /// data and the get-only properties are skipped. A value of -1 means it was never set.
        /// </summary>
        [System.Xml.Serialization.XmlAttribute( AttributeName = "Id" )]
        public Int64 m_id = -1;

        public long Id
        {
            get { return m_id; }
        }

        [System.Xml.Serialization.XmlAttribute( AttributeName = "CompId" )]
        public Int64 m_compId = -1;

        public Int64 CompId
        {
            get { return m_compId; }
        }

        [System.Xml.Serialization.XmlAttribute( AttributeName = "RefId" )]
        public Int64 m_refDesignatorId = -1;

        public Int64 ReferenceDesignatorId
        {
            get { return m_refDesignatorId; }
        }

        [System.Xml.Serialization.XmlAttribute( AttributeName = "Cnt" )]
        public Int32 m_count = -1;

        public Int32 Count
        {
            get { return m_count; }
        }
        #endregion

        #region -- Methods --
        /// <summary>
        /// XmlSerializer needs this to create the object before it fills the fields.
        /// </summary>
        public BOMComponentReferenceDesignator()
        {
        }

        /// <summary>
        /// Constructor to allow component's properties to be set
        /// </summary>
        /// <param name="compRefDesignatorId">The uniqueid, database assigned id of the BOMComponentReferenceDesignator</param>
        /// <param name="compId">Id of component containing the reference designator</param>
        /// <param name="referenceDesignatorId">Id of the component's reference designator</param>
        /// <param name="count">Reference count for this designator</param>
        public BOMComponentReferenceDesignator( Int64 compRefDesignatorId, Int64 compId, Int64 referenceDesignatorId, Int32 count )
        {
            m_id = compRefDesignatorId;
            m_compId = compId;
            m_refDesignatorId = referenceDesignatorId;
            m_count = count;
        }
        /// <summary>
        /// Constructor from server object
        /// </summary>
        /// <param name="srvobj">BOMComponentReferenceDesignator server object</param>
        public BOMComponentReferenceDesignator( Srvr.BOMComponentReferenceDesignator srvobj )
        {
            Set( srvobj );
        }

        /// <summary>
        /// Converts server object array to web equivalent
        /// </summary>
        /// <param name="srvobjs">Server BOMComponentReferenceDesignator[]</param>
        /// <returns></returns>
        public static BOMComponentReferenceDesignator[] ToArray( Srvr.BOMComponentReferenceDesignator[] srvobjs )
        {
            // Null or empty input returns null rather than an empty array.
            BOMComponentReferenceDesignator[] objs = null;

            if (srvobjs != null && srvobjs.Length > 0)
            {
                var count = srvobjs.Length;
                objs = new BOMComponentReferenceDesignator[count];

                for (var i = 0; i < count; i++) 
                {
                    // A null server element is not skipped; Set throws on it.
                    objs[i] = new BOMComponentReferenceDesignator( srvobjs[i] );
                }
            }
            return objs;
        }

        /// <summary>
        /// Converts web object array to server equivalent
        /// </summary>
        /// <param name="webobjs">Web BOMComponentReferenceDesignator[]</param>
        /// <returns></returns>
        public static Srvr.BOMComponentReferenceDesignator[] ToArray( BOMComponentReferenceDesignator[] webobjs )
        {
            Srvr.BOMComponentReferenceDesignator[] objs = null;

            if (webobjs != null && webobjs.Length > 0)
            {
                var count = webobjs.Length;
                objs = new Srvr.BOMComponentReferenceDesignator[count];

                for ( int i = 0; i < count; i++ )
                {
                     // Null web elements stay null in the server array, unlike the server-to-web
                     // direction.
                     objs[i] = webobjs[i] == null ? null : new Srvr.BOMComponentReferenceDesignator(webobjs[i].Id, webobjs[i].CompId, webobjs[i].ReferenceDesignatorId, webobjs[i].Count);
                }
            }
            return objs;
        }
        /// <summary>
        /// Set method to map  server object to the web object
        /// </summary>
        /// <param name="srvobj">BOMComponentReferenceDesignator server object</param>
        public void Set( Srvr.BOMComponentReferenceDesignator srvobj )
        {
            // A null source throws instead of leaving the -1 defaults in place.
            if ( srvobj == null ) throw new XmlSerializeException( typeof( Srvr.BOMComponentReferenceDesignator ) );

            // The server's CompRefDesignatorId becomes Id here.
            m_id = srvobj.CompRefDesignatorId;
            m_compId = srvobj.CompId;
            m_refDesignatorId = srvobj.ReferenceDesignatorId;
            m_count = srvobj.Count;
        }
        #endregion
    }
}
