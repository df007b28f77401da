namespace Connectivity.Common.Vault
{
	/// <summary>
	/// The application's vault connection and the login preferences it signs in with.
	/// </summary>
	public partial class VaultConnectionManager
	{
		private LoginPreferences m_loginPreferences;
		private VaultConnection m_connection;
		private string m_helpFilePath = string.Empty;

		public VaultConnectionManager(LoginPreferences loginPreferences)
		{
			m_loginPreferences = loginPreferences;
			m_connection = new VaultConnection(loginPreferences);
		}

		public VaultConnection Connection
		{
			get { return m_connection; }
		}

		public LoginPreferences LoginPreferences
		{
			get { return m_loginPreferences; }
		}

		/// <summary>
		/// The folder of the help file the login dialog opens.
		/// </summary>
		public string HelpFilePath
		{
			get { return m_helpFilePath; }
			set { m_helpFilePath = value; }
		}
	}
}
