/*
 * Gives whether a file needs updating; Unknown (0) is the default.
 */
namespace Connectivity.Web.Services.Objects
{
    public enum FileStatus
    {
        Unknown = 0,
        NeedsUpdating = 1,
        UpToDate = 2,
    }
}
