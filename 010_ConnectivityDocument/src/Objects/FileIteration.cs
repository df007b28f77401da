/*
 * Iteration subtype for one stored file version that adds name, checksum, size and modification
 * and check-in dates. It can turn itself into a Resource key. Three constructors differ only in
 * whether isOnSite and fileSize are supplied. Every constructor passes null for the same base
 * argument.
 */
namespace Connectivity.Document.Objects
{
	using System;
	using Connectivity.Core.Objects;
	public class FileIteration : Iteration
	{
		string m_fileName;
		int m_checksum;
		long m_fileSize;
		/// <summary>
		/// Both dates are set by every constructor, so MinValue appears only if a caller passes it.
		/// </summary>
		DateTime m_modDate = DateTime.MinValue;
		DateTime m_checkinDate = DateTime.MinValue;
		/// <summary>
		/// The only constructor that forwards a caller-supplied isOnSite to the base; the other two
		/// pass false.
		/// </summary>
		public FileIteration(long fileIterationId, DateTime createDate, long createUserId, string createUserName, bool active, long fileMasterId, int iterationNumber, string comment, string fileName, int checksum, long fileSize, DateTime modDate, DateTime checkinDate, bool isOnSite) : base(fileIterationId, createDate, createUserId, createUserName, active, fileMasterId, iterationNumber, comment, null, isOnSite)
		{
			m_fileName = fileName;
			m_checksum = checksum;
			m_fileSize = fileSize;
			m_modDate = modDate;
			m_checkinDate = checkinDate;
		}
		/// <summary>
		/// Same as the first constructor, except that isOnSite is always false.
		/// </summary>
		public FileIteration(long fileIterationId, DateTime createDate, long createUserId, string createUserName, bool active, long fileMasterId, int iterationNumber, string comment, string fileName, int checksum, long fileSize, DateTime modDate, DateTime checkinDate) : base(fileIterationId, createDate, createUserId, createUserName, active, fileMasterId, iterationNumber, comment, null, false)
		{
			m_fileName = fileName;
			m_checksum = checksum;
			m_fileSize = fileSize;
			m_modDate = modDate;
			m_checkinDate = checkinDate;
		}
		//constructor without fileSize
		public FileIteration(long fileIterationId, DateTime createDate, long createUserId, string createUserName, bool active, long fileMasterId, int iterationNumber, string comment, string fileName, int checksum,DateTime modDate, DateTime checkinDate) : base(fileIterationId, createDate, createUserId, createUserName, active, fileMasterId, iterationNumber, comment, null, false)
		{
			// fileSize is not assigned in this constructor, so FileSize reads 0 for iterations
			// created this way.
			m_fileName = fileName;
			m_checksum = checksum;
			m_modDate = modDate;
			m_checkinDate = checkinDate;
		}

		public long FileIterationId { get {return base.IterationId;}}
		public long FileMasterId { get {return base.MasterId;}}
		public string FileName {get{return m_fileName;}}
		public int Checksum{ get {return m_checksum;}}
		public long FileSize {get{return m_fileSize;}}
		public DateTime ModDate {get {return m_modDate;}}
		public DateTime CheckinDate {get {return m_checkinDate;}}
		
		/// <summary>
		/// Builds the Resource from master id, iteration id, iteration number, the file extension
		/// with its leading dot (for example "bracket.txt" gives ".txt", and a name without an
		/// extension gives ""), the modification date and the checksum.
		/// </summary>
		public Resource ToResource()
		{
			return new Resource(FileMasterId, FileIterationId, IterationNumber, System.IO.Path.GetExtension(FileName), ModDate, Checksum);
			
		}
	}
}
