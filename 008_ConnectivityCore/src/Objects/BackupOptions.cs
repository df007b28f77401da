using System;

namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Enumerates backup options supported.
    /// </summary>
    [Flags]
    public enum BackupOptions
    {
        /// <summary>
        /// Flags enum: Normal is 0, so it means no option set, and Incremental and Orphansallowed
        /// can be combined as 3.
        /// </summary>
        Normal = 0,

        Incremental = 1,

        Orphansallowed = 2,
        OrphansAllowed = Orphansallowed,
    }
}
