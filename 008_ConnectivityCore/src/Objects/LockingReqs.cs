namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Specifies locking strategy for a service method.
    /// </summary>
    public enum LockingReqs
    {
        /// <summary>
        /// Implicit values 0 to 3; RequiresNone is the default.
        /// </summary>
        RequiresNone,

        RequiresGlobal,

        RequiresLocal,

        RequiresAll
    }
}
