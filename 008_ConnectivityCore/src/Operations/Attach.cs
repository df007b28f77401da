/*
 * Base for attaching an existing data and log file pair as a knowledge database of the type the
 * subclass fixes. The constructor rejects a name already in use. Execute attaches the files,
 * checks the database type and products, then lets the subclass register the database through
 * AttachToMaster. If any of those checks or the registration throws, the database is detached
 * again.
 */
using System;
using System.Collections;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;

namespace Connectivity.Core.Operations
{
	/// Attach
	public abstract class Attach
	{
		/// Name of database
		private string m_databasename;
		/// Data file name
		private string m_datafile;
		/// Log file name
		private string m_logfile;
		/// Accessor to database type
		public abstract KnowledgeDatabaseType DatabaseType{get;}
		/// Attach operation (implemented by derived classes)
		protected abstract KnowledgeDatabase AttachToMaster();

		/// Accessor to database name
		public string DatabaseName {get {return m_databasename;}}

		/// Protected class constructor
		/// Database name
		/// Datafile name
		/// Logfile name
		protected Attach(string name, string datafile, string logfile)
		{
			m_databasename = name;
			m_datafile = datafile;
			m_logfile = logfile;

			// Throwing here leaves no instance, so no file is touched for a name that already
			// exists.
			if ( KnowledgeMasters.DoesDbExist(name))
				throw new CoreException(CoreErrCodes.KnowledgeVaultExists, new string[] {name});
		}

		/// Execute Attach 
		public KnowledgeDatabase Execute()
		{
			KnowledgeMasters.ClearReadOnlyFlagAtDBServer(m_datafile);
			KnowledgeMasters.ClearReadOnlyFlagAtDBServer(m_logfile);
			KnowledgeMasters.AttachDatabase(m_databasename, m_datafile, m_logfile);
			KnowledgeDatabase database = null;
			// Only steps after AttachDatabase are inside try; a failure clearing flags or
			// attaching leaves nothing to detach.
			try
			{
				if(LegacyDatabases.GetDatabaseType(m_databasename) != this.DatabaseType)
					throw new CoreException(CoreErrCodes.AttachWrongDatabaseType,
						new string[] {this.DatabaseName});

				ArrayList curProds = LegacyDatabases.GetProducts(m_databasename, this.DatabaseType);
				if (!ProductFactory.IsSupported(curProds))
					throw new CoreException(CoreErrCodes.UnsupportedProduct);

				database = AttachToMaster();
				KnowledgeMasters.SetDateForLastBackup(DateTime.MaxValue);
			}

			catch(Exception)
			{
				// A failing detach is swallowed so the bare throw rethrows the original exception
				// with its stack.
				try
				{
					KnowledgeMasters.DetachDatabase(m_databasename);
				}
				catch{};
				throw;
			}
			
			return database;
		}
	}
}
