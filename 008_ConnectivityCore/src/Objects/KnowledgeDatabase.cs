/*
 * Abstract base for a system database record: the constructor, callable only by subclasses, fixes
 * id, name, creation date and creating user, and each subclass reports its kind through
 * DatabaseType.
 */
using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// A database of the system (vault, library): id, database name, creation date and user.
	/// </summary>
	[Serializable]
	public abstract class KnowledgeDatabase
	{
		private long m_id;
		private string m_databaseName;
		private DateTime m_createDate;
		private long m_createUser;

		protected KnowledgeDatabase(long id, string databaseName, DateTime createDate, long createUser)
		{
			m_id = id;
			m_databaseName = databaseName;
			m_createDate = createDate;
			m_createUser = createUser;
		}

		public long Id
		{
			get { return m_id; }
		}

		public string DatabaseName
		{
			get { return m_databaseName; }
		}

		public DateTime CreateDate
		{
			get { return m_createDate; }
		}

		public long CreateUser
		{
			get { return m_createUser; }
		}

		/// <summary>
		/// Each concrete subclass returns its own fixed kind; KnowledgeLibrary returns Library.
		/// </summary>
		public abstract KnowledgeDatabaseType DatabaseType
		{
			get;
		}
	}
}
