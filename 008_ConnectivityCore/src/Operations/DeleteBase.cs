/*
 * Base for delete operations: Execute has the subclass remove the database from the knowledge
 * master, drops the database if it still exists, then reports one step to an optional progress
 * listener.
 */
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	public abstract class DeleteBase
	{
		protected ProgressState progressState;
		protected readonly KnowledgeDatabase knowledgeDatabase;

		protected abstract void RemoveFromKnowledgeMaster(KnowledgeDatabase knowledgedb);

		public DeleteBase( KnowledgeDatabase knowledgedb )
		{
			this.knowledgeDatabase = knowledgedb;
		}

		public virtual void SetProgressListener(ProgressState state)
		{
			this.progressState = state;
			// Adds the one step that Execute reports; calling this twice counts two.
			this.progressState.Total += 1;
		}

		public virtual void Execute()
		{
			this.RemoveFromKnowledgeMaster(this.knowledgeDatabase);
			if (KnowledgeMasters.DoesDbExist(knowledgeDatabase.DatabaseName))
			{
				KnowledgeMasters.DropDatabase(knowledgeDatabase.DatabaseName);
			}
			if (progressState != null)
			{
				progressState.IncrementAndNotify();
			}
		}
	}
}
