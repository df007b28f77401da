// What a host add-in does with the common layer's vault connection: the login dialog asks for
// user, password, server and vault (a refused sign-in is shown and the dialog asks again; Cancel
// ends), the session is printed, then the sign-out and its dialog (Log In signs in again, Close ends).
using System;
using System.Windows.Forms;
using Connectivity.Common.Vault;

static class Program
{
    [STAThread]
    static int Main()
    {
        Application.EnableVisualStyles();
        VaultCommon.Initialize();
        VaultConnectionManager manager = new VaultConnectionManager(LoginPreferences.Create());
        Console.WriteLine("Login preferences: " + LoginPreferences.FileName);
        if (!manager.SignIn(true))
        {
            Console.WriteLine("Not signed in.");
            return 1;
        }
        LoginPreferences.AppLoginPreference login = manager.LoginPreferences.CurrentLogin;
        Console.WriteLine("Signed in to vault " + login.VaultName + " on " + manager.Connection.SecurityContext.RemoteHost +
            " as " + login.UserName + " (user id " + manager.Connection.SecurityContext.UserID + ")");
        manager.SignOut(true);
        Console.WriteLine(manager.Connection.IsSignedIn() ? "Signed in again." : "Signed out.");
        return 0;
    }
}
