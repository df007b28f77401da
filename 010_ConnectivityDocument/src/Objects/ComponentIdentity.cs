/*
 * Pairs a component's numeric id and file id with a string unique id. The parameterless
 * constructor leaves both ids at -1 and the unique id null.
 */
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.Objects
{
	public class ComponentIdentity
	{
		private string m_uniqueId;
		private long m_id = -1;
		private long m_fileId = -1;
		public ComponentIdentity()
		{
		}

		public ComponentIdentity(long id, long fileId, string uniqueId)
		{
			m_id = id;
			m_fileId = fileId;
			m_uniqueId = uniqueId;
		}

		public long Id { get { return m_id; } }
		public long FileId { get { return m_fileId; } }
		public string UniqueId { get { return m_uniqueId; } }
	}
}
