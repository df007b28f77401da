namespace Connectivity.Application.VaultBase
{
	/// <summary>
	/// Starts the vault client application and gives access to it.
	/// </summary>
	public class VaultExplorerAppBase
	{
		private static ApplicationClass m_instance;

		/// <summary>
		/// Creates the application once; later calls do nothing. Handlers of
		/// Connectivity.Common.ApplicationClass.Initializing run inside this call with the new
		/// application as sender.
		/// </summary>
		public static void Initialize()
		{
			if (m_instance != null)
				return;
			ApplicationClass application = new ApplicationClass();
			m_instance = application;
			application.Initialize();
		}

		/// <summary>
		/// The application, created on first use.
		/// </summary>
		public static ApplicationClass Instance
		{
			get
			{
				if (m_instance == null)
					Initialize();
				return m_instance;
			}
		}
	}
}
