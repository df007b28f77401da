/*
 * Library variant of KnowledgeDatabase: it passes the shared fields to the base constructor and
 * adds a library GUID and a partition id, all fixed at construction.
 */
using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// represents a knowledge library
	/// </summary>
	[Serializable]
	public class KnowledgeLibrary : KnowledgeDatabase
	{
		private Guid m_libraryGuid;
		private string m_partitionId;

		public KnowledgeLibrary(long id, string databaseName, Guid libraryGuid, string partitionId,
			DateTime createDate, long createUser) : base(id, databaseName, createDate, createUser)
		{
			m_libraryGuid = libraryGuid;
			m_partitionId = partitionId;
		}

		public Guid LibraryGuid
		{
			get { return m_libraryGuid; }
		}

		public string PartitionId
		{
			get { return m_partitionId; }
		}

		/// <summary>
		/// Always Library, so callers can branch on DatabaseType without a type check.
		/// </summary>
		public override KnowledgeDatabaseType DatabaseType
		{
			get { return KnowledgeDatabaseType.Library; }
		}
	}
}
