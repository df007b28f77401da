/*
 * Carries a WorkflowErrCodes value, optional string parameters and an optional inner exception
 * through to EncodableException; the protected constructor lets serialization rebuild the
 * exception.
 */
using System;

namespace Connectivity.Core.Exceptions
{
	[Serializable]
	public class WorkflowException : EncodableException
	{
		protected WorkflowException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		public WorkflowException(WorkflowErrCodes ce)
			: base(ce)
		{
		}

		public WorkflowException(WorkflowErrCodes ce, Exception inner)
			: base(ce, inner)
		{
		}

		public WorkflowException(WorkflowErrCodes ce, string[] param)
			: base(ce, param)
		{
		}

		public WorkflowException(WorkflowErrCodes ce, string[] param, Exception inner)
			: base(ce, param, inner)
		{
		}
	}
}
