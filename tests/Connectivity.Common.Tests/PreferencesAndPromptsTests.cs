/*
 * Exercises GlobalPreferences and PromptManager through their real dialogs. Each test first gets
 * an empty preferences folder from Ui.FreshPreferencesFolder. It then answers the shown form on an
 * STA thread through Ui.Run and a DialogDriver queue. Finally it checks what was kept by loading a
 * new GlobalPreferences, as the next session would. A prompt's answer goes from the dialog into
 * PromptItem.UserResponse and, when remembered, into the preferences under the manager's
 * application name, keyed by the prompt id.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Connectivity.Common;
using Xunit;

namespace Connectivity.Common.Tests
{
    public class PreferencesAndPromptsTests
    {
        /// <summary>
        /// Returns a separate instance on each call, so a second manager registers its own item
        /// rather than the one already answered. The id is what Prompt, GetPromptItem and the
        /// stored preference key all use.
        /// </summary>
        static PromptItem GetLatestPrompt()
        {
            return new PromptItem("chkOutGetLatest", "Get the newer version first?", "Check Out", "Check Out",
                EPromptStyle.CriticalHelp, EPromptResponse.No, EPromptResponse.None, EPromptResponse.None, EPromptInstruction.CheckForDontAskAgain);
        }

        [Fact]
        public void PreferenceRoundTripsThroughTheXmlFileAndLoadDropsUnsavedValues()
        {
            // The folder is kept to check where Save put the file.
            string dir = Ui.FreshPreferencesFolder();
            GlobalPreferences prefs = new GlobalPreferences();
            prefs.Set("CheckInDialogOptions", "Suppressed", true);
            prefs.Set("Product AddFiles Options", "BomTemplateName", "a <b> & \"c\"");
            // With an empty vault name the file lands at Connectivity/GlobalPreferences.xml under
            // the folder, as the next assertion checks.
            prefs.Save("");
            Assert.True(File.Exists(Path.Combine(dir, "Connectivity", "GlobalPreferences.xml")));

            GlobalPreferences reread = new GlobalPreferences();
            reread.Load("");
            Assert.True(reread.Get("CheckInDialogOptions", "Suppressed", false));
            // The value holds XML special characters, so this checks they are escaped on save and
            // restored on load.
            Assert.Equal("a <b> & \"c\"", reread.Get("Product AddFiles Options", "BomTemplateName", ""));
            // A key that was never saved yields the caller's default, here true.
            Assert.True(reread.Get("CheckInDialogOptions", "Missing", true));

            reread.Set("CheckInDialogOptions", "Suppressed", false);
            // Load() with no argument rereads the file saved above, so the unsaved false is
            // replaced by the saved true.
            reread.Load();
            Assert.True(reread.Get("CheckInDialogOptions", "Suppressed", false));

            // Another vault has its own file.
            reread.Load("Vault2");
            // No file was saved for Vault2, so the default false comes back and the earlier values
            // are gone.
            Assert.False(reread.Get("CheckInDialogOptions", "Suppressed", false));
        }

        [Fact]
        public void PromptAnsweredWithDontAskAgainIsNotAskedAgainEvenInANewSession()
        {
            Ui.FreshPreferencesFolder();
            GlobalPreferences prefs = new GlobalPreferences();
            PromptManager manager = new PromptManager("VaultClient", prefs);
            manager.RegisterPromptItem(GetLatestPrompt());
            // Counts how often the dialog appeared; each queued handler runs once per form shown.
            int shown = 0;
            EPromptResponse first = EPromptResponse.None, second = EPromptResponse.None;
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                // Ticks the don't-ask box, then answers Yes, which is the answer to be remembered.
                driver.Then(f => { shown++; DialogDriver.Find<CheckBox>(f, "m_dontAskCheckBox").Checked = true; DialogDriver.Click(f, "m_YesButton"); }).Start();
                first = manager.Prompt("chkOutGetLatest", null);
                Assert.Null(driver.Failure);
                // Would hang on an open prompt: nothing answers it now.
                second = manager.Prompt("chkOutGetLatest", null);
            });
            // A count of 1 shows the second Prompt was answered from the stored response without
            // opening the form.
            Assert.Equal(1, shown);
            Assert.Equal(EPromptResponse.Yes, first);
            Assert.Equal(EPromptResponse.Yes, second);

            // The test never calls Save on prefs, so finding the answer here shows the manager
            // wrote it to disk itself.
            GlobalPreferences nextSession = new GlobalPreferences();
            nextSession.Load("");
            PromptManager again = new PromptManager("VaultClient", nextSession);
            again.RegisterPromptItem(GetLatestPrompt());
            // Registering the item in a new manager restores its UserResponse from the loaded
            // preferences.
            Assert.Equal(EPromptResponse.Yes, again.GetPromptItem("chkOutGetLatest").UserResponse);
        }

        [Fact]
        public void RestrictedOrUncheckedAnswerIsAskedAgain()
        {
            Ui.FreshPreferencesFolder();
            PromptManager manager = new PromptManager("VaultClient", new GlobalPreferences());
            PromptItem item = GetLatestPrompt();
            // With this restriction, a Help answer given with the box ticked is not remembered.
            item.AddRestriction(new PromptRestriction(EPromptResponse.Help, EPromptInstruction.CheckForDontAskAgain | EPromptInstruction.CheckboxChecked));
            manager.RegisterPromptItem(item);
            int shown = 0;
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                // One handler per expected form: Help with the box ticked, then two plain No
                // answers.
                driver.Then(f => { shown++; DialogDriver.Find<CheckBox>(f, "m_dontAskCheckBox").Checked = true; DialogDriver.Click(f, "m_HelpButton"); })
                    .Then(f => { shown++; DialogDriver.Click(f, "m_NoButton"); })
                    .Then(f => { shown++; DialogDriver.Click(f, "m_NoButton"); })
                    .Start();
                Assert.Equal(EPromptResponse.Help, manager.Prompt("chkOutGetLatest", null));
                // Shown again because Help was not kept. A No with the box unticked is not kept
                // either, hence the third form.
                Assert.Equal(EPromptResponse.No, manager.Prompt("chkOutGetLatest", null));
                Assert.Equal(EPromptResponse.No, manager.Prompt("chkOutGetLatest", null));
                Assert.Null(driver.Failure);
            });
            Assert.Equal(3, shown);
            // No answer was stored on the item, so it still reads None.
            Assert.Equal(EPromptResponse.None, item.UserResponse);
        }

        [Fact]
        public void AnswerChangedInPromptConfigurationDialogPersistsAndCancelDropsIt()
        {
            Ui.FreshPreferencesFolder();
            GlobalPreferences prefs = new GlobalPreferences();
            PromptManager manager = new PromptManager("InventorVault", prefs);
            manager.RegisterPromptItem(GetLatestPrompt());
            Ui.Run(() =>
            {
                DialogDriver driver = new DialogDriver(null);
                driver.Then(f =>
                {
                    // A row must be selected before the answer combo applies to a prompt.
                    DialogDriver.Find<ListView>(f, "m_promptList").Items[0].Selected = true;
                    ComboBox answers = DialogDriver.Find<ComboBox>(f, "m_answerComboBox");
                    // Without a restriction every button's answer may be remembered.
                    Assert.Equal(new object[] { "Always ask", "Yes", "No", "Cancel", "Help" }, new System.Collections.ArrayList(answers.Items).ToArray());
                    answers.SelectedItem = "Cancel";
                    // Cancel closes the dialog, so the Cancel answer picked above must not reach
                    // the item, as checked below.
                    DialogDriver.Click(f, "m_cancelButton");
                }).Start();
                new PromptConfigurationDialog(manager).ShowDialog();
                Assert.Null(driver.Failure);
                Assert.Equal(EPromptResponse.None, manager.GetPromptItem("chkOutGetLatest").UserResponse);

                driver = new DialogDriver(null);
                driver.Then(f =>
                {
                    DialogDriver.Find<ListView>(f, "m_promptList").Items[0].Selected = true;
                    // This time the choice is confirmed with OK, so it should persist.
                    DialogDriver.Find<ComboBox>(f, "m_answerComboBox").SelectedItem = "No";
                    DialogDriver.Click(f, "m_okButton");
                }).Start();
                Assert.Equal(DialogResult.OK, new PromptConfigurationDialog(manager).ShowDialog());
                Assert.Null(driver.Failure);
            });

            GlobalPreferences nextSession = new GlobalPreferences();
            nextSession.Load("");
            // The answer is stored as its text under the application name and prompt id.
            Assert.Equal("No", nextSession.Get("InventorVault", "chkOutGetLatest", ""));
        }
    }
}
