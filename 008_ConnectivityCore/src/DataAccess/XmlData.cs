/*
 * Turns arrays of ids into small XML strings: one root element with one child element per id, each
 * carrying the id as an attribute. Each method writes through an XmlTextWriter into a
 * StringWriter, closes the writer and returns the text. The text starts with an XML declaration
 * naming utf-16, because StringWriter reports that encoding.
 */
using System.Xml;
using Connectivity.Core.Exceptions;
using System.Xml.Serialization;
using System.Security.Cryptography;
using System.IO;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using System.Web.Services.Protocols;
using Connectivity.Core.Util;
using System.Security.Principal;

namespace Connectivity.Core.DataAccess
{
	#region XmlData Class
	public class XmlData
	{
        #region Methods
        /// <summary>
        /// Example: {5, 9} gives a FILES element with two FILE children whose VersionID values are
        /// "5" and "9". A null or empty array yields an empty FILES element.
        /// </summary>
        public static string GetXMLfromFileVersionIDs( long[] fileVersionIds )
        {
            StringWriter sw = new StringWriter();
            XmlTextWriter xtw = new XmlTextWriter( sw );
            xtw.WriteStartDocument();
            xtw.WriteStartElement( "FILES" );
            if( fileVersionIds != null )
            {
                foreach( long fileVersionId in fileVersionIds )
                {
                    xtw.WriteStartElement( "FILE" );
                    xtw.WriteAttributeString( "VersionID", fileVersionId.ToString() );
                    xtw.WriteEndElement();
                }
            }
            xtw.WriteEndElement(); //files
            xtw.WriteEndDocument();
            xtw.Flush();
            xtw.Close();
            return sw.ToString();
        }

        /// <summary>
        /// Unlike GetXMLfromFileVersionIDs, this has no null check, so a null array makes the
        /// foreach throw NullReferenceException.
        /// </summary>
        public static string GetXMLfromPropertyListIDs(long[] propertyListIds)
        {
            StringWriter stringWriter = new StringWriter();
            XmlTextWriter xtw = new XmlTextWriter(stringWriter);
            xtw.WriteStartDocument();
            xtw.WriteStartElement("QUERY");
            foreach(long propertyListId in propertyListIds)
            {
                xtw.WriteStartElement("RETURN");
                xtw.WriteAttributeString("PropID", propertyListId.ToString());
                xtw.WriteEndElement();
            }
            xtw.WriteEndElement(); // query
            xtw.WriteEndDocument();
            xtw.Flush();
            xtw.Close();
            return stringWriter.ToString();
        }

        /// <summary>
        /// Each id becomes an ENTITY element with an EntityID attribute; a null array throws as in
        /// GetXMLfromPropertyListIDs.
        /// </summary>
        public static string GetXMLfromEntityIDs( long[] EntityIds )
        {
            StringWriter stringWriter = new StringWriter();
            XmlTextWriter xtw = new XmlTextWriter( stringWriter );
            xtw.WriteStartDocument();
            xtw.WriteStartElement( "ENTITIES" );
            foreach( long iEntityId in EntityIds )
            {
                xtw.WriteStartElement( "ENTITY" );
                xtw.WriteAttributeString( "EntityID", iEntityId.ToString() );
                xtw.WriteEndElement();
            }
            xtw.WriteEndElement(); // entities
            xtw.WriteEndDocument();
            xtw.Flush();
            xtw.Close();
            return stringWriter.ToString();
        }
        #endregion Methods
    }
	#endregion XmlData Class
}
