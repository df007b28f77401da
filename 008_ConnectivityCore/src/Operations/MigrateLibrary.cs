/*
 * Runs the shared migration logic against a KnowledgeLibrary, taking its name and type and
 * requiring library access.
 */
using Connectivity.Core.Util;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;

namespace Connectivity.Core.Operations
{
	public class MigrateLibrary : Migrate
	{
		private KnowledgeLibrary knowledgeDatabase = null;

		protected override string GetDatabaseName()
		{
			return knowledgeDatabase.DatabaseName;
		}

		protected override KnowledgeDatabaseType GetDatabaseType()
		{
			return knowledgeDatabase.DatabaseType;
		}

		protected override DatabaseReqs GetDatabaseReqs()
		{
			return DatabaseReqs.RequiresLibrary;
		}

		public MigrateLibrary(KnowledgeLibrary database) : base() 
		{ 
			// Must be set before LoadMigrations, which calls GetDatabaseName and GetDatabaseType
			// and so reads this field.
			knowledgeDatabase = database;

			// The things in these methods have to be called
			// without holding the j-lock.
			LoadMigrations();
		}
	}
}
