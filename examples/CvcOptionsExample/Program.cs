// What the native client add-in does through 037: its prompts in the shared prompt manager, the
// PS-server switch, and the options dialog (009) from CWrappedOptionDlg. With --auto the dialogs
// are clicked through as a person would (--shots DIR keeps screenshots); the settings and the
// prompt answer are then read back from the preferences file.
using System;
using System.Reflection;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.CVC.Forms;
using Connectivity.Explorer.Framework;

static class Program
{
    /// <summary>
    /// Windows Forms dialogs need a single-threaded apartment on the UI thread.
    /// </summary>
    [STAThread]
    static int Main(string[] args)
    {
        bool auto = Array.IndexOf(args, "--auto") >= 0;
        // "--shots" takes the following argument as the folder. If it is the last argument, shots
        // stays null and no screenshots are taken.
        int shotsAt = Array.IndexOf(args, "--shots");
        string shots = shotsAt >= 0 && shotsAt + 1 < args.Length ? args[shotsAt + 1] : null;
        Application.EnableVisualStyles();
        // With a handler attached, exceptions from UI event handlers are printed instead of
        // showing the default error dialog.
        Application.ThreadException += (s, e) => Console.WriteLine("Error: " + e.Exception.Message);
        Console.WriteLine("Preferences file: " + GlobalPreferences.GetFileName(""));

        // The add-in's managed half (assembly "c") is called by name, as its native part does.
        Assembly glue = Assembly.Load("c");
        Type prefPrMgr = glue.GetType("c.PrefPrMgr");
        // The prompt manager is reached only by reflection: a static Instance method with no
        // arguments, called on the type loaded by name.
        PromptManager prompts = (PromptManager)prefPrMgr.GetMethod("Instance").Invoke(null, null);
        prompts.RegisterPromptItem(new PromptItem("chkOutGetLatest", "A newer version of the file is in the vault. Get it before checking out?",
            "Check Out", "Check Out", EPromptStyle.Critical, EPromptResponse.No, EPromptResponse.None, EPromptResponse.None, EPromptInstruction.CheckForDontAskAgain));
        prompts.RegisterPromptItem(new PromptItem("chkOutProperties", "Check out the item properties too?",
            "Check Out", "Check Out Properties", EPromptStyle.Information, EPromptResponse.Yes, EPromptResponse.Yes, EPromptResponse.Cancel, EPromptInstruction.CheckForDontAskAgain));
        // The switch is set true and then false, and the prompt ids are listed after each setting,
        // so the two lines show which prompts depend on it. The switch stays false for the dialogs
        // below.
        MethodInfo setIsPSServer = prefPrMgr.GetMethod("SetIsPSServer");
        setIsPSServer.Invoke(null, new object[] { true });
        Console.WriteLine("PS server:     " + Ids(prompts));
        setIsPSServer.Invoke(null, new object[] { false });
        Console.WriteLine("not PS server: " + Ids(prompts));

        if (auto)
        {
            // The steps are queued before the modal dialog opens. Each one runs against whichever
            // form is on top at that moment, so their order must follow the dialogs as they open
            // and close. For example, the second step acts on the check-in settings dialog that
            // the first step's button opened.
            DialogDriver driver = new DialogDriver(shots);
            driver.Then(f => { driver.Shot("options"); DialogDriver.Click(f, "m_checkInCheckBox"); DialogDriver.Click(f, "m_checkInSettingsButton"); })
                .Then(f => { driver.Shot("checkin-settings"); DialogDriver.Click(f, "m_deleteCheckBox"); DialogDriver.Click(f, "m_keepCheckBox"); DialogDriver.Click(f, "m_okBtn"); })
                .Then(f => { DialogDriver.Click(f, "m_checkInOnCloseCheckBox"); DialogDriver.Click(f, "m_checkInOnCloseSettingsButton"); })
                .Then(f => { DialogDriver.Click(f, "m_deleteCheckBox"); DialogDriver.Click(f, "m_keepCheckBox"); driver.Shot("checkin-on-close-settings"); DialogDriver.Click(f, "m_okBtn"); })
                .Then(f => { DialogDriver.Click(f, "m_promptsButton"); })
                .Then(f =>
                {
                    // The first row of the prompt list is answered "No". The read-back at the end
                    // prints the stored answer of chkOutGetLatest.
                    ListView list = DialogDriver.Find<ListView>(f, "m_promptList");
                    list.Items[0].Selected = true;
                    DialogDriver.Find<ComboBox>(f, "m_answerComboBox").SelectedItem = "No";
                    driver.Shot("prompts");
                    DialogDriver.Click(f, "m_okButton");
                })
                .Then(f => { driver.Shot("options-changed"); DialogDriver.Click(f, "m_okButton"); })
                .Start();
        }

        // The static ShowDialog is invoked by name with three true flags and blocks until the
        // dialog closes; with --auto, the driver's last step presses OK.
        DialogResult result = (DialogResult)glue.GetType("CWrappedOptionDlg").GetMethod("ShowDialog")
            .Invoke(null, new object[] { true, true, true });
        Console.WriteLine("Options dialog: " + result);

        // The other setting types: a dialog for each, closed with OK.
        foreach (OptionSettingDlgType type in Enum.GetValues(typeof(OptionSettingDlgType)))
        {
            // Each enum value gets its own dialog. With --auto, a new driver with a single OK step
            // is started before ShowDialog, and its timer acts once the dialog is shown.
            using (OptionSettingsDlg dialog = new OptionSettingsDlg(type, true, true, true))
            {
                if (auto)
                    new DialogDriver(null).Then(f => DialogDriver.Click(f, "m_okBtn")).Start();
                Console.WriteLine("Settings " + type + ": " + dialog.ShowDialog() + ", \"" + dialog.Text + "\"");
            }
        }

        // Read back from the file, as the next session would.
        ExplorerApp.GlobalPreferences.Load("");
        // In an --auto run, the steps ticked the suppress, delete and keep boxes for both check-in
        // and check-in on close, so these six values show whether the dialogs saved those clicks.
        Console.WriteLine("Suppress check-in dialog:             " + SuppressCheckInDialog.SuppressSetting);
        Console.WriteLine("  keep files checked out:             " + SuppressCheckInDialog.KeepCheckedOutSetting);
        Console.WriteLine("  delete working copy:                " + SuppressCheckInDialog.DeleteWorkingCopy);
        Console.WriteLine("Suppress check-in dialog on close:    " + SuppressCheckInDialogOnFileClose.SuppressSetting);
        Console.WriteLine("  keep files checked out:             " + SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting);
        Console.WriteLine("  delete working copy:                " + SuppressCheckInDialogOnFileClose.DeleteWorkingCopy);
        // A new manager reads the reloaded preferences. The item is registered with empty texts,
        // and its UserResponse afterwards is printed as the stored answer.
        PromptManager reread = new PromptManager("VaultClient", ExplorerApp.GlobalPreferences);
        PromptItem item = new PromptItem("chkOutGetLatest", "", "", "", EPromptStyle.Critical, EPromptResponse.No, EPromptResponse.None, EPromptResponse.None, EPromptInstruction.CheckForDontAskAgain);
        reread.RegisterPromptItem(item);
        Console.WriteLine("Stored answer of chkOutGetLatest:     " + item.UserResponse);
        return 0;
    }

    /// <summary>
    /// Joins the ids, each followed by a space; a manager with no items gives an empty string.
    /// </summary>
    static string Ids(PromptManager manager)
    {
        string ids = "";
        foreach (PromptItem item in manager.PromptItems)
            ids += item.Id + " ";
        return ids;
    }
}
