/*
 * Holds a partition's id and display name plus a list of partition ids added through
 * AddUpdateAssociation. The list object itself is returned by UpdateAssociations.
 */
namespace Connectivity.Core.Objects
{
	public class LibraryPartition
	{
        private string m_id;
        private string m_dispName;
        private System.Collections.ArrayList m_updateAssociations;

        public string Id
        {
            get	{	return m_id;			}
        }

        public string DispName
        {
            get	{	return m_dispName;       }
        }

        public System.Collections.ArrayList UpdateAssociations 
        {
            get { return m_updateAssociations; }
        }

        public LibraryPartition(string id, 
								string displayName)
        {
            m_id = id;
            m_dispName = displayName;
            m_updateAssociations = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Appends without checking for duplicates, so the same id can be listed more than once.
        /// </summary>
        public void AddUpdateAssociation(string toPartitionId)
        {
            m_updateAssociations.Add(toPartitionId);
        }
	}
}
