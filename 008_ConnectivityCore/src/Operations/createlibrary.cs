using System;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Services;
using Connectivity.Core.Util;
using Connectivity.Core.Security;

namespace Connectivity.Core.Operations
{

  /// <summary>
  /// Helper class to configure and get a new KnowledgeLibualt.
  /// </summary>
  /// <example>
  /// CreateLibrary library = new CreateLibrary(name, guid, partition);
  /// KnowledgeLibrary created = library.Execute();
  /// </example>
  public class CreateLibrary
  {
    #region privates
    private string m_libraryName; // name of library
    private LibraryPartition m_partition; // partition for library
    private System.Guid m_libraryGuid; // unique identifier for library
    #endregion


    /// <summary>
    /// Configure a CreateLibrary operation.
    /// </summary>
    /// <param name="libName">the library's name</param>
    /// <param name="libguid">GUID for Library (must be unique)</param>
    /// <param name="partition">LibraryPartition the library is to reside in</param>
	/// <exception cref="InvalidDatabaseException">the specified database name is invalid</exception>
    public CreateLibrary(string libName, Guid libguid, LibraryPartition partition)
    {
      m_libraryName = libName;
      m_libraryGuid = libguid;

      m_partition = partition;
      
      Validation.CheckDatabaseName(m_libraryName, Validation.DatabaseChecks.ValidateAvailability);
    }

    /// <summary>
    /// Creates the library
    /// </summary>
    /// <returns>The newly created library</returns>
	/// <exception cref="WebServicesException">Unexpected internal error has occured</exception>
	/// <exception cref="KnowledgeLibraryNotFoundException">error reading new library</exception>
	/// <exception cref="FilestoreLocationNotFound">error reading filestore configuration</exception>
    public KnowledgeLibrary Execute()
    {
      // create the database
      KnowledgeMasters.CreateKnowledgeDatabase(m_libraryName);

      try
      {
        // An empty GUID means one was not supplied, so a new one is generated before the library
        // is registered.
        if (m_libraryGuid == Guid.Empty)
        {
          m_libraryGuid = Guid.NewGuid();
        }

        // add to knowledge master
        KnowledgeLibraries.AddToKnowledgeMaster(SystemIdentity.CurrentIdentity.User.Id, m_libraryName, m_libraryGuid, m_partition.Id);

        // initialize library
        using (SystemPrincipal principal = SystemPrincipal.Assign(SystemPrincipal.CurrentPrincipal.Token, m_libraryName))
        {
          // initialize the new database
          using (Transaction trans = new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresLibrary, DatabaseUser.System))
          {
            createHelper.InitializeDatabase(KnowledgeDatabaseType.Library);
            KnowledgeMasters.SetKnowledgeOption("_LibraryId", m_libraryGuid.ToString());
            // The effective partition starts out equal to the assigned partition.
            KnowledgeMasters.SetKnowledgeOption("_LibraryPartitionId", m_partition.Id);
            KnowledgeMasters.SetKnowledgeOption("_LibraryEffectivePartitionId", m_partition.Id);
            KnowledgeMasters.SetKnowledgeOption("_LibraryPartitionDispName", m_partition.DispName);
            trans.SetComplete();
          }

          return KnowledgeLibraries.GetKnowledgeLibraryByName(m_libraryName);
        }
      }
      catch
      {
        // Only the database is dropped here; no filestore folder is created for a library. A
        // clean-up error is swallowed so the original exception is rethrown.
        try
        {
          KnowledgeMasters.DropDatabase(m_libraryName);
        }
        catch
        {
        }
        throw;
      }
    }
  }

}
