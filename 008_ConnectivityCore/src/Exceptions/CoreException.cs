using System;
using System.Runtime.Serialization;

namespace Connectivity.Core.Exceptions
{
	/// <summary>
	/// The exception the core services throw: an EncodableException carrying a CoreErrCodes code.
	/// </summary>
	[Serializable]
	public class CoreException : EncodableException
	{
		public CoreException(CoreErrCodes code) : base(code) {}
		public CoreException(CoreErrCodes code, Exception e) : base(code, e) {}
		public CoreException(CoreErrCodes code, params string[] parms) : base(code, parms) {}
		public CoreException(CoreErrCodes code, string[] parms, Exception e) : base(code, parms, e) {}
		public CoreException(SerializationInfo info, StreamingContext context) : base(info, context) {}
	}
}
