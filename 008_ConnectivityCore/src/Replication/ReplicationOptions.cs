using System;

namespace Connectivity.Core.Replication
{
    /// <summary>
    /// Flags: ValidateOnly and OrphansAllowed combine as 3; Normal (0) means neither is set.
    /// </summary>
    [Flags]
    public enum ReplicationOptions : int
    {
        /// <summary>
        /// Normal data replication option.
        /// </summary>
        Normal = 0,
        /// <summary>
        /// Validate Only option, no data is persisted.
        /// </summary>
        ValidateOnly = 1,
        /// <summary>
        /// OrphansAllowed option.  
        /// </summary>
        OrphansAllowed = 2,
        Source = 4,
        Validation = ValidateOnly,
        AllowOrphans = OrphansAllowed,
        StubOrphans = OrphansAllowed,
        Empty = Normal,
        UpdateFromVaultMasters = 8,
    }
}
