/*
 * Converts core library partitions, including their update associations, into an XML-serializable
 * form, one at a time or from an ArrayList. A null source partition raises XmlSerializeException.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for LibraryPartition.
	/// </summary>
	[XmlType("LibraryPartition")]
	public class LibraryPartition
	{
		[XmlAttribute(AttributeName="Id")]
        public string m_id = "";

		[XmlAttribute(AttributeName="DispName")]
		public string m_dispName = "";

        [XmlAttribute(AttributeName="UpdateAssocArray")]
		public string[] m_updateAssocs;

        public LibraryPartition()
        {
        }

        public LibraryPartition(Connectivity.Core.Objects.LibraryPartition partition)
        {
            if (partition == null)
                throw new XmlSerializeException(typeof(Connectivity.Core.Objects.LibraryPartition));

            m_id = partition.Id;
            m_dispName = partition.DispName;
            // A null or empty association list gives a null array, so clients see no associations
            // either way. Every element must be a string, or ToArray throws.
            if (partition.UpdateAssociations != null && partition.UpdateAssociations.Count > 0)
                m_updateAssocs = (string [])partition.UpdateAssociations.ToArray(typeof(string));
            else
                m_updateAssocs = null;
        }


        /// <summary>
        /// Returns null for a null or empty list. Null entries stay null; other entries are cast to
        /// the core type.
        /// </summary>
        public static LibraryPartition[] ToArray(System.Collections.ArrayList partitions)
		{
			if (partitions == null || partitions.Count == 0)
				return null;

			LibraryPartition[] webObjs = new LibraryPartition[partitions.Count];
			
			for (int i=0; i < partitions.Count; i++)
			{
				if (partitions[i] == null)
                    webObjs[i] = null;
				else
					webObjs[i] = new LibraryPartition((Connectivity.Core.Objects.LibraryPartition)partitions[i]);
			}

			return webObjs;

        }
	}
}
