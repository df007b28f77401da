namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// Defines codes that specify restriction violations in valuta.
    /// </summary>
    public enum RestrictionCodes
    {
        /// <summary>
        /// This code is used to indicate that the action cannot be completed due to restrictions related
        /// to the entity type being used in valuta.
        /// </summary>
        EntityTypeInUse = 1
    }
}
