/*
 * Builds one deletion operation per knowledge database and runs them in the order they were added.
 * If a ProgressState is attached, one progress step is reported after each operation finishes.
 */
namespace Connectivity.Core.Operations
{
    using System.Collections;

    using Connectivity.Core.Util;
    using Connectivity.Core.Objects;
    using Connectivity.Core.DataAccess;

    public class BatchDelete
    {
        protected ProgressState progressState;
        private ArrayList deletionOperations = new ArrayList();

        public BatchDelete()
        {
        }

        public void AddDatabases(ArrayList knowledgeDatabases)
        {
            foreach (KnowledgeDatabase knowledgeDatabase in knowledgeDatabases)
            {
                DeleteBase deleteBase = null;
                switch (knowledgeDatabase.DatabaseType)
                {
                    case KnowledgeDatabaseType.Vault:
                        deleteBase = new DeleteVault(knowledgeDatabase);
                        break;
                    case KnowledgeDatabaseType.Library:
                        deleteBase = new DeleteLibrary(knowledgeDatabase);
                        break;
                }
                this.deletionOperations.Add(deleteBase);
            }
        }

        public void SetProgressListener(ProgressState state)
        {
            this.progressState = state;
            // Total grows by the number of operations queued at the moment of this call, so add
            // all databases first. A second call adds the count again.
            this.progressState.Total += this.deletionOperations.Count;
        }

        public void Execute()
        {
            foreach (DeleteBase deleteBase in deletionOperations)
            {
                deleteBase.Execute();
                // Without a listener, Execute still runs the operations and simply reports
                // nothing.
                if (this.progressState != null)
                {
                    this.progressState.IncrementAndNotify();
                }
            }
        }

    }
}
