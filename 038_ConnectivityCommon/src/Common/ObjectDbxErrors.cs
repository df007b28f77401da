namespace Connectivity.Common
{
	/// <summary>The error codes of the drawing library's Open.</summary>
	public enum ObjectDbxErrors
	{
		Ok = 0,
		OpenFailure = 1,
		FileIsProtectedByPassword = 2
	}
}
