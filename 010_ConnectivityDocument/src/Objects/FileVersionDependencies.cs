/*
 * Groups the dependency, attachment and file-version lists gathered for one version id into a
 * single result object.
 */
namespace Connectivity.Document.Objects
{
	using Connectivity.Document;
	using System.Collections;
	public class FileVersionDependencies
	{
		private ArrayList m_dependencies;
		private ArrayList m_attachments;
		private ArrayList m_fileVersions;
		private long m_versionId;
		
		/// <summary>
		/// The caller's ArrayList instances are kept by reference, so later changes to them show
		/// through the properties; itemId becomes VersionId.
		/// </summary>
		public FileVersionDependencies(ArrayList dependencies, ArrayList attachments, ArrayList fileVersions, long itemId)
		{
			m_dependencies = dependencies;
			m_attachments = attachments;
			m_fileVersions = fileVersions;
			m_versionId = itemId;
		}
		
		public ArrayList Dependencies { get { return m_dependencies; }}
		public ArrayList FileAttachments { get { return m_attachments; }}
		public ArrayList FileVersions { get { return m_fileVersions; }}
		public long VersionId {get {return m_versionId; }}
		
	}
}
