/*
 * Bit flags that callers may combine; Disable is zero, meaning no option is set.
 */
using System;

namespace Connectivity.Core.DataAccess
{
    [Flags]
    public enum VaultSiteOptions
    {
        Disable = 0,
        Enable = 1,
        Validate = 2,
        Replicate = 4,
    }
}
