namespace Connectivity.Document.Util
{
	/// <summary>
	/// This is the PurgeResult class. It is the result
	/// of calling FolderService.Purge. This class
	/// will return the number of files purged, and
	/// the amount of disk space freed in bytes.
	/// </summary>
	public class PurgeResult
	{
		private int m_fileCount;
		private long m_fileSpace;

		/// <summary>
		/// This is the consructor for the PurgeResult class.
		/// </summary>
		/// <param name="fileCount"> The number of files purged. </param>
		/// <param name="fileSpace"> The space freed in bytes. </param>
		public PurgeResult(int fileCount, long fileSpace)
		{
			// FileSpace is a long so that byte totals above 2 GB fit.
			m_fileCount = fileCount;
			m_fileSpace = fileSpace;
		}

		/// <summary>
		/// This property returns the total number of files that were purged.
		/// </summary>
		public int FileCount
		{
			get {return m_fileCount;}
		}

		/// <summary>
		/// This property returns the total number of bytes freed by the purge.
		/// </summary>
		public long FileSpace
		{
			get {return m_fileSpace;}
		}
	}
}
