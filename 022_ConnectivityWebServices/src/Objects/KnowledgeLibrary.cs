/*
 * Converts core knowledge library objects into an XML-serializable form, one at a time or from an
 * ArrayList. A null source object raises XmlSerializeException, while null entries inside a list
 * become null elements.
 */
using System;
using System.Xml.Serialization;
using System.Collections;
using Connectivity.Core.Util;
namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for KnowledgeLibrary.
	/// </summary>
    [XmlType("KnowledgeLibrary")]
    public class KnowledgeLibrary
    {
        [XmlAttribute(AttributeName = "Id")]
        public long m_id;
        [XmlAttribute(AttributeName = "Name")]
        public String m_name;
        [XmlAttribute(AttributeName = "LibraryGuid")]
        public Guid m_libguid = Guid.Empty;
        [XmlAttribute(AttributeName = "PartitionId")]
        public string m_partitionId = "";
        [XmlAttribute(AttributeName = "CreateUserId")]
        public long m_createUser;
        /// <summary>
        /// This default applies only to instances made with the parameterless constructor, such as
        /// during deserialization without a CreateDate attribute. The converting constructor
        /// overwrites it.
        /// </summary>
        [XmlAttribute(AttributeName = "CreateDate")]
        public System.DateTime m_createDate = DateTime.Now;

        public KnowledgeLibrary()
        {
        }

        public KnowledgeLibrary(Connectivity.Core.Objects.KnowledgeLibrary library)
        {
            if (library == null)
                throw new XmlSerializeException(typeof(Connectivity.Core.Objects.KnowledgeLibrary));

            m_id = library.Id;
            // The name sent to clients is taken from the core object's DatabaseName.
            m_name = library.DatabaseName;
            m_createDate = library.CreateDate;
            m_createUser = library.CreateUser;
            m_libguid = library.LibraryGuid;
            m_partitionId = library.PartitionId;
        }

        
        /// <summary>
        /// Returns null for a null or empty list, not an empty array. Each non-null entry must be a
        /// core KnowledgeLibrary, or the cast throws.
        /// </summary>
        public static KnowledgeLibrary[] ToArray(ArrayList knowledgeLibraries)
		{
			if (knowledgeLibraries == null || knowledgeLibraries.Count == 0)
				return null;

            KnowledgeLibrary[] webObjs = new KnowledgeLibrary[knowledgeLibraries.Count];
			
			for (int i=0; i < knowledgeLibraries.Count; i++)
			{
                if (knowledgeLibraries[i] == null)
                    webObjs[i] = null;
                else
                    webObjs[i] = new KnowledgeLibrary((Connectivity.Core.Objects.KnowledgeLibrary)knowledgeLibraries[i]);
			}

			return webObjs;

		}
	}
}
