using System;
using System.Windows.Forms;

namespace Connectivity.Common.Vault
{
	public partial class VaultConnectionManager
	{
		/// <summary>
		/// With showDialog, asks for the login in the login dialog until a sign-in succeeds or the
		/// user cancels; without it, signs in with the stored login (auto-login only). A
		/// successful sign-in saves the login preferences.
		/// </summary>
		public bool SignIn(bool showDialog)
		{
			LoginPreferences.AppLoginPreference login = m_loginPreferences.CurrentLogin;
			if (!showDialog)
			{
				if (!login.Autologin)
					return false;
				return SignIn(login.UserName, Security.Decrypt(login.Password), login.VaultName, login.Server, login.Anonymous, false);
			}

			while (true)
			{
				using (LoginDialog dialog = new LoginDialog(m_connection))
				{
					if (dialog.ShowDialog() != DialogResult.OK)
						return false;
					login.Autologin = dialog.Autologin;
					if (SignIn(dialog.UserName, dialog.Password, dialog.VaultName, dialog.Server, dialog.Anonymous, true))
						return true;
				}
			}
		}

		/// <summary>
		/// Signs in with the given login; a failure is shown when showUIOnFailure.
		/// </summary>
		public bool SignIn(string userName, string password, string vaultName, string server, bool anonymous, bool showUIOnFailure)
		{
			bool signedIn;
			try
			{
				signedIn = m_connection.SignIn(userName, password, vaultName, server, anonymous);
			}
			catch (Exception ex)
			{
				if (showUIOnFailure)
					CommonMessageBox.Show(ex);
				return false;
			}
			if (signedIn)
				m_loginPreferences.Save();
			else if (showUIOnFailure && m_connection.SignInFailure != null)
				CommonMessageBox.Show(m_connection.SignInFailure);
			else if (showUIOnFailure)
				CommonMessageBox.Show("The sign-in was refused.", null, ButtonType.OK, MessageBoxIcon.Error);
			return signedIn;
		}

		/// <summary>
		/// Signs out; with showDialog, the SignOut dialog follows and its "Log In" signs in again.
		/// </summary>
		public bool SignOut(bool showDialog)
		{
			bool signedOut = m_connection.SignOut();
			if (showDialog)
			{
				using (SignOut dialog = new SignOut(m_loginPreferences.CurrentLogin))
				{
					if (dialog.ShowDialog() == DialogResult.OK)
						SignIn(true);
				}
			}
			return signedOut;
		}
	}
}
