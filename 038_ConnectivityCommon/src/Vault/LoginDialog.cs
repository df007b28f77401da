/*
 * Builds a fixed-size sign-in form in code. Its fields start from the connection's current login,
 * except the password, which always starts blank. The caller reads what was entered through
 * read-only properties once ShowDialog returns. AddField stacks the rows top to bottom by moving a
 * shared y offset down, so the check boxes, the buttons and the client height all follow from the
 * fields before them. Checking the anonymous box disables the user name and password boxes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common.Vault
{
	/// <summary>
	/// Asks for the user name, password, server and vault of a sign-in, starting from the current
	/// login; the anonymous (read-only) check box shows only when the connection allows it.
	/// </summary>
	public class LoginDialog : CommonDialog
	{
		private TextBox m_userNameTextBox;
		private TextBox m_passwordTextBox;
		private TextBox m_serverTextBox;
		private TextBox m_vaultTextBox;
		private CheckBox m_anonymousCheckBox;
		private CheckBox m_autologinCheckBox;
		private Button m_okButton;
		private Button m_cancelButton;
		/// <summary>
		/// Copied from the connection at construction, so a later change to AllowAnonymousLogin
		/// does not reach an open dialog.
		/// </summary>
		private bool m_allowAnonymous;

		public LoginDialog(VaultConnection connection)
		{
			LoginPreferences.AppLoginPreference login = connection.LoginPreferences.CurrentLogin;
			m_allowAnonymous = connection.AllowAnonymousLogin;
			// Top of the next row; each AddField moves it down 28, so the four fields sit at 12,
			// 40, 68 and 96, and the anonymous box gets 124.
			int y = 12;
			m_userNameTextBox = AddField("m_userNameTextBox", "User name:", login.UserName, ref y);
			m_passwordTextBox = AddField("m_passwordTextBox", "Password:", String.Empty, ref y);
			m_passwordTextBox.UseSystemPasswordChar = true;
			m_serverTextBox = AddField("m_serverTextBox", "Server:", login.Server, ref y);
			m_vaultTextBox = AddField("m_vaultTextBox", "Vault:", login.VaultName, ref y);

			m_anonymousCheckBox = new CheckBox();
			m_anonymousCheckBox.Name = "m_anonymousCheckBox";
			m_anonymousCheckBox.Text = connection.AnonymousLoginDlgCheckText;
			// A stored anonymous login is not restored when the connection no longer allows
			// anonymous sign-in.
			m_anonymousCheckBox.Checked = connection.AllowAnonymousLogin && login.Anonymous;
			m_anonymousCheckBox.Visible = connection.AllowAnonymousLogin;
			m_anonymousCheckBox.Location = new Point(100, y);
			m_anonymousCheckBox.Size = new Size(228, 20);
			m_anonymousCheckBox.CheckedChanged += new EventHandler(m_anonymousCheckBox_CheckedChanged);
			Controls.Add(m_anonymousCheckBox);
			// The row is kept even while the box is hidden, so the rows below it sit at the same
			// place either way.
			y += 24;

			m_autologinCheckBox = new CheckBox();
			m_autologinCheckBox.Name = "m_autologinCheckBox";
			m_autologinCheckBox.Text = "Automatically log in next session";
			m_autologinCheckBox.Checked = login.Autologin;
			m_autologinCheckBox.Location = new Point(100, y);
			m_autologinCheckBox.Size = new Size(228, 20);
			Controls.Add(m_autologinCheckBox);
			y += 32;

			m_okButton = new Button();
			m_okButton.Name = "m_okButton";
			m_okButton.Text = "OK";
			m_okButton.DialogResult = DialogResult.OK;
			m_okButton.Location = new Point(172, y);
			m_okButton.Size = new Size(75, 25);
			Controls.Add(m_okButton);

			m_cancelButton = new Button();
			m_cancelButton.Name = "m_cancelButton";
			m_cancelButton.Text = "Cancel";
			m_cancelButton.DialogResult = DialogResult.Cancel;
			m_cancelButton.Location = new Point(253, y);
			m_cancelButton.Size = new Size(75, 25);
			Controls.Add(m_cancelButton);

			AcceptButton = m_okButton;
			CancelButton = m_cancelButton;
			// The buttons' row plus 37: with the rows above, the buttons sit at 180 and the client
			// area is 340 by 217.
			ClientSize = new Size(340, y + 37);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "LoginDialog";
			StartPosition = FormStartPosition.CenterScreen;
			Text = "Log In";
			// CheckedChanged was attached after Checked was set, so it never fired for the
			// starting value; calling it here enables or disables the name and password boxes to
			// match.
			m_anonymousCheckBox_CheckedChanged(this, EventArgs.Empty);
		}

		public string UserName { get { return m_userNameTextBox.Text; } }
		public string Password { get { return m_passwordTextBox.Text; } }
		public string Server { get { return m_serverTextBox.Text; } }
		public string VaultName { get { return m_vaultTextBox.Text; } }
		/// <summary>
		/// Needs both the allowance copied at construction and the check box.
		/// </summary>
		public bool Anonymous { get { return m_allowAnonymous && m_anonymousCheckBox.Checked; } }
		public bool Autologin { get { return m_autologinCheckBox.Checked; } }

		private TextBox AddField(string name, string caption, string text, ref int y)
		{
			Label label = new Label();
			label.Text = caption;
			// The label sits 3 lower than its text box so the two texts line up.
			label.Location = new Point(12, y + 3);
			label.Size = new Size(84, 20);
			Controls.Add(label);

			TextBox textBox = new TextBox();
			textBox.Name = name;
			textBox.Text = text;
			textBox.Location = new Point(100, y);
			textBox.Size = new Size(228, 20);
			Controls.Add(textBox);
			y += 28;
			return textBox;
		}

		/// <summary>
		/// An anonymous sign-in takes no user name or password.
		/// </summary>
		private void m_anonymousCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			bool named = !m_anonymousCheckBox.Checked;
			m_userNameTextBox.Enabled = named;
			m_passwordTextBox.Enabled = named;
		}
	}
}
