/*
 * Implements the last report-wizard page, where a report can be opened, saved to a local file, or
 * added to a vault folder. Each of the three buttons calls GenerateReport, which builds the report
 * only once into the temp folder under a GUID-based name. The handlers then open that file, copy
 * it, or upload a renamed copy of it. Pressing Back clears the generated flag so the next action
 * builds a new report. Closing the wizard deletes matching temp files. The Cancel button,
 * relabelled as Finish, turns on only after one action succeeds.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.Web.Services.Protocols;
using System.IO;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;
using Connectivity.Proxies.Document;
using DocumentServiceProxy = Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Common;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.Component
{
    public partial class ReportWizardViewAndSave : UserControl, WizardDialog.IPage
    {
        /// <summary>
        /// Matches the names GenerateReport builds ("JALRANIX_" + GUID + ".xls"). Closing deletes
        /// every match in the temp folder, not only the files this page created.
        /// </summary>
        const string m_tempFileWildcard = "JALRANIX_*.xls";
        private ReportWizardDataModel m_dataModel;
        private WizardDialog m_wizard;
        /// <summary>
        /// When true, later actions reuse m_reportFileName instead of generating again; only
        /// OnBackButtonPressed sets it false.
        /// </summary>
        private bool m_reportGenerated = false; 
        /// <summary>
        /// Set from Path.GetTempPath, which ends in a directory separator, so plain concatenation
        /// with a file name yields a valid path.
        /// </summary>
        private string m_reportPath;
        private string m_reportFileName;

        #region construction

        public ReportWizardViewAndSave(WizardDialog wizard) : this()
        {
            this.m_wizard = wizard;

            this.m_wizard.HelpKeyword = "ID_ReportWiz5.htm";

            this.m_dataModel = this.m_wizard.DataModel as ReportWizardDataModel;

            // This is the last page, so Next is off; the relabelled Cancel stays disabled until a
            // view, save or add succeeds.
            this.m_wizard.NextButtonStyle.Enabled = false;
            this.m_wizard.CancelButtonStyle.Text = CompUtilities.ResourceUtil.GetString("reportWizardFinishButtonText");
            this.m_wizard.CancelButtonStyle.Enabled = false;
            // Subscribed on the wizard itself, so temp files are removed however the dialog
            // closes.
            this.m_wizard.FormClosing += new FormClosingEventHandler(m_wizard_FormClosing);

            this.m_saveReportSaveFileDialog.FileName = CompUtilities.ResourceUtil.GetString("defaultReportFileName");

            m_reportPath = Path.GetTempPath();       
        }

        public ReportWizardViewAndSave()
        {
            InitializeComponent();
        }

        #endregion

        #region IPage Members

        public bool OnNextButtonPressed(WizardDialog workFlow)
        {
            return true;
        }

        public bool OnBackButtonPressed(WizardDialog workFlow)
        {
            // Restores Next and the original Cancel label, because the earlier page expects normal
            // navigation.
            this.m_wizard.NextButtonStyle.Enabled = true;
            this.m_wizard.CancelButtonStyle.Enabled = true;
            this.m_wizard.CancelButtonStyle.Text = CompUtilities.ResourceUtil.GetString("reportWizardCancelButttonText");

            // Forces a new report on return, since the user may change options on earlier pages;
            // the old temp file stays until the wizard closes.
            m_reportGenerated = false;

            return true;
        }
        #endregion

        #region events

        void m_wizard_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A file that cannot be deleted, such as one still open in another program, is skipped
            // so closing can proceed.
            string[] tempFiles = Directory.GetFiles(m_reportPath, m_tempFileWildcard);
            if (tempFiles != null)
            {
                foreach (string file in tempFiles)
                {
                    try
                    {
                        System.IO.File.Delete(file);
                    }
                    catch { }
                }
            }
        }

        private void m_saveAsButton_Click(object sender, EventArgs e)
        {
            try
            {
                // Replaces the default name set in the constructor; for a component named
                // "Bracket" it proposes "Bracket_<suffix>.xls".
                this.m_saveReportSaveFileDialog.FileName = m_dataModel.Component.Name + "_" + CompUtilities.ResourceUtil.GetString("reportSuffix") + ".xls";
                this.m_saveReportSaveFileDialog.OverwritePrompt = true;
                this.m_saveReportSaveFileDialog.ValidateNames = true;

                if (this.m_saveReportSaveFileDialog.ShowDialog() != DialogResult.OK)
                    return;

                string fileNameWithPath = this.m_saveReportSaveFileDialog.FileName;

                string directory = Path.GetDirectoryName(fileNameWithPath);
                string fileName = Path.GetFileName(fileNameWithPath);

                // The file name part alone is passed by reference and may be rewritten, then
                // joined back to the chosen directory.
                CompUtilities.CheckingReportFileName(ref fileName);

                fileNameWithPath = Path.Combine(directory, fileName);

                if (fileNameWithPath != null)
                {
                    GenerateReport();
                    // Overwrite is allowed because the dialog already asked the user to confirm
                    // replacing an existing file.
                    System.IO.File.Copy(m_reportPath + m_reportFileName, fileNameWithPath, true);
                    this.m_wizard.CancelButtonStyle.Enabled = true;
                }
            }
            catch (SoapException soapEx)
            {
                // The code "1809" gets the write-error text. Any other SOAP error shows the
                // parser's message, or generic text when no code is found.
                if (Connectivity.Explorer.Framework.ExplorerApp.ExceptionParser.GetErrorCode(soapEx).Equals("1809"))
                {
                    CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("reportWriteErrorText"), CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
                }
                else
                {
                    string message = ExceptionParser.Instance.GetMessage(soapEx);
                    // An empty error code replaces the parsed message with the generic
                    // view-and-save error text.
                    if (ExceptionParser.Instance.GetErrorCode(soapEx).Equals(string.Empty))
                        message = CompUtilities.ResourceUtil.GetString("reportViewAndSaveErrorText");

                    CommonMessageBox.Show(message, CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
                }                
            }
            catch (Exception ex)
            {
                // Any other failure, including file copy errors, shows only the generic error
                // text.
                CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("reportViewAndSaveErrorText"), CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
            }
        }

        private void m_add2VaultButton_Click(object sender, EventArgs e)
        {
            AddReportForm dlg;

            Folder folder = null;
            string tempFileName = null;
            try
            {
                // The root folder is the starting point handed to AddReportForm, which returns the
                // folder the user actually picked.
                folder = Connectivity.Explorer.Document.Folders.GetRootFolder();

                dlg = new AddReportForm(folder, m_dataModel);

                dlg.ReportFileName = m_dataModel.Component.Name + "_" + CompUtilities.ResourceUtil.GetString("reportSuffix") + ".xls";
                
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    GenerateReport();

                    tempFileName = dlg.ReportFileName;
                    CompUtilities.CheckingReportFileName(ref tempFileName);
                    // The report is copied under the name from the dialog, because AddFile uses
                    // the local file's name. No overwrite is allowed here, so a file with that
                    // name already in the temp folder makes this throw.
                    System.IO.File.Copy(m_reportPath + m_reportFileName, m_reportPath + tempFileName);
                    // The comments come from the dialog, and the null arguments and
                    // FileClassification.None are passed as they stand.
                    Connectivity.Explorer.Document.Folders.AddFile(dlg.SelectedFolder, m_reportPath + tempFileName, dlg.Comments, null, null, null, null, null, DocumentServiceProxy.FileClassification.None, false);
                    
                    this.m_wizard.CancelButtonStyle.Enabled = true;
                }
            }
            catch (SoapException soapEx)
            {
                if (Connectivity.Explorer.Framework.ExplorerApp.ExceptionParser.GetErrorCode(soapEx).Equals("1809"))
                {
                    CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("reportWriteErrorText"), CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
                }
                else
                {
                    string message = ExceptionParser.Instance.GetMessage(soapEx);
                    if (ExceptionParser.Instance.GetErrorCode(soapEx).Equals(string.Empty))
                        message = CompUtilities.ResourceUtil.GetString("reportViewAndSaveErrorText");

                    CommonMessageBox.Show(message, CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
                }                
            }
            catch (Exception ex)
            {
                CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("reportViewAndSaveErrorText"), CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
            }

            try
            {
                // Runs after success or failure; tempFileName is set only once the user confirms
                // the dialog.
                if (tempFileName != null)
                {
                    System.IO.File.Delete(m_reportPath + tempFileName);
                }
            }
            catch { }
        }

        private void m_viewReportButton_Click(object sender, EventArgs e)
        {
            try
            {
                GenerateReport();

                // Process.Start on the .xls path opens it with the program the shell associates
                // with that extension.
                System.Diagnostics.Process.Start(m_reportPath + m_reportFileName);
                this.m_wizard.CancelButtonStyle.Enabled = true;
            }
            catch (SoapException soapEx)
            {
                if (Connectivity.Explorer.Framework.ExplorerApp.ExceptionParser.GetErrorCode(soapEx).Equals("1809"))
                {
                    CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("reportWriteErrorText"), CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
                }
                else
                {
                    string message = ExceptionParser.Instance.GetMessage(soapEx);
                    if (ExceptionParser.Instance.GetErrorCode(soapEx).Equals(string.Empty))
                        message = CompUtilities.ResourceUtil.GetString("reportViewAndSaveErrorText");

                    CommonMessageBox.Show(message, CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
                }                
            }
            catch (Exception ex)
            {
                CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("reportViewAndSaveErrorText"), CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
            }
        }

        private void m_saveReportSaveFileDialog_FileOk(object sender, CancelEventArgs e)
        {
            try
            {
                // Reading FileName is the only check here. If that read raises ArgumentException,
                // the user sees the invalid-name prompt and the dialog stays open because Cancel
                // is set.
                string path = m_saveReportSaveFileDialog.FileName;
            }
            catch (ArgumentException)
            {
                CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("invalidFileNamePrompt"), CompUtilities.ResourceUtil.GetString("vaultFileExistsTitle"), ButtonType.Okay, MessageBoxIcon.Error);
                e.Cancel = true;
            }
        }

        #endregion

        #region helperfunction

        private void GenerateReport()
        {
            Cursor oldCursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                if (!m_reportGenerated)
                {
                    // A fresh GUID gives each generation its own name, so a file still open from
                    // an earlier run is not overwritten.
                    m_reportFileName = "JALRANIX_" + Guid.NewGuid().ToString() + ".xls";

                    if (!Directory.Exists(m_reportPath))
                        Directory.CreateDirectory(m_reportPath);

                    // Generates from the chosen template version and component. It applies the
                    // data model's properties, sort column and direction, and filter conditions,
                    // and writes into m_reportPath under m_reportFileName.
                    Reporting.GenerateReport(m_dataModel.TemplateFile.FileVersion.VersionId,
                                             m_dataModel.Component.Id,
                                             m_dataModel.GetInputProperties(),
                                             m_dataModel.SortPropertyName,
                                             m_dataModel.IsAscending,
                                             m_dataModel.FilterSearchConditions,
                                             m_reportPath,
                                             m_reportFileName);

                    // Set only after a successful call, so a failed generation is retried on the
                    // next button press.
                    m_reportGenerated = true;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // The previous cursor is restored even when generation throws.
                Cursor.Current = oldCursor;
            }
        }

        private string GetTempPath()
        {
            return Path.GetTempPath();
        }

        private string GetTempFileName()
        {
            string nm = CompUtilities.ResourceUtil.GetString("viewReportTempFileNameNoExt");
            CompUtilities.CheckingReportFileName(ref nm);
            return nm;
        }
        #endregion
    }
}
