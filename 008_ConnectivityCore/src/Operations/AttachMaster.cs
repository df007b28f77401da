/*
 * Attaches the system database under its configured name, checks that it is a Master database with
 * supported products, migrates it and adds a site. Unlike the Attach subclasses, it clears no
 * read-only flags and makes no existence check first.
 */
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Operations;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	public class AttachMaster
	{
		/// Database name
		private string m_databasename;
		/// Datafile name
		private string m_datafile;
		/// Logfile name
		private string m_logfile;

		/// Class constructor
		/// Datafile name
		/// Logfile name
		public AttachMaster(string datafile, string logfile)
		{
			m_databasename = DatabaseConfiguration.Instance().SystemDatabase.Name;
			m_datafile = datafile;
			m_logfile = logfile;
		}

		/// Executes a master attach
		public void Execute()
		{
			KnowledgeMasters.AttachDatabase(m_databasename, m_datafile, m_logfile);
			try
			{
				if(LegacyDatabases.GetDatabaseType(m_databasename) != KnowledgeDatabaseType.Master)
					throw new CoreException(CoreErrCodes.AttachWrongDatabaseType, new string[] {m_databasename});

				System.Collections.ArrayList curProds = LegacySystems.GetProducts();
				if (!ProductFactory.IsSupported(curProds))
					throw new CoreException(CoreErrCodes.UnsupportedProduct);

				// Migration and site creation run inside the try, so a failure in either also
				// detaches the database.
				MigrateMaster execObj = new MigrateMaster();
				execObj.Execute();
				
				Sites.AddSite(true);
			}

			catch
			{
				// Detach errors are dropped so the caller sees the original failure.
				try
				{
					KnowledgeMasters.DetachDatabase(m_databasename);
				}
				catch{};
				throw;
			}
		}
	}
}
