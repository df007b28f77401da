namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Enumeration of Site Membership Values.
    /// </summary>
    public enum SiteMembership
    {
        /// <summary>
        /// User is a member in the vault.
        /// </summary>
        Member = 0,
        /// <summary>
        /// User is not a member in the vault.
        /// </summary>
        Nonmember = 1,
        /// <summary>
        /// Site membership is not applicable for type of security.
        /// </summary>
        NA =2,
      
    }
}
