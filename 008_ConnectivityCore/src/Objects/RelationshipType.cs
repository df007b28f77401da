namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Identifiers the type of relationship between
    /// valina objects.
    /// </summary>
    public enum RelationshipType : long
    {
        /// <summary>
        /// Enumeration of supported relationship types.
        /// </summary>
        Containment =1,
    }
}
