/*
 * A fixed-size message dialog built in code. It names the vault, server and user of the given
 * login. The caller reads DialogResult: OK comes from Log In, Cancel from Close.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common.Vault
{
	/// <summary>
	/// Tells the user which login was signed out and offers to sign in again: OK is "Log In",
	/// Cancel is "Close".
	/// </summary>
	public class SignOut : CommonDialog
	{
		private Label m_messageLabel;
		private Button m_loginButton;
		private Button m_closeButton;

		public SignOut(LoginPreferences.AppLoginPreference login)
		{
			m_messageLabel = new Label();
			m_loginButton = new Button();
			m_closeButton = new Button();

			m_messageLabel.Name = "m_messageLabel";
			m_messageLabel.Location = new Point(12, 12);
			m_messageLabel.Size = new Size(336, 60);
			// The values are shown as stored, so an empty user name, as after an anonymous
			// sign-in, shows as empty quotes.
			m_messageLabel.Text = String.Format("You are signed out of vault \"{0}\" on server \"{1}\" as \"{2}\".",
				login.VaultName, login.Server, login.UserName);

			m_loginButton.Name = "m_loginButton";
			m_loginButton.Text = "Log In";
			m_loginButton.DialogResult = DialogResult.OK;
			m_loginButton.Location = new Point(192, 80);
			m_loginButton.Size = new Size(75, 25);

			m_closeButton.Name = "m_closeButton";
			m_closeButton.Text = "Close";
			m_closeButton.DialogResult = DialogResult.Cancel;
			m_closeButton.Location = new Point(273, 80);
			m_closeButton.Size = new Size(75, 25);

			// Enter presses Log In and Escape presses Close.
			AcceptButton = m_loginButton;
			CancelButton = m_closeButton;
			ClientSize = new Size(360, 117);
			Controls.Add(m_messageLabel);
			Controls.Add(m_loginButton);
			Controls.Add(m_closeButton);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "SignOut";
			StartPosition = FormStartPosition.CenterParent;
			Text = "Log Out";
		}
	}
}
