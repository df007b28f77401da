// What the 3D CAD host add-in does with 027: its help file, a prompt in the shared prompt
// manager, and the options dialog. With --auto every option and each of the five settings
// dialogs is changed and the prompt's answer set, as a person would (--shots DIR keeps
// screenshots); the values are then read back from the preferences file.
using System;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Inventor.Forms;

/// <summary>
/// --auto drives every dialog with queued clicks. Without it the options dialog stays open until a
/// person closes it.
/// </summary>
static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        bool auto = Array.IndexOf(args, "--auto") >= 0;
        int shotsAt = Array.IndexOf(args, "--shots");
        // The screenshot folder is the argument after --shots. If --shots is missing or is the
        // last argument, shots stays null.
        string shots = shotsAt >= 0 && shotsAt + 1 < args.Length ? args[shotsAt + 1] : null;
        Application.EnableVisualStyles();
        // With this handler attached, an exception thrown on the UI thread while a dialog runs is
        // printed and the message loop goes on, instead of Windows Forms showing its own error
        // dialog.
        Application.ThreadException += (s, e) => Console.WriteLine("Error: " + e.Exception.Message);
        Console.WriteLine("Preferences file: " + GlobalPreferences.GetFileName(""));

        // DialogHelpNamespace is printed again while the prompts dialog is open and after the
        // options dialog closes, so any change those dialogs make to it shows in the output.
        ExplorerApp.Instance.DialogHelpNamespace = "vault.chm";
        OptionHelpProvider.HelpNamespace = "options.chm";
        // Registering the prompt here gives the prompts dialog an entry to list, with No as its
        // default answer. The same id is registered again at the end to read the stored answer.
        InventorVaultPromptMgr.PromptManager.RegisterPromptItem(new PromptItem("undoChkOutLatest",
            "Undo the check out and replace the working copy with the latest version?", "Undo Check Out", "Replace File",
            EPromptStyle.Critical, EPromptResponse.No, EPromptResponse.None, EPromptResponse.None, EPromptInstruction.CheckForDontAskAgain));

        if (auto)
        {
            // Then only queues steps that each act on a form. Start runs once the chain is built
            // and before ShowDialog below, which does not return until the options dialog closes.
            DialogDriver driver = new DialogDriver(shots);
            driver.Then(f => { driver.Shot("options"); DialogDriver.Click(f, "m_largeIconsCheckBox"); });
            // Each pair is a check box and the button that opens its settings dialog. For example,
            // i = 0 takes the check in pair and i = 8 the undo check out pair.
            string[] pairs = { "m_checkInCheckBox", "m_checkInBtn", "m_checkInCloseCheckBox", "m_checkInCloseBtn", "m_checkOutCheckBox", "m_checkOutBtn",
                "m_checkOutOpenCheckBox", "m_checkOutOpenBtn", "m_undoCheckOutCheckBox", "m_undoCheckOutBtn" };
            for (int i = 0; i < pairs.Length; i += 2)
            {
                // The pair and flag are copied into locals because the lambdas run later. By then
                // the shared loop variable i has reached 10, and indexing pairs with it would
                // fail.
                string check = pairs[i], button = pairs[i + 1];
                bool first = i == 0;
                // Each pair gets two steps: one on the options dialog opens the settings dialog,
                // and the next acts in that settings dialog and closes it with OK.
                driver.Then(f => { DialogDriver.Click(f, check); DialogDriver.Click(f, button); })
                    .Then(f =>
                    {
                        // Flip the first box, include parents and take direct parents only.
                        DialogDriver.Click(f, "m_keepCheckBox");
                        DialogDriver.Click(f, "m_parentsCheckBox");
                        DialogDriver.Click(f, "m_directParentsCheckBox");
                        // first is true only for i = 0, so only the check in settings dialog gets
                        // a screenshot.
                        if (first)
                            driver.Shot("checkin-settings");
                        DialogDriver.Click(f, "m_okBtn");
                    });
            }
            driver.Then(f => DialogDriver.Click(f, "m_promptsBtn"))
                .Then(f =>
                {
                    Console.WriteLine("Help file while the prompts are configured: " + ExplorerApp.Instance.DialogHelpNamespace);
                    DialogDriver.Find<ListView>(f, "m_promptList").Items[0].Selected = true;
                    DialogDriver.Find<ComboBox>(f, "m_answerComboBox").SelectedItem = "Yes";
                    driver.Shot("prompts");
                    DialogDriver.Click(f, "m_okButton");
                })
                .Then(f => { driver.Shot("options-changed"); DialogDriver.Click(f, "m_okBtn"); })
                .Start();
        }

        using (OptionDlg dialog = new OptionDlg())
            Console.WriteLine("Options dialog: " + dialog.ShowDialog());
        Console.WriteLine("Help file afterwards: " + ExplorerApp.Instance.DialogHelpNamespace);

        // Read back from the file, as the next session would.
        ExplorerApp.GlobalPreferences.Load("");
        Console.WriteLine("Large status icons:        " + GeneralOptions.UseLargeStatusIcons);
        Console.WriteLine("Check in:                  suppressed " + SuppressCheckInDialog.SuppressSetting + ", keep checked out " + SuppressCheckInDialog.KeepCheckedOutSetting
            + ", parents " + SuppressCheckInDialog.IncludeParents + ", direct parents only " + SuppressCheckInDialog.DirectParentsOnly);
        Console.WriteLine("Check in on close:         suppressed " + SuppressCheckInDialogOnFileClose.SuppressSetting + ", keep checked out " + SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting
            + ", parents " + SuppressCheckInDialogOnFileClose.IncludeParents + ", direct parents only " + SuppressCheckInDialogOnFileClose.DirectParentsOnly);
        Console.WriteLine("Check out:                 suppressed " + SuppressCheckOutDialog.SuppressSetting + ", get latest " + SuppressCheckOutDialog.GetLatestVersion
            + ", parents " + SuppressCheckOutDialog.IncludeParents + ", direct parents only " + SuppressCheckOutDialog.DirectParentsOnly);
        Console.WriteLine("Check out on open:         suppressed " + SuppressCheckOutDialogOnFileOpen.SuppressSetting + ", get latest " + SuppressCheckOutDialogOnFileOpen.GetLatestVersion
            + ", parents " + SuppressCheckOutDialogOnFileOpen.IncludeParents + ", direct parents only " + SuppressCheckOutDialogOnFileOpen.DirectParentsOnly);
        Console.WriteLine("Undo check out:            suppressed " + SuppressUndoCheckOutDialog.SuppressSetting + ", replace working copy " + SuppressUndoCheckOutDialog.ReplaceWorkingCopy
            + ", parents " + SuppressUndoCheckOutDialog.IncludeParents + ", direct parents only " + SuppressUndoCheckOutDialog.DirectParentsOnly);
        // This second item has the same id and empty texts. It is registered with a new manager
        // over the reloaded preferences, not the shared one, and its UserResponse is read after
        // registering.
        PromptItem item = new PromptItem("undoChkOutLatest", "", "", "", EPromptStyle.Critical, EPromptResponse.No, EPromptResponse.None, EPromptResponse.None, EPromptInstruction.CheckForDontAskAgain);
        new PromptManager("InventorVault", ExplorerApp.GlobalPreferences).RegisterPromptItem(item);
        Console.WriteLine("Stored answer of undoChkOutLatest: " + item.UserResponse);
        return 0;
    }
}
