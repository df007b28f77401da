namespace Connectivity.Core.Objects
{
    /// <summary>
    /// defines supported PropdefAttribute Attributes
    /// </summary>
    public enum PropertyDefAttributeKind
    {
        /// <summary>
        /// Numbering starts at 1, so the default 0 names no kind.
        /// </summary>
        DefaultValue = 1,

        ValueListMember = 2,

        SupportedMapping = 3,
    }
}
