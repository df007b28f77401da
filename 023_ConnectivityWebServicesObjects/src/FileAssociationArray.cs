/*
 * Wraps a FileAssociation array in a single object that is serialized under the XML type name
 * FileAssocArray.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
    [XmlType( "FileAssocArray" )]
    public class FileAssociationArray
    {
        public FileAssociation[] FileAssocs;

        /// <summary>
        /// XmlSerializer needs this parameterless constructor to create instances.
        /// </summary>
        public FileAssociationArray()
        {
        }
        public FileAssociationArray( FileAssociation[] assocs )
        {
            FileAssocs = assocs;
        }
    }
}
