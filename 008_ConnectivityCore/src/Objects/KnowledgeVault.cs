using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// represents a knowledge vault
	/// </summary>
	[Serializable]
	public class KnowledgeVault : KnowledgeDatabase, IResourceCtx
	{
		// the knowledge vaults GUID
		private Guid m_VaultGuid = Guid.Empty;
		// the ntfs root (or maybe a share)
		private string m_ntfsRoot = String.Empty;

		/// <summary>
		/// c'tor
		/// </summary>
        public KnowledgeVault(long id, string dbName, string ntfsRoot, Guid libguid,
			DateTime createDate, long createUserId) : base (
			id, dbName, createDate, createUserId)
		{
			m_VaultGuid = libguid;
            m_ntfsRoot = ntfsRoot;
		}

		/// <summary>
		/// gets the root physical location of where the files go
		/// </summary>
		public string NTFSRoot
		{
			get
			{
				return m_ntfsRoot;
			}
		}

		/// <summary>
		/// gets the GUID
		/// </summary>
		public Guid VaultGuid
		{
			get
			{
				return m_VaultGuid;
			}
		}

		/// <summary>
		/// returns the type of this database
		/// </summary>
		public override KnowledgeDatabaseType DatabaseType
		{
			get
			{
				return KnowledgeDatabaseType.Vault;
			}
		}
		#region resourcectx methods
		/// <summary>
		/// get the server name
		/// </summary>
		string IResourceCtx.Server
		{
			get
			{
				// This returns the local machine name rather than the configured server name.
				return System.Environment.MachineName; //if we were to return the servername, then some opts would be invalid in an endservice config.
			}
		}

		/// <summary>
		/// get the file store path
		/// </summary>
		string IResourceCtx.RootPath
		{
			get
			{
				return NTFSRoot;
			}
		}

		/// <summary>
		/// returns the guid
		/// </summary>
		Guid IResourceCtx.Guid
		{
			get
			{
				return VaultGuid;
			}
		}
		#endregion resourcectx methods
	}
}
