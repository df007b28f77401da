namespace Connectivity.Core.Security
{
	/// Database Authorization information
	public class DatabaseAuth
	{
		public readonly string User;
		public readonly string Password;
		/// Class constructor
		/// Database username
		/// Database password
		public DatabaseAuth(string dbuser, string dbpassword)
		{
			User = dbuser;
			Password = dbpassword;
		}
	}
}
