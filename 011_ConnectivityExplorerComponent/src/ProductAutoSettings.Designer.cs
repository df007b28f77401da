namespace Connectivity.Explorer.Component
{
    partial class ProductAutoSettings
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox m_dataExtractionOptionsGroup;
        private System.Windows.Forms.GroupBox m_dwfAttachmentOptionsGroup;
        private System.Windows.Forms.Label m_selectTemplateLabel;
        private System.Windows.Forms.CheckBox m_extractBomAndTitleBlockCheckBox;
        private System.Windows.Forms.CheckBox m_applyToAllCheckBox;
        private System.Windows.Forms.CheckBox m_createDwfAttachmentCheckBox;
        private System.Windows.Forms.Label m_templateDescLabel;
        private System.Windows.Forms.TextBox m_templateDescTextBox;
        private ComboBoxWithToolTip m_templateNamesComboBox;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductAutoSettings));
            this.m_dataExtractionOptionsGroup = new System.Windows.Forms.GroupBox();
            this.m_templateNamesComboBox = new ComboBoxWithToolTip();
            this.m_templateDescTextBox = new System.Windows.Forms.TextBox();
            this.m_templateDescLabel = new System.Windows.Forms.Label();
            this.m_selectTemplateLabel = new System.Windows.Forms.Label();
            this.m_extractBomAndTitleBlockCheckBox = new System.Windows.Forms.CheckBox();
            this.m_dwfAttachmentOptionsGroup = new System.Windows.Forms.GroupBox();
            this.m_applyToAllCheckBox = new System.Windows.Forms.CheckBox();
            this.m_createDwfAttachmentCheckBox = new System.Windows.Forms.CheckBox();
            this.m_dataExtractionOptionsGroup.SuspendLayout();
            this.m_dwfAttachmentOptionsGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_dataExtractionOptionsGroup
            // 
            resources.ApplyResources(this.m_dataExtractionOptionsGroup, "m_dataExtractionOptionsGroup");
            this.m_dataExtractionOptionsGroup.Controls.Add(this.m_templateNamesComboBox);
            this.m_dataExtractionOptionsGroup.Controls.Add(this.m_templateDescTextBox);
            this.m_dataExtractionOptionsGroup.Controls.Add(this.m_templateDescLabel);
            this.m_dataExtractionOptionsGroup.Controls.Add(this.m_selectTemplateLabel);
            this.m_dataExtractionOptionsGroup.Controls.Add(this.m_extractBomAndTitleBlockCheckBox);
            this.m_dataExtractionOptionsGroup.Name = "m_dataExtractionOptionsGroup";
            this.m_dataExtractionOptionsGroup.TabStop = false;
            // 
            // m_templateNamesComboBox
            // 
            resources.ApplyResources(this.m_templateNamesComboBox, "m_templateNamesComboBox");
            this.m_templateNamesComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.m_templateNamesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.m_templateNamesComboBox.FormattingEnabled = true;
            this.m_templateNamesComboBox.Name = "m_templateNamesComboBox";
            this.m_templateNamesComboBox.SelectedValueChanged += new System.EventHandler(this.m_templateNamesComboBox_SelectedValueChanged);
            // 
            // m_templateDescTextBox
            // 
            this.m_templateDescTextBox.AcceptsReturn = true;
            resources.ApplyResources(this.m_templateDescTextBox, "m_templateDescTextBox");
            this.m_templateDescTextBox.Name = "m_templateDescTextBox";
            this.m_templateDescTextBox.ReadOnly = true;
            // 
            // m_templateDescLabel
            // 
            resources.ApplyResources(this.m_templateDescLabel, "m_templateDescLabel");
            this.m_templateDescLabel.Name = "m_templateDescLabel";
            // 
            // m_selectTemplateLabel
            // 
            resources.ApplyResources(this.m_selectTemplateLabel, "m_selectTemplateLabel");
            this.m_selectTemplateLabel.Name = "m_selectTemplateLabel";
            // 
            // m_extractBomAndTitleBlockCheckBox
            // 
            resources.ApplyResources(this.m_extractBomAndTitleBlockCheckBox, "m_extractBomAndTitleBlockCheckBox");
            this.m_extractBomAndTitleBlockCheckBox.Name = "m_extractBomAndTitleBlockCheckBox";
            this.m_extractBomAndTitleBlockCheckBox.UseVisualStyleBackColor = true;
            this.m_extractBomAndTitleBlockCheckBox.Click += new System.EventHandler(this.m_extractBomAndTitleBlockCheckBox_Click);
            this.m_extractBomAndTitleBlockCheckBox.CheckedChanged += new System.EventHandler(this.m_extractBomAndTitleBlockCheckBox_CheckedChanged);
            // 
            // m_dwfAttachmentOptionsGroup
            // 
            resources.ApplyResources(this.m_dwfAttachmentOptionsGroup, "m_dwfAttachmentOptionsGroup");
            this.m_dwfAttachmentOptionsGroup.Controls.Add(this.m_applyToAllCheckBox);
            this.m_dwfAttachmentOptionsGroup.Controls.Add(this.m_createDwfAttachmentCheckBox);
            this.m_dwfAttachmentOptionsGroup.Name = "m_dwfAttachmentOptionsGroup";
            this.m_dwfAttachmentOptionsGroup.TabStop = false;
            // 
            // m_applyToAllCheckBox
            // 
            resources.ApplyResources(this.m_applyToAllCheckBox, "m_applyToAllCheckBox");
            this.m_applyToAllCheckBox.Name = "m_applyToAllCheckBox";
            this.m_applyToAllCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_createDwfAttachmentCheckBox
            // 
            resources.ApplyResources(this.m_createDwfAttachmentCheckBox, "m_createDwfAttachmentCheckBox");
            this.m_createDwfAttachmentCheckBox.Name = "m_createDwfAttachmentCheckBox";
            this.m_createDwfAttachmentCheckBox.UseVisualStyleBackColor = true;
            this.m_createDwfAttachmentCheckBox.CheckedChanged += new System.EventHandler(this.m_checkDwfAttachmentCheckBox_CheckedChanged);
            // 
            // ProductAutoSettings
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_dwfAttachmentOptionsGroup);
            this.Controls.Add(this.m_dataExtractionOptionsGroup);
            this.Name = "ProductAutoSettings";
            this.Load += new System.EventHandler(this.ProductAutoSettings_Load);
            this.m_dataExtractionOptionsGroup.ResumeLayout(false);
            this.m_dataExtractionOptionsGroup.PerformLayout();
            this.m_dwfAttachmentOptionsGroup.ResumeLayout(false);
            this.m_dwfAttachmentOptionsGroup.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
