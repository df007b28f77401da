/*
 * Attaches a vault database and ties it to a filestore path and the current site. The constructor
 * checks the filestore. AttachToMaster then reads or creates the vault's id inside the database,
 * registers the vault in the master by that id, and resets its site assignments.
 */
using System;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Operations;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Core.Services;

namespace Connectivity.Core.Operations
{
	public class AttachVault: Attach
	{
		/// Path to filestore
		private string m_filestore;

		/// Class constructor
		/// Vault database name
		/// Datafile name
		/// Logfile name
		/// Filestore path
		public AttachVault(string name, string datafile, string logfile, string filestore):base(name, datafile, logfile)
		{
			m_filestore = filestore;

			// A null or empty filestore skips every check. Otherwise permissions are ensured
			// first; availability is validated only when no vault of this name is registered yet,
			// while a known vault gets the structure check alone.
			if ( filestore != null && filestore != String.Empty )
			{
				SecurityUtil.EnsureFilestorePermissions(filestore, SecurityUtil.EnsureOptions.EnsurePermissionsSet);
				if ( KnowledgeVaults.GetKnowledgeVault(name) == null )
					Validation.CheckFilestorePath(filestore,Validation.FilestoreChecks.ValidateAvailability | Validation.FilestoreChecks.ValidateStructure);
				else
					Validation.CheckFilestorePath(filestore,Validation.FilestoreChecks.ValidateStructure);
			}
		}

		/// Database type (vault)
		public override KnowledgeDatabaseType DatabaseType {get {return KnowledgeDatabaseType.Vault;}}

		/// Attach operating for vault (executed when attaching to master)
		protected override KnowledgeDatabase AttachToMaster()
		{
			Guid guid;

			using(AdhocTransaction transaction = new AdhocTransaction(TransactionReqs.RequiresNone, DatabaseName))
			{
				// Runs in a transaction on the vault database itself; a missing id is generated
				// and written back so later attaches find the same guid.
				string id = LegacyVersions.GetOptionValue("_VaultId");
				if ( id != null )
					guid = new Guid(id);
				else
				{
					guid = Guid.NewGuid();
					LegacyVersions.SetOptionValue("_VaultId", guid.ToString());
				}
			}

			KnowledgeVault vault = KnowledgeVaults.GetKnowledgeVaultByGuid(guid);
			// A vault with this guid under another database name, compared case-insensitively, is
			// a clash; under the same name it is reused without being added again.
			if ( vault == null )
				KnowledgeVaults.AddToKnowledgeMaster(SystemIdentity.CurrentIdentity.User.Id, guid, DatabaseName);
			else if ( string.Compare(vault.DatabaseName, DatabaseName, true) != 0 )
				throw new CoreException(CoreErrCodes.KnowledgeVaultExists, new string[] { DatabaseName});
            
			LegacyDatabases.DeleteItersites(DatabaseName);
            
			Sites.DisableVaultSites(guid);
			Sites.SetVaultSite(Sites.GetSiteName(), guid, m_filestore, VaultSiteOptions.Enable | VaultSiteOptions.Validate);
			
			return KnowledgeVaults.GetKnowledgeVault(DatabaseName);
		}
	}
}
