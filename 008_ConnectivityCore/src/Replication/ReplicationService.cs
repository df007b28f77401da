namespace Connectivity.Core.Replication
{
    using System;
    using System.Diagnostics;
    using Connectivity.Core.Objects;
    using Connectivity.Core.DataAccess;

    /// <summary>
    /// Summary description for ReplicationService.
    /// </summary>
    [Connectivity.Core.DataAccess.Service]
    public class ReplicationService : ContextBoundObject
    {
        /// <summary>
        /// Replicate a vault
        /// </summary>
        /// <remarks>
        /// </remarks>
        /// <param name="vaultguid">GUID of vault to replicate</param>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public void ReplicateVault(Guid vaultguid, bool validateOnly)
        {
            ReplicationOptions options;
            
            if (validateOnly)
            {
                // ValidateOnly leaves out the Source flag.
                options = ReplicationOptions.Normal | ReplicationOptions.ValidateOnly;
            }
            else
            {
                options = ReplicationOptions.Normal | ReplicationOptions.Source;
            }

            using (Replicator r = new Replicator(options))
            {
                r.ReplicateVault(vaultguid);
            }
        }

		/// <summary>
		/// Get a resource to replicate it locall
		/// </summary>
		/// <remarks>
		/// </remarks>
		/// <param name="res">Resource to replicate</param>
		[Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Supported, DatabaseReqs.RequiresVault, Objects.Permission.SystemPermission.FileRead)]
		public void GetRemoteResource(IResourceCtx resContext, Resource res)
		{
			Trace.WriteLineIf(Replicator.TraceSwitch.TraceVerbose, 
						String.Format("Started GetRemoteResource (File version id {0}) at {1}", 
									  res.VersionId, 
									  DateTime.Now)
						);
			try
			{
				using (Replicator r =  new Replicator(ReplicationOptions.Normal))
				{
					r.ReplicateResource(resContext, res);
				}
			}
			finally
			{
				Trace.WriteLineIf(Replicator.TraceSwitch.TraceVerbose, 
					String.Format("Finished GetRemoteResource at {0}", 
								  DateTime.Now)
					);
			}
		}

		/// <summary>
		/// Update schedule (called by before and after a replication)
		/// </summary>
		/// <remarks>
		/// This function requires that its version of the sched object 
		/// be up to date
		/// </remarks>
		/// <param name="vaultguid">The vault to replicate</param>
		/// <param name="sched">The schedule object (must be up to date)</param>
		[Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void UpdateSchedule(Guid vaultguid, Schedule sched)
		{
			// A frequency of 0 or less passes null, so no next date is scheduled.
			DateTime? datenext = null; 
			if (sched.Frequency > 0)
			{
				// This gives the number of whole Frequency periods that have passed since
				// NextReplicateDate. The next date is one period after that. For example, with a
				// frequency of 60, a time 150 minutes after the planned date gives 2, and the next
				// date is 180 minutes after it.
				TimeSpan ts = DateTime.Now.Subtract(sched.NextReplicateDate);
				long tscount = (long) (ts.TotalMinutes / sched.Frequency);
				datenext = sched.NextReplicateDate
						   .AddMinutes(((tscount + 1) * sched.Frequency));
			}

			Sites.UpdateReplicationSchedule(sched.ID, datenext);
		}
	}
}
