using System.ComponentModel;

namespace Connectivity.Document.Objects
{
    /// <summary>
    /// Lists a file's update status; Unknown, the zero default, has no Description.
    /// </summary>
    public enum FileStatus
    {
        Unknown,

        [Description("Needs Updating")]
        NeedsUpdating,

        [Description("Up-To-Date")]
        UpToDate
    };
}
