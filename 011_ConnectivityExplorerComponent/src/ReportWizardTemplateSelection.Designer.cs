namespace Connectivity.Explorer.Component
{
    partial class ReportWizardTemplateSelection
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportWizardTemplateSelection));
            this.m_templateTitleLabel = new System.Windows.Forms.Label();
            this.m_selectATemplateLabel = new System.Windows.Forms.Label();
            this.m_templateDescLabel = new System.Windows.Forms.Label();
            this.m_templateSelectionListBox = new System.Windows.Forms.ListBox();
            this.m_templateDescTextBox = new System.Windows.Forms.TextBox();
            this.m_pageNoteLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // m_templateTitleLabel
            // 
            resources.ApplyResources(this.m_templateTitleLabel, "m_templateTitleLabel");
            this.m_templateTitleLabel.Name = "m_templateTitleLabel";
            // 
            // m_selectATemplateLabel
            // 
            resources.ApplyResources(this.m_selectATemplateLabel, "m_selectATemplateLabel");
            this.m_selectATemplateLabel.Name = "m_selectATemplateLabel";
            // 
            // m_templateDescLabel
            // 
            resources.ApplyResources(this.m_templateDescLabel, "m_templateDescLabel");
            this.m_templateDescLabel.Name = "m_templateDescLabel";
            // 
            // m_templateSelectionListBox
            // 
            resources.ApplyResources(this.m_templateSelectionListBox, "m_templateSelectionListBox");
            this.m_templateSelectionListBox.FormattingEnabled = true;
            this.m_templateSelectionListBox.Name = "m_templateSelectionListBox";
            this.m_templateSelectionListBox.SelectedIndexChanged += new System.EventHandler(this.m_templateSelectionListBox_SelectedIndexChanged);
            // 
            // m_templateDescTextBox
            // 
            resources.ApplyResources(this.m_templateDescTextBox, "m_templateDescTextBox");
            this.m_templateDescTextBox.Name = "m_templateDescTextBox";
            this.m_templateDescTextBox.ReadOnly = true;
            // 
            // m_pageNoteLabel
            // 
            resources.ApplyResources(this.m_pageNoteLabel, "m_pageNoteLabel");
            this.m_pageNoteLabel.Name = "m_pageNoteLabel";
            // 
            // ReportWizardTemplateSelection
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_pageNoteLabel);
            this.Controls.Add(this.m_templateDescTextBox);
            this.Controls.Add(this.m_templateSelectionListBox);
            this.Controls.Add(this.m_templateDescLabel);
            this.Controls.Add(this.m_selectATemplateLabel);
            this.Controls.Add(this.m_templateTitleLabel);
            this.Name = "ReportWizardTemplateSelection";
            resources.ApplyResources(this, "$this");
            this.Load += new System.EventHandler(this.ReportWizardTemplateSelection_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label m_templateTitleLabel;
        private System.Windows.Forms.Label m_selectATemplateLabel;
        private System.Windows.Forms.Label m_templateDescLabel;
        private System.Windows.Forms.ListBox m_templateSelectionListBox;
        private System.Windows.Forms.TextBox m_templateDescTextBox;
        private System.Windows.Forms.Label m_pageNoteLabel;
    }
}
