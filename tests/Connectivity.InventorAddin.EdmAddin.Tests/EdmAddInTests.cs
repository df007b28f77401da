/*
 * Loads the add-in into an in-process InventorHost.Host, presses its buttons through the host's
 * command manager and checks their state. It also checks the menus a registered client add-in
 * brings, a failed log in, and unloading and reloading. xUnit builds a new instance for each test,
 * so each test gets its own host, config folder, answer queue and timer, and Dispose unloads the
 * host and deletes the folder. A button that opens a modal dialog blocks the test inside Execute;
 * the Windows Forms timer still ticks in the dialog's message loop and hands the modal form to the
 * first queued answer.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Connectivity.InventorAddin.EdmAddin;
using Xunit;

// 017 in the host stand-in as the host program runs it: activated with a site, buttons pressed by
// name; a second add-in registers with EdmSecurity as other add-ins do. Modal dialogs are answered
// by a timer, as a user would fill them in.
public class EdmAddInTests : IDisposable
{
    /// <summary>
    /// A unique folder for each test instance, used as the config home so that settings never carry
    /// over between tests.
    /// </summary>
    private readonly string m_dir = Path.Combine(Path.GetTempPath(), "edmaddin-" + Guid.NewGuid().ToString("N"));
    private readonly StringWriter m_output = new StringWriter();
    private readonly InventorHost.Host m_host;
    private readonly ClientAddIn m_client = new ClientAddIn();
    /// <summary>
    /// Answers for modal dialogs, used in order; an answer returns false to wait for a later form.
    /// </summary>
    private readonly Queue<Func<Form, bool>> m_answers = new Queue<Func<Form, bool>>();
    /// <summary>
    /// A Windows Forms timer, so Tick runs on the UI thread and also fires while a modal dialog's
    /// loop runs.
    /// </summary>
    private readonly Timer m_timer = new Timer { Interval = 100 };

    public EdmAddInTests()
    {
        // Set before the host is built, so the add-in keeps its settings inside m_dir.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", m_dir);
        m_host = new InventorHost.Host(m_output);
        m_timer.Tick += (s, e) =>
        {
            Form modal = null;
            // Keeps the last modal form found in OpenForms.
            foreach (Form f in Application.OpenForms)
                if (f.Modal)
                    modal = f;
            // The head answer is tried every 100 ms and stays queued until it accepts a form.
            if (modal != null && m_answers.Count > 0 && m_answers.Peek()(modal))
                m_answers.Dequeue();
        };
        m_timer.Start();
        m_host.Activate(new AddInServer());
    }

    public void Dispose()
    {
        m_host.Unload();
        m_timer.Dispose();
        if (Directory.Exists(m_dir))
            Directory.Delete(m_dir, true);
    }

    private Inventor.ButtonDefinition Button(string name)
    {
        return m_host.Application.CommandManager.ControlDefinitions[name];
    }

    private bool HasPopup(string menu)
    {
        foreach (Inventor.CommandBarControl ctl in m_host.Application.UserInterfaceManager.CommandBars[menu].Controls)
            if (ctl.InternalName == "DMServerPopUp")
                return true;
        return false;
    }

    /// <summary>
    /// Sets the text of a private TextBox field of the form, found by name through reflection, as a
    /// user typing into it would.
    /// </summary>
    private static void Fill(Form f, string field, string value)
    {
        ((TextBox)f.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f)).Text = value;
    }

    [Fact]
    public void ActivationMakesTheButtonsAndARegisteredAddInBringsTheMenu()
    {
        Assert.True(Button("LoginCmdIntName").Enabled);
        Assert.False(Button("LogoutCmdIntName").Enabled);
        Assert.False(Button("StatusCmdIntName").Enabled);
        Assert.Equal("Log In...", Button("LoginCmdIntName").DisplayName);
        // No DMServerPopUp yet: the menu appears only once another add-in registers with
        // EdmSecurity.
        Assert.False(HasPopup("PartFileMenu"));

        m_host.Activate(m_client);

        foreach (string menu in new[] { "AppFileMenu", "AssemblyFileMenu", "PartFileMenu", "PresentationFileMenu", "DrawingMangerFileMenu" })
        {
            Inventor.CommandBarControls controls = m_host.Application.UserInterfaceManager.CommandBars[menu].Controls;
            // Put in front of the projects command.
            Assert.Equal(controls["AppProjectsCmd"].index - 1, controls["DMServerPopUp"].index);
            // In each of the five file menus the popup holds three controls.
            Assert.Equal(3, controls["DMServerPopUp"].CommandBar.Controls.Count);
        }

        // Deactivating the only registered client add-in takes the popup away again.
        m_client.Deactivate();
        Assert.False(HasPopup("AppFileMenu"));
    }

    [Fact]
    public void LogInToAServerThatDoesNotAnswerIsRefusedAndNobodyIsSignedIn()
    {
        m_host.Activate(m_client);
        List<string> seen = new List<string>();
        // The first answer waits for the LoginDialog and submits an address on port 1, where no
        // server answers.
        m_answers.Enqueue(f =>
        {
            if (f.GetType().Name != "LoginDialog")
                return false;
            Fill(f, "m_userNameTextBox", "Administrator");
            Fill(f, "m_passwordTextBox", "wrong");
            Fill(f, "m_serverTextBox", "127.0.0.1:1");
            Fill(f, "m_vaultTextBox", "Vault");
            f.DialogResult = DialogResult.OK;
            return true;
        });
        // The failure message, then the login dialog again: cancelled.
        m_answers.Enqueue(f => { seen.Add(f.Text); f.DialogResult = DialogResult.OK; return true; });
        // seen[0] gets the message box text and seen[1] the type of the next dialog, which is
        // cancelled to end the command.
        m_answers.Enqueue(f => { seen.Add(f.GetType().Name); f.DialogResult = DialogResult.Cancel; return true; });

        // Execute returns once the modal dialogs have been answered and closed.
        Assert.True(Button("LoginCmdIntName").Execute());

        Assert.Equal("LoginDialog", seen[1]);
        Assert.False(EdmSecurity.Instance.IsSignedIn());
        // No sign-in event reached the client add-in.
        Assert.Empty(m_client.Events);
        Assert.True(Button("LoginCmdIntName").Enabled);
        Assert.False(Button("StatusCmdIntName").Enabled);
        Assert.False(Button("LoginCmdIntName").Pressed);
        // Disabled until signed in: the host refuses the click.
        Assert.False(Button("LogoutCmdIntName").Execute());
    }

    [Fact]
    public void DeactivationUnhooksTheButtonsAndAReactivationWorks()
    {
        // After Unload the button's handler is unhooked: pressing it opens no dialog, so the
        // queued answer never runs.
        m_host.Unload();
        int pressed = 0;
        m_answers.Enqueue(f => { pressed++; f.DialogResult = DialogResult.Cancel; return true; });
        Button("LoginCmdIntName").Execute();
        Assert.Equal(0, pressed);

        // A new session of the add-in in the same process (the add-in manager reloading it).
        Inventor.Application second = new Inventor.Application();
        AddInServer again = new AddInServer();
        // Activates a fresh AddInServer on a new Application through a site, as a reload in the
        // same process would.
        again.Activate(new Inventor.ApplicationAddInSite(second), true);
        // The login button is enabled again, so activation works a second time in the same
        // process.
        Assert.True(second.CommandManager.ControlDefinitions["LoginCmdIntName"].Enabled);
        again.Deactivate();
    }

    /// <summary>
    /// A minimal second add-in that registers with EdmSecurity under a fixed id and records sign-in
    /// and sign-out events in Events.
    /// </summary>
    public class ClientAddIn : Inventor.ApplicationAddInServer
    {
        private static readonly Guid Id = new Guid("3F2A7C1E-9B4D-4E6A-8C5F-1D2E3F4A5B6C");
        public readonly List<string> Events = new List<string>();

        public void Activate(Inventor.ApplicationAddInSite AddInSiteObject, bool FirstTime)
        {
            // Subscribes to both events and then registers under Id; Deactivate undoes both in the
            // same order.
            EdmSecurity.Instance.EdmSignIn += OnSignIn;
            EdmSecurity.Instance.EdmSignOut += OnSignOut;
            EdmSecurity.Instance.RegisterAddin(Id, "Test client", null, false);
        }

        public void Deactivate()
        {
            EdmSecurity.Instance.EdmSignIn -= OnSignIn;
            EdmSecurity.Instance.EdmSignOut -= OnSignOut;
            EdmSecurity.Instance.UnregisterAddin(Id);
        }

        public void ExecuteCommand(int CommandID)
        {
        }

        public object Automation
        {
            get { return null; }
        }

        private void OnSignIn(object sender, EventArgs e)
        {
            // Records the user id from the security context current at sign-in.
            Events.Add("signed in " + EdmSecurity.Instance.GetEdmSecurityContext().UserID);
        }

        private void OnSignOut(object sender, EventArgs e)
        {
            Events.Add("signed out");
        }
    }
}
