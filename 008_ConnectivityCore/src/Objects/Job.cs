/*
 * Immutable record tying a job id and its interval string to the IJobHandler that runs it; all
 * three fields are set once in the constructor.
 */
using System;
using Connectivity.Core.Security;

namespace Connectivity.Core.Objects
{
    public class Job
    {
        public readonly Guid Id;
        public readonly string Interval;
        public readonly IJobHandler Handler;

        public Job( Guid id, string interval, IJobHandler handler )
        {
            this.Id = id;
            this.Interval = interval;
            this.Handler = handler;
        }
    }
}
