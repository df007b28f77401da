/*
 * Runs configured background jobs by id. The job table is built lazily on first use from the jobs
 * handlers configuration section, where each key is a handler type name and each value an
 * interval. The table is held in a static field and shared by all instances. ExecuteJob marks the
 * id active in a static list before running the handler and clears it afterwards, so a call for a
 * job that is already running returns without doing anything.
 */
namespace Connectivity.Core.Services
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Configuration;
	using System.Diagnostics;

	using Connectivity.Core.DataAccess;
	using Connectivity.Core.Database;
	using Connectivity.Core.Exceptions;
	using Connectivity.Core.Objects;
	using Connectivity.Core.Util;

    [Service]
    public class JobService : ContextBoundObject
    {
        private Dictionary<Guid, Job> GetJobDictionary()
        {
            // The loaded table stays in the static field, so the configuration is read once per
            // AppDomain and later changes to it are not picked up.
            if (m_JobDictionary == null)
            {
                m_JobDictionary = LoadJobDictionary();
            }
            return m_JobDictionary;
        }

        /// <summary>Loads all jobs from the configuration</summary>
        /// <remarks>Throws EncodableException JobConfigurationError if the job section
        /// cannot be read. Invalid entries, handlers that fail to load and duplicate
        /// handler ids are skipped and traced.
        /// </remarks>
        /// <returns></returns>
        private Dictionary<Guid, Job> LoadJobDictionary()
        {
            // Load jobs
            Dictionary<Guid, Job> jobDictionary = new Dictionary<Guid,Job>();
            Hashtable jobSection = null;
            try
            {
                jobSection = (Hashtable) ConfigurationManager.GetSection( "connectivity.core/jobs/handlers" );
            }
            catch( Exception ex )
            {
                // Only a failure to read the section is thrown; each per-entry problem below is
                // collected instead, and the method still returns a table.
                throw new EncodableException((Enum) JobErrCodes.JobConfigurationError, ex);
            }
            // Errors are gathered here and traced at the end rather than thrown, so one bad entry
            // does not stop the others from loading.
            ArrayList errors = new ArrayList();
            System.Collections.IDictionaryEnumerator e = jobSection.GetEnumerator();
            while(e.MoveNext())
            {
                string jobType = e.Key as string;
                string jobInterval = e.Value as string;
                if(jobType == null || jobType.Length < 1)
                {
                    errors.Add(new EncodableException((Enum) JobErrCodes.JobConfigurationError,
                        new Exception("Invalid job key: " + jobType)));
                    continue;
                }
                if(jobInterval == null || jobInterval.Length < 0)
                {
                    errors.Add(new EncodableException((Enum) JobErrCodes.JobConfigurationError,
                        new Exception("Invalid job interval: " + jobInterval)));
                    continue;
                }
                // An empty interval disables the entry: it is skipped without an error and without
                // creating a handler.
                if(jobInterval.Length == 0)
                    continue;
            
                IJobHandler jobHandler = null;
                try
                {
                    // With throwOnError set, an unknown type name throws and is caught below; a
                    // type that loads but does not implement IJobHandler yields null through the
                    // as cast, which the next check handles.
                    jobHandler = Activator.CreateInstance(System.Type.GetType( jobType, true )) as IJobHandler;
                }
                catch( Exception exception )
                {
                    errors.Add(new EncodableException((Enum) JobErrCodes.FailureToLoadJobHandler, 
                        exception));
                    continue;
                }

                if(jobHandler == null)
                {
                    Exception exception = new Exception("Failure to load IJobHandler: " + jobType);
                    EncodableException encodableException = new EncodableException((Enum) JobErrCodes.FailureToLoadJobHandler, exception);
                    errors.Add(encodableException);
                    continue;
                }
                // The handler's own Id, not the configuration key, keys the table. When two types
                // report the same Id, the first one enumerated wins, and Hashtable enumeration
                // order is not defined.
                if(jobDictionary.ContainsKey(jobHandler.Id))
                {
                    Exception exception = new Exception("Failure to load IJobHandler. Duplicate Id found: " + jobType + " Id=" + jobHandler.Id);
                    EncodableException encodableException = new EncodableException((Enum) JobErrCodes.DuplicateJobHandlerIdFound, exception);
                    errors.Add(encodableException);
                    continue;
                }
                Job job = new Job(jobHandler.Id, jobInterval, jobHandler);
                jobDictionary.Add(jobHandler.Id, job);
            }
            for(int i=0; i<errors.Count; i++)
            {
                // Collected errors are written only when the switch level includes Error.
                Trace.WriteLineIf(TraceSwitch.TraceError, ((Exception) errors[i]).ToString());
            }
            return jobDictionary;
        }

        /// <summary>
        /// The switch level is read from configuration under the name JobTraceSwitch and gates
        /// every trace line written here.
        /// </summary>
        public static TraceSwitch TraceSwitch = new TraceSwitch("JobTraceSwitch", "Control tracing of Jobs log messages");

        private static Dictionary<Guid, Job> m_JobDictionary = null;
        /// <summary>
        /// Ids of jobs currently executing; SetActiveJob and SetInactiveJob both guard it with its
        /// SyncRoot lock.
        /// </summary>
        private static List<Guid> m_activeJobs = new List<Guid>();

        /// <summary>
        /// Checks for the id and adds it in one step under the lock: returns false if the id is
        /// present, otherwise adds it and returns true.
        /// </summary>
        public static bool SetActiveJob(Guid id)
        {
            lock(((System.Collections.ICollection)m_activeJobs).SyncRoot)
            {
                if(m_activeJobs.Contains(id))
                {
                    return false;
                }
                m_activeJobs.Add(id);
                return true;
            }
        }

        public static void SetInactiveJob(Guid id)
        {
            lock(((System.Collections.ICollection)m_activeJobs).SyncRoot)
            {
                m_activeJobs.Remove(id);
            }
        }

        /// <summary>
        /// Returns a new list over the cached Job values, so callers can change the list without
        /// touching the table; the Job objects themselves are shared.
        /// </summary>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
	    public ArrayList GetAllJobs()
        {
            // GetAllJobs is an efficient operation
            // No need to store local copy of job registration
            return new ArrayList(GetJobDictionary().Values);
        }

        [ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public void ExecuteJob(Guid jobId)
        {
            // Execute job
            bool executed = false;
            // A false return means the id is already running, so the call returns at once with no
            // exception. Because the claim comes before the lookup, even an unknown id is briefly
            // marked active.
            if(SetActiveJob(jobId) == false)
            {
                return;
            }
            try
            {
                Dictionary<Guid, Job> jobDictionary = GetJobDictionary();
                if(jobDictionary.ContainsKey(jobId))
                {
                    IJobHandler handler = jobDictionary[jobId].Handler;
                    if(handler != null)
                    {
                        // The flag is set before Execute runs, so a handler that throws still
                        // counts as executed: its exception is only traced, and no not-found error
                        // follows.
                        executed = true;
                        try
                        {
                            Trace.WriteLineIf(TraceSwitch.TraceVerbose, "Job Service: Executing Job - " + handler.Id.ToString());
                            handler.Execute();
                        }
                        catch(Exception e)
                        {
                            Trace.WriteLineIf(TraceSwitch.TraceError, e.ToString());
                        }
                    }
                }
                // Reached for an id missing from the table or one whose handler is null; both
                // cases are reported as JobIdNotFound.
                if(executed == false)
                {
                    Exception exception = new Exception("Job not found. Id=" + jobId.ToString());
                    EncodableException encodableException = new EncodableException((Enum) JobErrCodes.JobIdNotFound, exception);
                    throw encodableException;
                }
            }
            finally
            {
                // Releases the claim on every path after it was taken, including the not-found
                // throw, so the id can run again. An early return above never reaches this, so
                // another run's claim is left intact.
                SetInactiveJob(jobId);
            }
        }
    }
}
