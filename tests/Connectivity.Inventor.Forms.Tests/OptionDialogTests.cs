/*
 * Drives the option dialogs on a UI thread with a DialogDriver whose queued steps each act on the
 * next form that opens, then reloads the preferences to check what the dialogs stored. The first
 * test goes through the settings dialog of all five settings types and the prompts dialog and
 * confirms. The second cancels a settings dialog and the option dialog and checks that the stored
 * values stay. The three arrays run parallel by settings type: category i, the key behind its keep
 * box, and in Pairs the check box and button names at 2i and 2i+1.
 */
using System;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Inventor.Forms;
using Xunit;

namespace Connectivity.Inventor.Forms.Tests
{
    public class OptionDialogTests
    {
        static readonly string[] Categories = { "CheckInDialogOptions", "CheckInDialogOnFileCloseOptions", "CheckOutDialogOptions", "CheckOutDialogOnFileOpenOptions", "UndoCheckOutDialogOptions" };
        /// <summary>
        /// The key that m_keepCheckBox writes in each category; it differs by settings type.
        /// </summary>
        static readonly string[] FirstBoxKeys = { "KeepFilesCheckedOut", "KeepFilesCheckedOut", "GetLatestVersion", "GetLatestVersion", "ReplaceWorkingCopy" };
        /// <summary>
        /// For settings type i, the check box at 2 * i turns suppression on and enables the button
        /// at 2 * i + 1, which opens that type's settings dialog.
        /// </summary>
        static readonly string[] Pairs = { "m_checkInCheckBox", "m_checkInBtn", "m_checkInCloseCheckBox", "m_checkInCloseBtn", "m_checkOutCheckBox", "m_checkOutBtn",
            "m_checkOutOpenCheckBox", "m_checkOutOpenBtn", "m_undoCheckOutCheckBox", "m_undoCheckOutBtn" };

        [Fact]
        public void EverySettingsTypeAndThePromptAnswerAreSavedThroughTheOptionDialog()
        {
            Ui.FreshPreferencesFolder();
            ExplorerApp.GlobalPreferences.Load("");
            ExplorerApp.Instance.DialogHelpNamespace = "vault.chm";
            OptionHelpProvider.HelpNamespace = "options.chm";
            // Registers the prompt so the prompts dialog lists a row whose Tag has this Id.
            InventorVaultPromptMgr.PromptManager.RegisterPromptItem(new PromptItem("undoChkOutLatest", "Replace the working copy?", "Undo Check Out", "Replace",
                EPromptStyle.Critical, EPromptResponse.No, EPromptResponse.None, EPromptResponse.None, EPromptInstruction.CheckForDontAskAgain));
            // The keep box's starting value for each type, so that the saved value can be checked
            // as its toggle.
            bool[] firstBoxBefore = new bool[5];
            string helpWhilePrompts = null;
            DialogResult result = DialogResult.None;
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                driver.Then(f => DialogDriver.Click(f, "m_largeIconsCheckBox"));
                for (int i = 0; i < 5; i++)
                {
                    // A copy for each pass: the steps run after the loop has ended, when i is 5
                    // and Pairs[2 * i] would be out of range.
                    int type = i;
                    driver.Then(f =>
                    {
                        // The settings button stays disabled until its suppression check box is
                        // clicked.
                        Assert.False(DialogDriver.Find<Button>(f, Pairs[2 * type + 1]).Enabled);
                        DialogDriver.Click(f, Pairs[2 * type]);
                        DialogDriver.Click(f, Pairs[2 * type + 1]);
                    })
                    .Then(f =>
                    {
                        firstBoxBefore[type] = DialogDriver.Find<CheckBox>(f, "m_keepCheckBox").Checked;
                        // Direct parents stays disabled until include parents is checked, so it
                        // has to be clicked after m_parentsCheckBox.
                        Assert.False(DialogDriver.Find<CheckBox>(f, "m_directParentsCheckBox").Enabled);
                        DialogDriver.Click(f, "m_keepCheckBox");
                        DialogDriver.Click(f, "m_parentsCheckBox");
                        DialogDriver.Click(f, "m_directParentsCheckBox");
                        DialogDriver.Click(f, "m_okBtn");
                    });
                }
                driver.Then(f => DialogDriver.Click(f, "m_promptsBtn"))
                    .Then(f =>
                    {
                        // Read while the prompts dialog is open; once the dialogs close, the help
                        // namespace must be back to vault.chm.
                        helpWhilePrompts = ExplorerApp.Instance.DialogHelpNamespace;
                        foreach (ListViewItem row in DialogDriver.Find<ListView>(f, "m_promptList").Items)
                            row.Selected = ((PromptItem)row.Tag).Id == "undoChkOutLatest";
                        DialogDriver.Find<ComboBox>(f, "m_answerComboBox").SelectedItem = "Yes";
                        DialogDriver.Click(f, "m_okButton");
                    })
                    .Then(f => DialogDriver.Click(f, "m_okBtn"))
                    .Start();
                // Start comes before ShowDialog, which blocks until the driver's last step presses
                // OK.
                result = new OptionDlg().ShowDialog();
                // Failure holds any exception raised in a step; null means every step ran.
                Assert.Null(driver.Failure);
            });

            Assert.Equal(DialogResult.OK, result);
            Assert.Equal("options.chm", helpWhilePrompts);
            Assert.Equal("vault.chm", ExplorerApp.Instance.DialogHelpNamespace);
            // A new GlobalPreferences read from disk, so the checks see what was saved rather than
            // state held in memory.
            GlobalPreferences file = new GlobalPreferences();
            file.Load("");
            Assert.True(file.Get("GeneralOptions", "UseLargeStatusIcons", false));
            for (int i = 0; i < 5; i++)
            {
                Assert.True(file.Get(Categories[i], "Suppressed", false), Categories[i]);
                // The default is the old value, so a key that was never written fails this check;
                // only a saved toggle passes.
                Assert.Equal(!firstBoxBefore[i], file.Get(Categories[i], FirstBoxKeys[i], firstBoxBefore[i]));
                Assert.True(file.Get(Categories[i], "IncludeParents", false), Categories[i]);
                Assert.True(file.Get(Categories[i], "DirectParentsOnly", false), Categories[i]);
            }
            // The prompt answer is stored under InventorVault, keyed by the prompt's Id.
            Assert.Equal("Yes", file.Get("InventorVault", "undoChkOutLatest", ""));
        }

        [Fact]
        public void SettingsCancelAndOptionsCancelKeepTheStoredValues()
        {
            Ui.FreshPreferencesFolder();
            ExplorerApp.GlobalPreferences.Load("");
            // Both parent options are stored as on, so the settings dialog opens with direct
            // parents checked and enabled.
            SuppressCheckOutDialog.IncludeParents = true;
            SuppressCheckOutDialog.DirectParentsOnly = true;
            ExplorerApp.GlobalPreferences.Save("");
            bool directShown = false, directEnabled = false, deleteVisible = true, createEnabled = true;
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                driver.Then(f =>
                {
                    directShown = DialogDriver.Find<CheckBox>(f, "m_directParentsCheckBox").Checked;
                    directEnabled = DialogDriver.Find<CheckBox>(f, "m_directParentsCheckBox").Enabled;
                    deleteVisible = DialogDriver.Find<CheckBox>(f, "m_deleteCheckBox").Visible;
                    createEnabled = DialogDriver.Find<CheckBox>(f, "m_createCheckBox").Enabled;
                    // Unchecks include parents and then cancels; the stored IncludeParents must
                    // stay true.
                    DialogDriver.Click(f, "m_parentsCheckBox");
                    DialogDriver.Click(f, "m_cancelBtn");
                }).Start();
                // For the check-out type the dialog hides the delete box and disables the create
                // box, as the asserts below require.
                new OptionSettingsDlg(OptionSettingDlgType.CheckOutDlg).ShowDialog();
                Assert.Null(driver.Failure);

                // A second driver with its own step for the option dialog.
                driver = new DialogDriver(null);
                driver.Then(f => { DialogDriver.Click(f, "m_largeIconsCheckBox"); DialogDriver.Click(f, "m_cancelBtn"); }).Start();
                new OptionDlg().ShowDialog();
                Assert.Null(driver.Failure);
            });

            Assert.True(directShown && directEnabled);
            Assert.False(deleteVisible);
            Assert.False(createEnabled);
            Assert.True(SuppressCheckOutDialog.IncludeParents);
            // Cancelling the option dialog leaves the large icons option off, although its box was
            // clicked.
            Assert.False(GeneralOptions.UseLargeStatusIcons);
        }
    }
}
