using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Windows.Forms;

using Connectivity.Common;
using Connectivity.Explorer.Framework;
using IPage = Connectivity.Explorer.Framework.WizardDialog.IPage;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.Component
{
    /// <summary>
    /// Service Bureau generate report wizard Template Selection Page.
    /// </summary>
    public partial class ReportWizardTemplateSelection : UserControl, IPage
    {
        #region Private Members

        //
        // data model
        //
        private ReportWizardDataModel m_dataModel;

        //
        // Wizard
        //
        private WizardDialog m_wizard;

        #endregion

        /// <summary>
        /// Constructs a new ReportWizardTemplateSelection.
        /// </summary>
        /// <param name="wizard"> the containing wizard</param>
        public ReportWizardTemplateSelection(WizardDialog wizard)
            : this()
        {
            // save pointer to wizard
            m_wizard = wizard;

            // get models
            m_dataModel = m_wizard.DataModel as ReportWizardDataModel;

            // disable back button on first page
            m_wizard.BackButtonStyle.Enabled = false;


            // disable next button on first page
            m_wizard.NextButtonStyle.Enabled = false;

            m_wizard.HelpKeyword = "ID_ReportWiz1.htm";
        }

        /// <summary>
        /// This constructor leaves the wizard and data model null; the handlers rely on the wizard
        /// constructor having run.
        /// </summary>
        public ReportWizardTemplateSelection()
        {
            InitializeComponent();
        }

        #region IPage Members

        /// <summary>
        /// Response to Next Button pressed event.
        /// </summary>
        /// <param name="workFlow">wizard dialog</param>
        /// <returns>Whether accepted or not</returns>
        public bool OnNextButtonPressed(WizardDialog workFlow)
        {
            object selected = m_templateSelectionListBox.SelectedItem;
            if (selected == null || !(selected is File))
            {
                return false;
            }

            File selectedFile = selected as File;

            // Store template selection for this session
            m_dataModel.TemplateFile = selectedFile;

            // TemplateFile is already stored at this point, so a failed load leaves the model
            // holding the new file with the previous properties.
            try
            {
                // A null FileVersion throws here and lands in the general catch, which shows the
                // message without server detail.
                m_dataModel.TemplateProperties = Reporting.GetReportTemplateProperties((selectedFile).FileVersion.VersionId);
            }
            catch (System.Web.Services.Protocols.SoapException exp)
            {
                string message = ExplorerApp.ExceptionParser.GetMessage(exp);
                CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("templateFileMappingErrorUnableToMap") + Environment.NewLine + message + Environment.NewLine
                    + Environment.NewLine + CompUtilities.ResourceUtil.GetString("templateFileMappingErrorCheckFiles"),
                    CompUtilities.ResourceUtil.GetString("templateFileMappingErrorTitle"),
                    ButtonType.Ok,
                    MessageBoxIcon.Error);
                // Returning false keeps the wizard on this page so another template can be chosen.
                return false;
            }
            catch 
            {
                CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("templateFileMappingErrorUnableToMap") + Environment.NewLine + Environment.NewLine
                    + CompUtilities.ResourceUtil.GetString("templateFileMappingErrorCheckFiles"),
                    CompUtilities.ResourceUtil.GetString("templateFileMappingErrorTitle"),
                    ButtonType.Ok,
                    MessageBoxIcon.Error);
                return false;
            }

            // Allow user to go back to this page
            workFlow.BackButtonStyle.Enabled = true;


            // Back is enabled only after the properties loaded.
            return true;

        }

        /// <summary>
        /// Response to Back Button pressed event.
        /// </summary>
        /// <param name="workFlow">wizard dialog</param>
        /// <returns>Whether accepted or not</returns>
        public bool OnBackButtonPressed(WizardDialog workFlow)
        {
            // This is the first page, so Back is always refused.
            return false;
        }

        #endregion

        #region Events

        /// <summary>
        /// On Selection changed this sets the text in the textbox to the description of the template. If none is supplied then it is cleared.
        /// This also enables the next button.
        /// </summary>
        private void m_templateSelectionListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            object selected = m_templateSelectionListBox.SelectedItem;
            if (selected == null || !(selected is File))
            {
                return;
            }

            File selectedFile = selected as File;

            // A missing version or comment clears the box rather than keeping the previous
            // template's description.
            m_templateDescTextBox.Text = ((selectedFile).FileVersion != null && (selectedFile).FileVersion.Comment != null) ? (selectedFile).FileVersion.Comment : string.Empty;

            // The note is filled only once, on the first valid selection.
            if (m_pageNoteLabel.Text != null && m_pageNoteLabel.Text == string.Empty)
            {
                m_pageNoteLabel.Text = CompUtilities.ResourceUtil.GetString("templateSelectionPageNoteText");
            }

            m_wizard.NextButtonStyle.Enabled = true;
        }

        #endregion

        private void ReportWizardTemplateSelection_Load(object sender, EventArgs e)
        {
            File[] templateFiles = null;

            try
            {
                // look for report templates
                templateFiles = Reporting.GetReportTemplateFiles();

                if (templateFiles != null && templateFiles.Length > 0)
                {
                    // Sort the template list by alphabetical order
                    Array.Sort(templateFiles, CompareFileByName);
                    for (int i = 0; i < templateFiles.Length; i++)
                    {
                        File file = templateFiles[i];
                        m_templateSelectionListBox.Items.Add(file);

                        // Check if this session has already stored the template (i.e. user navigated back and forward
                        if (m_dataModel.TemplateFile != null && m_dataModel.TemplateFile.Equals(file))
                        {
                            // SetSelected raises SelectedIndexChanged, so returning to this page
                            // restores the description and re-enables Next without a new click.
                            m_templateSelectionListBox.SetSelected(i, true);
                        }
                    }
                }
                else
                {
                    // This placeholder is a string, not a File, so selecting it fails the File
                    // checks and Next stays disabled and rejected.
                    m_templateSelectionListBox.Items.Add(CompUtilities.ResourceUtil.GetString("noTemplateFilesAvailable"));
                }
            }
            catch (Exception exception)
            {
                // Error code "1000" gets the missing-folder message; any other failure shows the
                // exception itself.
                if (ExplorerApp.ExceptionParser.GetErrorCode(exception).Equals("1000"))
                {
                    string message = CompUtilities.ResourceUtil.GetString("noTemplateFolderTextBegin") + Environment.NewLine
                        + Environment.NewLine
                        + CompUtilities.ResourceUtil.GetString("noTemplateFolderTextEnd");

                    CommonMessageBox.Show(message, CompUtilities.ResourceUtil.GetString("templateFileMappingErrorTitle"), ButtonType.Ok, MessageBoxIcon.Error);
                }
                else
                {
                    CommonMessageBox.Show(exception);
                }
                // The wizard closes after either message, since the page has nothing to offer.
                m_wizard.Close();
            }
        }

        /// <summary>
        /// Order ignores case, so "beta" sorts between "Alpha" and "Gamma".
        /// </summary>
        public int CompareFileByName(File file1, File file2)
        {
            CaseInsensitiveComparer ciComparer = new CaseInsensitiveComparer();

            return ciComparer.Compare(file1.Name, file2.Name);
        }
    }
}
