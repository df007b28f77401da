namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Enumeration of commonly used permission categories.  
	/// </summary>
	public enum AccessPermissionEnum
	{
		/// <summary>
		/// Group that enables a user to only read files.
		/// </summary>
		AllowRead = 1,
		/// <summary>
		/// Group that enables a user to read and write files.
		/// </summary>
		AllowWrite,
		/// <summary>
		/// Group that enables a user to read, write and delete files.
		/// </summary>
		AllowDelete
	}
}
