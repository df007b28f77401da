/*
 * Drops the system database named in DatabaseConfiguration and reports one progress step when a
 * listener was set first.
 */
using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Operations
{
	public class DeleteMaster
	{
		ProgressState progressState;

		public void SetProgressListener(ProgressState state)
		{
			this.progressState = state;
			this.progressState.Total += 1;
		}

		public void Execute()
		{
			string masterdb = DatabaseConfiguration.Instance().SystemDatabase.Name;
			// No existence check is made before dropping, unlike DeleteBase.
			KnowledgeMasters.DropDatabase(masterdb);
			if (progressState != null)
			{
				progressState.IncrementAndNotify();
			}
		}
	}
}
