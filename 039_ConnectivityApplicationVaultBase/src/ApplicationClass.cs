using System;
using Connectivity.Common.Vault;

namespace Connectivity.Application.VaultBase
{
	/// <summary>
	/// The vault client application: the common application object with the vault connection
	/// manager, and the sign-in and sign-out notifications.
	/// </summary>
	public class ApplicationClass : Connectivity.Common.ApplicationClass
	{
		private VaultConnectionManager m_vaultManager;

		/// <summary>
		/// Raised by OnApplicationSignIn, after the application has signed in.
		/// </summary>
		public event EventHandler ApplicationSignIn;

		/// <summary>
		/// Raised by OnApplicationSignOut, after the application has signed out.
		/// </summary>
		public event EventHandler ApplicationSignOut;

		internal ApplicationClass()
		{
		}

		/// <summary>
		/// Makes the connection manager over the user's stored login preferences, then makes this
		/// the current application (raising Initializing).
		/// </summary>
		internal void Initialize()
		{
			m_vaultManager = new VaultConnectionManager(LoginPreferences.Create());
			MakeCurrent();
		}

		public VaultConnectionManager VaultManager
		{
			get { return m_vaultManager; }
		}

		public void OnApplicationSignIn()
		{
			EventHandler handler = ApplicationSignIn;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		public void OnApplicationSignOut()
		{
			EventHandler handler = ApplicationSignOut;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}
	}
}
