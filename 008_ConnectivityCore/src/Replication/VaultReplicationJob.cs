/*
 * Finds the current site's vault sites and, for each schedule whose next replicate date has
 * passed, claims the vault as an active job and hands replication to a thread-pool worker. The
 * worker replicates or validates the vault, then updates its schedule. It traces any error and
 * releases the claim in a finally block. If queuing fails, the claim is released at once and the
 * exception rethrown.
 */
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Threading;
using System.Collections;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using Connectivity.Core.Services;

namespace Connectivity.Core.Replication
{
	internal class VaultReplicationJob : IJobHandler
	{
		private Guid id = new Guid("{D313D634-DA61-4D7e-B750-CB07E20998E9}");
        #region IJobHandler Members

		public Guid Id
		{
			get
			{
				return id;
			}
		}

        #endregion
		public void Execute()
		{
			// pick up the vault sites of the current site
			ArrayList sites = Connectivity.Core.DataAccess.Sites.GetAllVaultSites(Connectivity.Core.DataAccess.Sites.GetSiteName());

			// see if any of our vaults must be replicated
			foreach (VaultSite vault in sites)
			{
				// pick up the replication schedule for this vault in that site
				ReplicationSchedule repls
					= Connectivity.Core.DataAccess.Sites.GetReplicationSchedule(
					                 Connectivity.Core.DataAccess.Sites.GetSiteName(), vault.VaultGuid, true);

				// see if we have reached the point where we have to replicate this vault
				foreach (Schedule sched in repls.Schedules)
				{
					// The date check runs first, so a vault that is not yet due is never claimed.
					// A false result from SetActiveJob skips this schedule.
					if (DateTime.Compare(DateTime.Now, sched.NextReplicateDate) >= 0
						&& JobService.SetActiveJob(repls.VaultGuid))
					{
						try
						{
							ReplicationData data = new ReplicationData(repls.VaultGuid, sched);
							ThreadPool.UnsafeQueueUserWorkItem(new WaitCallback(ReplicateProc), data);
						}
						catch (Exception )
						{
							// No worker was queued, so its finally block will not run. The claim
							// is released here instead, so the vault is not left marked active.
							JobService.SetInactiveJob(repls.VaultGuid);
							throw;
						}
					}
				}
			}
		}

		private static void ReplicateProc(object data)
		{
			ReplicationData repData = data as ReplicationData;
			ReplicationService svc = new ReplicationService();
			try
			{
				SystemPrincipal sp = SystemPrincipal.Assign();
				svc.ReplicateVault(repData.VaultGuid, repData.Schedule.ValidateOnly);
				// UpdateSchedule runs only if ReplicateVault returns without throwing.
				svc.UpdateSchedule(repData.VaultGuid, repData.Schedule);
			}
			catch (Exception ex)
			{
				Trace.WriteLineIf(JobService.TraceSwitch.TraceError, ex.ToString());
			}
			finally
			{
				JobService.SetInactiveJob(repData.VaultGuid);
			}
		}

		/// <summary>
		/// WaitCallback passes a single object, so the vault guid and schedule travel together in
		/// this read-only holder.
		/// </summary>
		private class ReplicationData
		{
			public ReplicationData(Guid guid, Schedule sched)
			{
				VaultGuid = guid;
				Schedule = sched;
			}

			public readonly Guid VaultGuid;
			public readonly Schedule Schedule;
		}
	}
}
