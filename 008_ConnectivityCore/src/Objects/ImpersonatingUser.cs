/*
 * Holds a user name and password pair; the parameterless constructor starts both as empty strings
 * rather than null.
 */
namespace Connectivity.Core.Objects
{
	public class ImpersonatingUser
	{
		public string UserName 
		{
			get { return m_userName; }
			set { m_userName = value; }
		}

		public string Password
		{
			get { return m_password; }
			set { m_password = value; }
		}

		public ImpersonatingUser()
		{
			UserName = string.Empty;
			Password = string.Empty;
		}
		public ImpersonatingUser(string userName, string password)
		{
			UserName = userName;
			Password = password;
		}
		string m_userName;
		string m_password;
	}
}
