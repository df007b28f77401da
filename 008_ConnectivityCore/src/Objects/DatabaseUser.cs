namespace Connectivity.Core.Objects
{
	/// <summary>
	/// defines valuata's expected database users.
	/// </summary>
    public enum DatabaseUser : int
    {
        /// <summary>
        /// The explicit numbers fix the mapping; Site is 0 and is also the default.
        /// </summary>
        Site = 0,
        System = 1,
        Admin = 2,
        Service = Site,
    }
}
