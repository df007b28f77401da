/*
 * Drives the start against a private server. CreateVault signs in over SOAP and adds a vault under
 * the returned ticket. The test then signs in with a wrong password, which must show one box and
 * leave no security context. The right password sets the context and opens the main window showing
 * the user and the vault. Closing that window raises application exit and clears the context.
 */
using System;
using System.Windows.Forms;
using ClientLibraries.Tests;
using Connectivity.Application.VaultBase;
using Connectivity.Explorer;
using Connectivity.Explorer.Framework;
using Xunit;

// The start's sign-in against a server of its own (private MariaDB, web host on a free port).
public class SignInTests
{
	// Closes the message boxes the sign-in shows (its refusal), as a person would, and counts them.
	private static int AnswerBoxes(Action action)
	{
		int answered = 0;
		Timer timer = new Timer();
		timer.Interval = 300;
		// Ticks run on the UI thread while the action's modal loop pumps messages, so each tick
		// closes at most one modal form.
		timer.Tick += delegate
		{
			foreach (Form form in Application.OpenForms)
			{
				if (form.Modal)
				{
					answered++;
					form.Close();
					// Returning right after Close keeps the loop from going on over OpenForms once
					// Close has changed it.
					return;
				}
			}
		};
		timer.Start();
		try
		{
			action();
		}
		finally
		{
			// Stopped in finally so a failing action leaves no timer closing later tests' dialogs.
			timer.Stop();
		}
		return answered;
	}

	private static string CreateVault(ClientServer server)
	{
		string name = server.SystemDatabase + "v";
		string signIn = server.Soap("SecurityService.asmx", "http://AutodeskDM/Services/Security/01/02/2007/", "SignIn2",
			"<userName>Administrator</userName><userPassword></userPassword>");
		// Adding 9, the length of "</UserId>", to end makes the substring run from "<Ticket>"
		// through that closing tag.
		int start = signIn.IndexOf("<Ticket>"), end = signIn.IndexOf("</UserId>");
		string header = "<SecurityHeader xmlns=\"http://AutodeskDM/Services/KnowledgeVault/01/02/2007/\">" + signIn.Substring(start, end + 9 - start) + "</SecurityHeader>";
		string answer = server.Soap("KnowledgeVaultService.asmx", "http://AutodeskDM/Services/KnowledgeVault/01/02/2007/", "AddKnowledgeVault",
			"<vaultName>" + name + "</vaultName>", header);
		Assert.DoesNotContain("Fault>", answer);
		return name;
	}

	[Fact]
	public void SignInIsRefusedWithAWrongPasswordAndOpensTheMainWindowWithTheRightOne()
	{
		using (ClientServer server = new ClientServer())
		{
			string vault = CreateVault(server);
			Ui.Run(() =>
			{
				ExplorerStart start = new ExplorerStart();
				start.Initialize();
				// Starts true so the assertion below proves SignIn really returned false.
				bool refused = true;
				Assert.Equal(1, AnswerBoxes(() => refused = start.SignIn(server.Host, vault, "Administrator", "wrong")));
				Assert.False(refused);
				Assert.Null(VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext);

				Assert.True(start.SignIn(server.Host, vault, "Administrator", ""));
				Assert.Equal(server.Host, VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext.RemoteHost);
				start.LoadPlugins();
				ExplorerForm form = null;
				// Boxes shown while the window is built are closed as well, without being counted.
				AnswerBoxes(() => form = start.CreateMainWindow());
				form.Show();
				Assert.Same(form, ExplorerApp.Application.ExplorerForm);
				Assert.Equal("Administrator @ " + server.Host, form.ExplorerStatusBar.Panels.User.Text);
				Assert.Contains(vault, ExplorerApp.Application.Title);

				bool exited = false;
				ExplorerApp.Application.ApplicationExit += delegate { exited = true; };
				form.Close();
				Assert.True(exited);
				Assert.Null(VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext);
				form.Dispose();
			});
		}
	}
}
