/*
 * Signs in to a new vault on a test server through VaultConnectionManager, then signs out. Every
 * form that appears, from login attempts to the server's error box and the sign-out notice, is
 * answered in order by one DialogDriver queue.
 */
using System;
using System.Windows.Forms;
using ClientLibraries.Tests;
using Connectivity.Common.Vault;
using Xunit;

// VaultConnectionManager against a server of its own (private MariaDB, web host on a free port),
// the login dialog filled in as a user does.
public class SignInTests
{
    /// <summary>
    /// Fails at once if the form is not the login dialog, so a queue out of step with the forms
    /// shown is caught. It then fills in the Administrator login and presses OK.
    /// </summary>
    private static void LogIn(Form dialog, ClientServer server, string vault, string password)
    {
        Assert.IsType<LoginDialog>(dialog);
        DialogDriver.Find<TextBox>(dialog, "m_userNameTextBox").Text = "Administrator";
        DialogDriver.Find<TextBox>(dialog, "m_passwordTextBox").Text = password;
        DialogDriver.Find<TextBox>(dialog, "m_serverTextBox").Text = server.Host;
        DialogDriver.Find<TextBox>(dialog, "m_vaultTextBox").Text = vault;
        DialogDriver.Click(dialog, "m_okButton");
    }

    [Fact]
    public void TheLoginDialogIsAskedAgainAfterAWrongPasswordThenSignsInAndSignsOut()
    {
        using (ClientServer server = new ClientServer())
        {
            string vault = server.CreateVault("v");
            Ui.FreshPreferencesFolder();
            Ui.Run(() =>
            {
                VaultCommon.Initialize();
                VaultConnectionManager manager = new VaultConnectionManager(LoginPreferences.Create());
                // Read inside the last handler while the sign-out form is open, then checked after
                // SignOut returns.
                string signedOutText = null;
                DialogDriver driver = new DialogDriver(null);
                // The queue order must match the forms: a wrong login, the refusal box, a second
                // login with the empty password, and the sign-out notice.
                driver.Then(f => LogIn(f, server, vault, "wrong"))
                    // The server's refusal in a message box, then the login dialog again.
                    .Then(f => { Assert.IsNotType<LoginDialog>(f); Assert.Null(manager.Connection.SecurityContext); f.Close(); })
                    .Then(f => LogIn(f, server, vault, ""))
                    .Then(f => { signedOutText = DialogDriver.Find<Label>(f, "m_messageLabel").Text; DialogDriver.Click(f, "m_closeButton"); })
                    .Start();

                // Returns only after the second login succeeds; the first refusal leaves no
                // security context.
                Assert.True(manager.SignIn(true));
                Assert.Equal(server.Host, manager.Connection.SecurityContext.RemoteHost);
                Assert.NotEmpty(manager.Connection.SecurityContext.Ticket);
                // The login used is kept for the next session.
                LoginPreferences.AppLoginPreference kept = LoginPreferences.Create().CurrentLogin;
                Assert.Equal(vault, kept.VaultName);
                Assert.Equal(server.Host, kept.Server);

                // Sign-out shows a notice naming the vault; the last handler closes it.
                Assert.True(manager.SignOut(true));
                // Assertions made inside handlers are recorded in driver.Failure, so it is checked
                // once every queued form has been handled.
                Assert.Null(driver.Failure);
                Assert.False(manager.Connection.IsSignedIn());
                Assert.Null(manager.Connection.SecurityContext);
                Assert.Contains(vault, signedOutText);
            });
        }
    }
}
