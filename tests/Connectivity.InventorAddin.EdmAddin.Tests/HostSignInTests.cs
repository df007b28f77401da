/*
 * Runs InventorHost.exe under mono as a separate process with the add-in and the example client
 * add-in, feeds it a script of commands on standard input and checks the text it prints. Each test
 * runs against a ClientServer that it starts and disposes. RunHost gives each run its own config
 * folder and deletes it afterwards; with a between action it pauses the script until the client
 * add-in reports a sign-in, which lets a test stop the server mid-session.
 */
using System;
using System.Diagnostics;
using System.IO;
using ClientLibraries.Tests;
using Xunit;

// 017 and the example second add-in in the host program (InventorHost.exe) as a user runs it with
// piped commands, against a server of its own with a vault: Log In (a wrong password first), Status
// and its Check connection, Log Out (also with the server gone); a recorded log in replayed.
public class HostSignInTests
{
    // Writes input; with between, waits until the host has signed in, runs it, then writes then.
    private static string RunHost(string input, Action between = null, string then = null)
    {
        string bin = AppDomain.CurrentDomain.BaseDirectory;
        string config = Path.Combine(Path.GetTempPath(), "edmhost-" + Guid.NewGuid().ToString("N"));
        // The host executable, then the add-in assemblies it loads, each quoted so that paths with
        // spaces stay whole.
        ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + Path.Combine(bin, "InventorHost.exe") + "\" \"" +
            Path.Combine(bin, "Connectivity.InventorAddin.EdmAddin.dll") + "\" \"" + Path.Combine(bin, "EdmSecurityClientAddIn.dll") + "\"");
        start.UseShellExecute = false;
        start.RedirectStandardInput = true;
        start.RedirectStandardOutput = true;
        // A fresh config home for each run, so settings saved by one run are not read by the next.
        start.EnvironmentVariables["XDG_CONFIG_HOME"] = config;
        try
        {
            using (Process host = Process.Start(start))
            {
                // The whole first script is written at once; the host reads it line by line.
                host.StandardInput.Write(input);
                string output = "";
                if (between != null)
                {
                    string line;
                    // Reads until the client add-in's sign-in line; that line is consumed but not
                    // added to output, and between still runs if the stream ends first.
                    while ((line = host.StandardOutput.ReadLine()) != null && !line.Contains("client add-in: signed in"))
                        output += line + "\n";
                    between();
                    host.StandardInput.Write(then);
                }
                // Closing input ends the script; ReadToEnd then collects everything printed up to
                // the host's exit.
                host.StandardInput.Close();
                output += host.StandardOutput.ReadToEnd();
                // Fails, with the full output as the message, if the host has not exited within 60
                // seconds.
                Assert.True(host.WaitForExit(60000), output);
                return output;
            }
        }
        finally
        {
            if (Directory.Exists(config))
                Directory.Delete(config, true);
        }
    }

    [Fact]
    public void LogInAfterARefusedPasswordThenStatusAndLogOutReachTheSecondAddIn()
    {
        using (ClientServer server = new ClientServer())
        {
            string vault = server.CreateVault("v");
            // Every login field on one line, ending with the password key; the script appends the
            // password, first "wrong", then empty.
            string login = "m_userNameTextBox=Administrator;m_serverTextBox=" + server.Host + ";m_vaultTextBox=" + vault + ";m_passwordTextBox=";
            // Log in with a wrong password, confirm the error, log in again with an empty
            // password, open Status and click Check connection, close it, log out, close the
            // message and quit.
            string output = RunHost("press Log In\n" + login + "wrong;OK\nOK\n" + login + ";OK\npress Status\ncheckConnectionLinkLabel\nOK\npress Log Out\nClose\nquit\n");

            // The refusal (the server's fault code), nothing signed in, then the dialog again.
            int refused = output.IndexOf("  301");
            Assert.True(refused > 0, output);
            int signedIn = output.IndexOf("client add-in: signed in, user id ");
            // The sign-in comes only after the login dialog is shown again following the refusal.
            Assert.True(signedIn > output.IndexOf("dialog: Log In", refused), output);
            // The client add-in reports user id 2 and this server's host from the new security
            // context.
            Assert.Contains("client add-in: signed in, user id 2 on " + server.Host, output);
            // Only the output after the Status dialog opens is searched for its labels.
            string status = output.Substring(output.IndexOf("dialog: Status"));
            Assert.Contains("serverNameLabel = " + server.Host, status);
            Assert.Contains("vaultNameLabel = " + vault, status);
            Assert.Contains("userLogonNameLabel = Administrator", status);
            Assert.Contains("checkConnectionLinkLabel = Connected", status);
            int signedOut = output.IndexOf("client add-in: signed out");
            // The sign-out event follows the Status dialog.
            Assert.True(signedOut > output.IndexOf("dialog: Status"), output);
            Assert.Contains("You are signed out of vault \"" + vault + "\" on server \"" + server.Host + "\" as \"Administrator\".", output.Substring(signedOut));
        }
    }

    [Fact]
    public void WithTheServerGoneCheckConnectionShowsNotConnectedAndLogOutEndsTheSession()
    {
        using (ClientServer server = new ClientServer())
        {
            string vault = server.CreateVault("c");
            // Logs in; once the sign-in is seen, between disposes the server, and only then are
            // Status and Log Out run.
            string output = RunHost("press Log In\nm_userNameTextBox=Administrator;m_serverTextBox=" + server.Host + ";m_vaultTextBox=" + vault + ";m_passwordTextBox=;OK\n",
                server.Dispose, "press Status\ncheckConnectionLinkLabel\nOK\npress Log Out\nClose\nquit\n");

            string status = output.Substring(output.IndexOf("dialog: Status"));
            // With the server gone, Check connection reports Not connected and the
            // contactYourSysAdminLabel is shown.
            Assert.Contains("checkConnectionLinkLabel = Not connected", status);
            Assert.Contains("contactYourSysAdminLabel", status);
            // Log Out still ends the session and prints the signed-out message.
            Assert.True(status.Contains("You are signed out of vault \"" + vault + "\""), output);
            // No line containing "error: " appears in the host's output.
            Assert.DoesNotContain("error: ", output);
        }
    }

    [Fact]
    public void ARecordedLogInReplayedSignsInAgain()
    {
        using (ClientServer server = new ClientServer())
        {
            string vault = server.CreateVault("r");
            string transcript = Path.GetTempFileName();
            try
            {
                string login = "m_userNameTextBox=Administrator;m_serverTextBox=" + server.Host + ";m_vaultTextBox=" + vault + ";m_passwordTextBox=;OK\n";
                // Records only the log in, stops, logs out, then replays the transcript and opens
                // Status.
                string output = RunHost("record " + transcript + "\npress Log In\n" + login + "stop\npress Log Out\nClose\n" +
                    "replay " + transcript + "\npress Status\nOK\nquit\n");

                // What the log in wrote to the transcript (its login; this password is empty) is what the replay signs in with.
                Assert.Contains("<UserName>Administrator</UserName><Password></Password><Server>" + server.Host + "</Server><Vault>" + vault + "</Vault>", File.ReadAllText(transcript));
                // The replay line comes after the sign-out, so the replayed change ran in a
                // signed-out host.
                int replayed = output.IndexOf("replayed 1 change(s)");
                Assert.True(replayed > output.IndexOf("client add-in: signed out"), output);
                // The last sign-in before the replay line, searching backwards, lies after the
                // sign-out, so the replay itself signed in.
                Assert.True(output.LastIndexOf("client add-in: signed in, user id 2 on " + server.Host, replayed) > output.IndexOf("client add-in: signed out"), output);
                string status = output.Substring(replayed);
                Assert.Contains("vaultNameLabel = " + vault, status);
                Assert.Contains("userLogonNameLabel = Administrator", status);
            }
            finally
            {
                File.Delete(transcript);
            }
        }
    }
}
