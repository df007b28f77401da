namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Identifies the vault permission groups with which
    /// we are concerned. 
    /// </summary>
    public enum AccessPermissionGroupEnum
    {
        /// <summary>
        /// Numbering starts at 1, so the default value 0 matches no named member; None is 2 and
        /// FullControl is 5.
        /// </summary>
        Unknown = 1,
        None,
        /// <summary>
        /// Read only.
        /// </summary>
        ReadOnly,
        /// <summary>
        /// Read/Write.
        /// </summary>
        ReadWrte,
        /// <summary>
        /// Read/Write/Delete.
        /// </summary>
        FullControl
    }
}
