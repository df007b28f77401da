using System;
using Connectivity.Core.Database;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
  /// <summary>
  /// Helper class for finishing activation of a system.
  /// </summary>
	public class CreateMaster
  {
    #region privates
    private string dbName;
    #endregion
    
    /// <summary>
    /// Configure a CreateMaster operation
    /// </summary>
    public CreateMaster()
    {
      dbName = DatabaseConfiguration.Instance().SystemDatabase.Name;
    }
    
    /// <summary>
    /// Create the system database
    /// </summary>
    public void Execute()
    {
      KnowledgeMasters.CreateKnowledgeMasterDatabase();

      try
      {
        // This step runs inside the try, so a failure to change the owner also drops the new
        // system database.
        KnowledgeMasters.ChangeDBOwner(dbName);
        using (new Transaction(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, DatabaseUser.System))
        {
          // The transaction is never marked complete; with RequiresNone the schema work does not
          // depend on a commit.
          createHelper.InitializeDatabase(KnowledgeDatabaseType.KnowledgeVaultMaster);
        }
        Sites.AddSite(true);
      }
      catch
      {
        try
        {
          KnowledgeMasters.DropDatabase(dbName);
        }
        catch
        {
        }
        throw;
      }
     }
  }

 #region ExtraHelpers
	/// <summary>
	/// Class with helper methods for create operations.
	/// </summary>
	class createHelper
	{
		static void SetDatabaseVersion(VaultVersion ver)
		{
			KnowledgeMasters.SetKnowledgeOption("Database Version", ver.ToString());
		}


		/// <summary>
		/// Internal method for initializing a database schema.  Assumes database
		/// already exists and geometry is within overall standard.  
		/// </summary>
		public static void InitializeDatabase(KnowledgeDatabaseType dbtype)
		{
			ProductFactory factory = new ProductFactory(dbtype);

			System.Collections.Generic.List<Util.IServiceInstall> installers = factory.GetServiceInstalls();

			// Each stage runs for every installer before the next stage starts, so stored
			// procedures see every table and the seed data sees every procedure.
			foreach (IServiceInstall inst in installers)
			{
				inst.CreateSchema();
			}
			foreach (IServiceInstall inst in installers)
			{
				inst.CreateStoredProcedures();
			}
			foreach (IServiceInstall inst in installers)
			{
				inst.InitializeData();
			}
			// The version is recorded only after every installer has finished, so a partly built
			// database never carries the latest version.
			SetDatabaseVersion(LegacyVersions.GetLatestSchemaVersion(dbtype));

			factory.SetInstalledProducts();
		}

	}
	#endregion
}
