namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Specifies the transaction needs of service methods.
    /// </summary>
    public enum TransactionReqs
    {
        /// <summary>
        /// Implicit values 0 to 3 in declaration order; RequiresNone is the default.
        /// </summary>
        RequiresNone,

        RequiresNew,

        Requires,

        Supported,
        Unsupported,
        NoneReadOnly = RequiresNone,
        WriteRequired = Requires,
        SECURITY_CHECK = RequiresNone,
        EXEC_TIME_EVENT = RequiresNone,
    }
}
