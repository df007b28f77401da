namespace Connectivity.Explorer.Component
{
    partial class ReportWizardViewAndSave
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportWizardViewAndSave));
            this.m_viewAndSaveTitleLabel = new System.Windows.Forms.Label();
            this.m_questionLabel = new System.Windows.Forms.Label();
            this.m_viewReportLabel = new System.Windows.Forms.Label();
            this.m_viewReportButton = new System.Windows.Forms.Button();
            this.m_save2LocalLabel = new System.Windows.Forms.Label();
            this.m_saveAsButton = new System.Windows.Forms.Button();
            this.m_add2VaultLabel = new System.Windows.Forms.Label();
            this.m_add2VaultButton = new System.Windows.Forms.Button();
            this.m_pageNoteLabel = new System.Windows.Forms.Label();
            this.m_saveReportSaveFileDialog = new System.Windows.Forms.SaveFileDialog();
            this.SuspendLayout();
            // 
            // m_viewAndSaveTitleLabel
            // 
            resources.ApplyResources(this.m_viewAndSaveTitleLabel, "m_viewAndSaveTitleLabel");
            this.m_viewAndSaveTitleLabel.Name = "m_viewAndSaveTitleLabel";
            // 
            // m_questionLabel
            // 
            resources.ApplyResources(this.m_questionLabel, "m_questionLabel");
            this.m_questionLabel.Name = "m_questionLabel";
            // 
            // m_viewReportLabel
            // 
            resources.ApplyResources(this.m_viewReportLabel, "m_viewReportLabel");
            this.m_viewReportLabel.Name = "m_viewReportLabel";
            // 
            // m_viewReportButton
            // 
            resources.ApplyResources(this.m_viewReportButton, "m_viewReportButton");
            this.m_viewReportButton.Name = "m_viewReportButton";
            this.m_viewReportButton.UseVisualStyleBackColor = true;
            this.m_viewReportButton.Click += new System.EventHandler(this.m_viewReportButton_Click);
            // 
            // m_save2LocalLabel
            // 
            resources.ApplyResources(this.m_save2LocalLabel, "m_save2LocalLabel");
            this.m_save2LocalLabel.Name = "m_save2LocalLabel";
            // 
            // m_saveAsButton
            // 
            resources.ApplyResources(this.m_saveAsButton, "m_saveAsButton");
            this.m_saveAsButton.Name = "m_saveAsButton";
            this.m_saveAsButton.UseVisualStyleBackColor = true;
            this.m_saveAsButton.Click += new System.EventHandler(this.m_saveAsButton_Click);
            // 
            // m_add2VaultLabel
            // 
            resources.ApplyResources(this.m_add2VaultLabel, "m_add2VaultLabel");
            this.m_add2VaultLabel.Name = "m_add2VaultLabel";
            // 
            // m_add2VaultButton
            // 
            resources.ApplyResources(this.m_add2VaultButton, "m_add2VaultButton");
            this.m_add2VaultButton.Name = "m_add2VaultButton";
            this.m_add2VaultButton.UseVisualStyleBackColor = true;
            this.m_add2VaultButton.Click += new System.EventHandler(this.m_add2VaultButton_Click);
            // 
            // m_pageNoteLabel
            // 
            resources.ApplyResources(this.m_pageNoteLabel, "m_pageNoteLabel");
            this.m_pageNoteLabel.Name = "m_pageNoteLabel";
            // 
            // m_saveReportSaveFileDialog
            // 
            this.m_saveReportSaveFileDialog.CheckPathExists = false;
            this.m_saveReportSaveFileDialog.DefaultExt = "xls";
            resources.ApplyResources(this.m_saveReportSaveFileDialog, "m_saveReportSaveFileDialog");
            this.m_saveReportSaveFileDialog.RestoreDirectory = true;
            this.m_saveReportSaveFileDialog.SupportMultiDottedExtensions = true;
            this.m_saveReportSaveFileDialog.ValidateNames = false;
            this.m_saveReportSaveFileDialog.FileOk += new System.ComponentModel.CancelEventHandler(this.m_saveReportSaveFileDialog_FileOk);
            // 
            // ReportWizardViewAndSave
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_pageNoteLabel);
            this.Controls.Add(this.m_add2VaultButton);
            this.Controls.Add(this.m_add2VaultLabel);
            this.Controls.Add(this.m_saveAsButton);
            this.Controls.Add(this.m_save2LocalLabel);
            this.Controls.Add(this.m_viewReportButton);
            this.Controls.Add(this.m_viewReportLabel);
            this.Controls.Add(this.m_questionLabel);
            this.Controls.Add(this.m_viewAndSaveTitleLabel);
            this.Name = "ReportWizardViewAndSave";
            resources.ApplyResources(this, "$this");
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label m_viewAndSaveTitleLabel;
        private System.Windows.Forms.Label m_questionLabel;
        private System.Windows.Forms.Label m_viewReportLabel;
        private System.Windows.Forms.Button m_viewReportButton;
        private System.Windows.Forms.Label m_save2LocalLabel;
        private System.Windows.Forms.Button m_saveAsButton;
        private System.Windows.Forms.Label m_add2VaultLabel;
        private System.Windows.Forms.Button m_add2VaultButton;
        private System.Windows.Forms.Label m_pageNoteLabel;
        private System.Windows.Forms.SaveFileDialog m_saveReportSaveFileDialog;
    }
}
