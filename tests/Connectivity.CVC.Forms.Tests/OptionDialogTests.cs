/*
 * UI tests for OptionDlg and OptionSettingsDlg. A DialogDriver queues steps with Then, which run
 * in order against the dialogs as they open; Start arms it before the blocking ShowDialog call.
 * Each test first gets a fresh preferences folder and loads ExplorerApp's preferences. Afterwards
 * it reads the stored values back through a separate GlobalPreferences to check what was saved.
 * Steps throw inside the dialog flow, so each test asserts that driver.Failure stayed null.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using Connectivity.Common;
using Connectivity.CVC.Forms;
using Connectivity.Explorer.Framework;
using Xunit;

namespace Connectivity.CVC.Forms.Tests
{
    public class OptionDialogTests
    {
        /// <summary>
        /// A new instance, so assertions see what Load brings back rather than ExplorerApp's
        /// in-memory settings.
        /// </summary>
        static GlobalPreferences ReadFile()
        {
            GlobalPreferences prefs = new GlobalPreferences();
            prefs.Load("");
            return prefs;
        }

        [Fact]
        public void OptionDlgSavesBothCheckInSettingsAndThePromptAnswerToTheFile()
        {
            // A fresh folder keeps settings saved by an earlier test out of this one.
            Ui.FreshPreferencesFolder();
            ExplorerApp.GlobalPreferences.Load("");
            // Registered so that chkOutGetLatest appears in the prompts list; the test later
            // changes its answer to Yes.
            InventorVaultPromptMgr.PromptManager.RegisterPromptItem(new PromptItem("chkOutGetLatest", "Get the newer version first?", "Check Out", "Check Out",
                EPromptStyle.Critical, EPromptResponse.No, EPromptResponse.None, EPromptResponse.None, EPromptInstruction.CheckForDontAskAgain));
            DialogResult result = DialogResult.None;
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                // Ticking check-in suppression and opening its settings makes the next step act on
                // the settings dialog.
                driver.Then(f => { DialogDriver.Click(f, "m_checkInCheckBox"); DialogDriver.Click(f, "m_checkInSettingsButton"); })
                    .Then(f =>
                    {
                        // Delete is on by default and locks keep until it is cleared.
                        Assert.False(DialogDriver.Find<CheckBox>(f, "m_keepCheckBox").Enabled);
                        // Clearing delete enables keep, and ticking keep then disables delete, so
                        // the two never stay on together.
                        DialogDriver.Click(f, "m_deleteCheckBox");
                        DialogDriver.Click(f, "m_keepCheckBox");
                        Assert.False(DialogDriver.Find<CheckBox>(f, "m_deleteCheckBox").Enabled);
                        DialogDriver.Click(f, "m_okBtn");
                    })
                    .Then(f => { DialogDriver.Click(f, "m_checkInOnCloseCheckBox"); DialogDriver.Click(f, "m_checkInOnCloseSettingsButton"); })
                    .Then(f => DialogDriver.Click(f, "m_okBtn"))
                    .Then(f => DialogDriver.Click(f, "m_promptsButton"))
                    .Then(f =>
                    {
                        foreach (ListViewItem row in DialogDriver.Find<ListView>(f, "m_promptList").Items)
                            row.Selected = ((PromptItem)row.Tag).Id == "chkOutGetLatest";
                        DialogDriver.Find<ComboBox>(f, "m_answerComboBox").SelectedItem = "Yes";
                        // This OK closes the prompts dialog; the next step's OK closes OptionDlg
                        // itself.
                        DialogDriver.Click(f, "m_okButton");
                    })
                    .Then(f => DialogDriver.Click(f, "m_okButton"))
                    .Start();
                result = new OptionDlg(true, true, true).ShowDialog();
                Assert.Null(driver.Failure);
            });

            Assert.Equal(DialogResult.OK, result);
            GlobalPreferences file = ReadFile();
            // Each default passed to Get is the opposite of the expected value, so a key that was
            // never written fails.
            Assert.True(file.Get("CheckInDialogOptions", "Suppressed", false));
            Assert.True(file.Get("CheckInDialogOptions", "KeepFilesCheckedOut", false));
            Assert.False(file.Get("CheckInDialogOptions", "DeleteWorkingCopy", true));
            Assert.True(file.Get("CheckInDialogOnFileCloseOptions", "Suppressed", false));
            Assert.True(file.Get("CheckInDialogOnFileCloseOptions", "DeleteWorkingCopy", false));
            Assert.Equal("Yes", file.Get("VaultClient", "chkOutGetLatest", ""));
        }

        [Fact]
        public void CancelReloadsTheSavedSettingsAndEachSettingsTypeShowsTheStoredValues()
        {
            Ui.FreshPreferencesFolder();
            ExplorerApp.GlobalPreferences.Load("");
            // Saved before the dialog opens, so keep is already on disk for the on-close settings
            // type.
            SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting = true;
            ExplorerApp.GlobalPreferences.Save("");
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                // Apply saves the first tick; the second tick is followed by Cancel.
                driver.Then(f => { DialogDriver.Click(f, "m_checkInCheckBox"); DialogDriver.Click(f, "m_applyButton"); DialogDriver.Click(f, "m_checkInOnCloseCheckBox"); DialogDriver.Click(f, "m_cancelButton"); }).Start();
                new OptionDlg(true, true, true).ShowDialog();
                Assert.Null(driver.Failure);

                // Opens the settings dialog once per enum value and reads its checkboxes before
                // pressing OK.
                foreach (OptionSettingDlgType type in Enum.GetValues(typeof(OptionSettingDlgType)))
                {
                    bool keep = false, delete = false, deleteEnabled = true;
                    driver = new DialogDriver(null);
                    driver.Then(f =>
                    {
                        keep = DialogDriver.Find<CheckBox>(f, "m_keepCheckBox").Checked;
                        delete = DialogDriver.Find<CheckBox>(f, "m_deleteCheckBox").Checked;
                        deleteEnabled = DialogDriver.Find<CheckBox>(f, "m_deleteCheckBox").Enabled;
                        DialogDriver.Click(f, "m_okBtn");
                    }).Start();
                    // Deleting the local copy not supported: on close only keep is read.
                    new OptionSettingsDlg(type, true, true, false).ShowDialog();
                    Assert.Null(driver.Failure);
                    // On close, keep comes from the saved setting and delete is off and disabled.
                    // The check-in type shows delete on, and any other type shows neither box
                    // ticked.
                    if (type == OptionSettingDlgType.CheckInDlgOnFileClose)
                        Assert.True(keep && !delete && !deleteEnabled, type.ToString());
                    else if (type == OptionSettingDlgType.CheckInDlg)
                        Assert.True(!keep && delete, type.ToString());
                    else
                        Assert.True(!keep && !delete, type.ToString());
                }
            });

            // Apply saved the first box; Cancel dropped the second.
            GlobalPreferences file = ReadFile();
            Assert.True(file.Get("CheckInDialogOptions", "Suppressed", false));
            Assert.False(file.Get("CheckInDialogOnFileCloseOptions", "Suppressed", false));
            // Cancel reloaded the saved settings, so the in-memory on-close suppression is off
            // again.
            Assert.False(SuppressCheckInDialogOnFileClose.SuppressSetting);
        }

        [Fact]
        public void WrappedOptionDlgShowsOneDialogAndPrefPrMgrKeepsItsPromptsAcrossServerKinds()
        {
            Ui.FreshPreferencesFolder();
            ExplorerApp.GlobalPreferences.Load("");
            // Loaded by name, with its types and methods reached only through reflection.
            Assembly glue = Assembly.Load("c");
            Type prefPrMgr = glue.GetType("c.PrefPrMgr");
            PromptManager prompts = (PromptManager)prefPrMgr.GetMethod("Instance").Invoke(null, null);
            Assert.Same(InventorVaultPromptMgr.PromptManager, prompts);
            PromptItem properties = new PromptItem("chkOutProperties", "Check out the properties too?", "Check Out", "Properties",
                EPromptStyle.Information, EPromptResponse.Yes, EPromptResponse.Yes, EPromptResponse.Cancel, EPromptInstruction.CheckForDontAskAgain);
            prompts.RegisterPromptItem(properties);
            // Prompts registered while SetIsPSServer is true vanish when it is false and return
            // when it is true again.
            MethodInfo setIsPSServer = prefPrMgr.GetMethod("SetIsPSServer");
            setIsPSServer.Invoke(null, new object[] { true });
            Assert.Same(properties, prompts.GetPromptItem("chkOutProperties"));
            setIsPSServer.Invoke(null, new object[] { false });
            Assert.Null(prompts.GetPromptItem("chkOutProperties"));
            setIsPSServer.Invoke(null, new object[] { true });
            Assert.Same(properties, prompts.GetPromptItem("chkOutProperties"));

            MethodInfo showDialog = glue.GetType("CWrappedOptionDlg").GetMethod("ShowDialog");
            Form first = null, second = null;
            object result1 = null, result2 = null;
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                driver.Then(f => { first = f; DialogDriver.Click(f, "m_okButton"); }).Start();
                result1 = showDialog.Invoke(null, new object[] { true, true, true });
                driver = new DialogDriver(null);
                driver.Then(f => { second = f; DialogDriver.Click(f, "m_cancelButton"); }).Start();
                result2 = showDialog.Invoke(null, new object[] { false, false, false });
                Assert.Null(driver.Failure);
            });
            Assert.IsType<OptionDlg>(first);
            // Both calls show the same form instance, once closed with OK and once with Cancel.
            Assert.Same(first, second);
            Assert.Equal(DialogResult.OK, result1);
            Assert.Equal(DialogResult.Cancel, result2);
        }
    }
}
