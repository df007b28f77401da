using System;
using Connectivity.Core.Services;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;
using Connectivity.Core.Security;
using System.IO;

namespace Connectivity.Core.Operations
{
  /// <summary>
  /// Helper class to configure and get a new KnowledgeVualt.
  /// </summary>
  /// <example>
  /// CreateVault vault = new CreateVault(name, filestore);
  /// KnowledgeVault created = vault.Execute();
  /// </example>
  public class CreateVault
  {
    #region privates
    /// <summary>
    /// Both values are validated and the filestore folder is prepared in the constructor, so
    /// Execute assumes they are usable.
    /// </summary>
    string vaultName;
    string vaultFilestore;
    #endregion


    /// <summary>
    /// Configure a CreateVault operation.
    /// </summary>
    /// <param name="name">the vault's name</param>
    /// <param name="filestore">the vault's filestore path</param>
    /// <exception cref="FilestorePathForbiddenException">provided filestore path is on the forbidden list (configured in System Database table FilestoreSecurity)</exception>
    /// <exception cref="FilestorePathNotWritableException">provided path or one of its parent directories does not enable write access</exception>
    /// <exception cref="InvalidPathException">provided filestore path has bad format</exception>
    /// <exception cref="InvalidDatabaseException">the specified database name is invalid</exception>
    /// <exception cref="DatabaseAlreadyExistsException">specified database name is already in use</exception>
    public CreateVault(string name, string filestore)
    {
      vaultName = name;
      vaultFilestore = filestore;
      Validation.CheckDatabaseName(vaultName, Validation.DatabaseChecks.ValidateAvailability);
      // The filestore must be free, rooted and empty, so the recursive delete during rollback
      // removes only what this operation put there.
      Validation.CheckFilestorePath(vaultFilestore, Validation.FilestoreChecks.ValidateAvailability | Validation.FilestoreChecks.ValidateRooting | Validation.FilestoreChecks.ValidateEmptiness);
      SecurityUtil.EnsureFilestorePermissions(vaultFilestore, SecurityUtil.EnsureOptions.EnsureFolderExists | SecurityUtil.EnsureOptions.EnsurePermissionsSet);
    }

    /// <summary>
    /// Configure a CreateVault operation.
    /// </summary>
    /// <param name="name">the vault's name</param>
    /// <exception cref="InvalidDatabaseException">specified database name is invalid</exception>
    /// <exception cref="DatabaseAlreadyExistsException">specified database name is already in use</exception>
    /// <exception cref="FilestorePathConfigMissingException">filestore location is not set; consider pre-configuring or providing a filestore path</exception>
    /// <exception cref="FilestorePathForbiddenException">default filestore path + name combination is on the forbidden list (configured in System Database table FilestoreSecurity) (should not happen)</exception>
    public CreateVault(string name)
    {
      string filestore = DatabaseConfiguration.Instance().SystemFileStore;
      vaultName = name;
      Validation.CheckDatabaseName(vaultName, Validation.DatabaseChecks.ValidateAvailability);
      // Example: a system filestore of C:\Store and the name V1 give C:\Store\V1.
      vaultFilestore = System.IO.Path.Combine(filestore, name);
      Validation.CheckFilestorePath(vaultFilestore, Validation.FilestoreChecks.ValidateAvailability | Validation.FilestoreChecks.ValidateRooting | Validation.FilestoreChecks.ValidateEmptiness);
      // Unlike the two-argument constructor, this asks only that the folder exists; permissions
      // are not requested here.
      SecurityUtil.EnsureFilestorePermissions(vaultFilestore, SecurityUtil.EnsureOptions.EnsureFolderExists);
    }

    /// <summary>
    /// Creates the vault
    /// </summary>
    /// <returns>The newly created vault</returns>
    /// <exception cref="WebServicesException">Unexpected internal error has occured</exception>
    public KnowledgeVault Execute()
    {
      // create the database
      KnowledgeMasters.CreateKnowledgeDatabase(vaultName);

      // Once the database exists, any failure below drops it and deletes the filestore folder,
      // then rethrows the original exception.
      try
      {
        // add to knowledge master
        Guid vaultid = Guid.NewGuid();
        KnowledgeVaults.AddToKnowledgeMaster(SystemIdentity.CurrentIdentity.User.Id, vaultid, vaultName);

        Sites.SetVaultSite(Sites.GetSiteName(), vaultid, vaultFilestore, VaultSiteOptions.Enable);

        SecurityService secservices = new SecurityService();
        // The caller signs into the new vault so the transaction below runs against the vault
        // database.
        using (SystemPrincipal principal = SystemPrincipal.Assign(secservices.SignIntoVault(vaultName)))
        {
          // initialize the new database
          using (Transaction trans = new Transaction(TransactionReqs.RequiresNew, DatabaseReqs.RequiresVault, DatabaseUser.System))
          {
            createHelper.InitializeDatabase(KnowledgeDatabaseType.Vault);
            // The vault id is written both to the knowledge master and to the vault itself, so the
            // two records share one GUID.
            KnowledgeMasters.SetKnowledgeOption("_VaultId", vaultid.ToString());
            trans.SetComplete();
          }

          return SystemPrincipal.CurrentPrincipal.KnowledgeVault;
        }
      }
      catch
      {
        // Clean-up errors are swallowed so they cannot hide the original exception, which is
        // rethrown.
        try
        {
          KnowledgeMasters.DropDatabase(vaultName);
        }
        catch
        {
        }
        try
        {
          Directory.Delete(vaultFilestore, true);
        }
        catch
        {
        }
        throw;
      }
    }
  }
}
