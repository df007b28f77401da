/*
 * A dialog that extends the base add-files form with a settings button and two status icons, one
 * showing whether DWF publishing is on and one whether BOM extraction is on. The options live in
 * the AddExtCommandHelper that the constructor receives, and the same object is passed to the base
 * form. updateSettingsIcons reads those options to pick each icon's image and tooltip. The
 * settings button copies the options into an AddFilesSettingsForm. If that form closes with OK, it
 * writes them back and redraws the icons.
 */
namespace Connectivity.Explorer.Component
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Connectivity.Application.VaultBase;
    using Connectivity.Explorer.Document;
    using Connectivity.Explorer.Framework;

    /// <summary>
    /// Summary description for AddFilesExtForm.
    /// </summary>
    public class AddFilesExtForm : AddFilesForm
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button m_settingsButton;
        private System.Windows.Forms.PictureBox m_bomExtractStatusIcon;
        private System.Windows.Forms.PictureBox m_dwfPublishStatusIcon;
        /// <summary>
        /// Set only by the parameterized constructor. updateSettingsIcons reads it, and
        /// m_settingsButton_Click reads it and writes it.
        /// </summary>
        private AddExtCommandHelper m_addExtCmdHelper;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddFilesExtForm));
            this.m_settingsButton = new System.Windows.Forms.Button();
            this.m_bomExtractStatusIcon = new System.Windows.Forms.PictureBox();
            this.m_dwfPublishStatusIcon = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.m_bomExtractStatusIcon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_dwfPublishStatusIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // m_topFolderTB
            // 
            resources.ApplyResources(this.m_topFolderTB, "m_topFolderTB");
            // 
            // m_okButton
            // 
            this.m_helpProviderDialog.SetShowHelp(this.m_okButton, ((bool)(resources.GetObject("m_okButton.ShowHelp"))));
            // 
            // m_cancelButton
            // 
            this.m_helpProviderDialog.SetShowHelp(this.m_cancelButton, ((bool)(resources.GetObject("m_cancelButton.ShowHelp"))));
            // 
            // m_settingsButton
            // 
            resources.ApplyResources(this.m_settingsButton, "m_settingsButton");
            this.m_settingsButton.Name = "m_settingsButton";
            this.m_settingsButton.UseVisualStyleBackColor = true;
            this.m_settingsButton.Click += new System.EventHandler(this.m_settingsButton_Click);
            // 
            // m_bomExtractStatusIcon
            // 
            resources.ApplyResources(this.m_bomExtractStatusIcon, "m_bomExtractStatusIcon");
            this.m_bomExtractStatusIcon.Name = "m_bomExtractStatusIcon";
            this.m_bomExtractStatusIcon.TabStop = false;
            // 
            // m_dwfPublishStatusIcon
            // 
            resources.ApplyResources(this.m_dwfPublishStatusIcon, "m_dwfPublishStatusIcon");
            this.m_helpProviderDialog.SetShowHelp(this.m_dwfPublishStatusIcon, ((bool)(resources.GetObject("m_dwfPublishStatusIcon.ShowHelp"))));
            this.m_dwfPublishStatusIcon.Name = "m_dwfPublishStatusIcon";
            this.m_dwfPublishStatusIcon.TabStop = false;
            // 
            // AddFilesExtForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_dwfPublishStatusIcon);
            this.Controls.Add(this.m_bomExtractStatusIcon);
            this.Controls.Add(this.m_settingsButton);
            this.m_helpProviderDialog.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "AddFilesExtForm";
            this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.m_okButton, 0);
            this.Controls.SetChildIndex(this.m_cancelButton, 0);
            this.Controls.SetChildIndex(this.m_settingsButton, 0);
            this.Controls.SetChildIndex(this.m_bomExtractStatusIcon, 0);
            this.Controls.SetChildIndex(this.m_dwfPublishStatusIcon, 0);
            ((System.ComponentModel.ISupportInitialize)(this.m_bomExtractStatusIcon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_dwfPublishStatusIcon)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Each icon has its own ToolTip, so SetToolTip on one never replaces the other icon's
        /// text.
        /// </summary>
        private ToolTip m_dwfPublishStatusTip = new ToolTip();
        private ToolTip m_bomExtractStatusTip = new ToolTip();

        /// <summary>
        /// Builds only the controls. It does not set m_addExtCmdHelper or call updateSettingsIcons,
        /// so the icons and the settings button depend on the other constructor.
        /// </summary>
        public AddFilesExtForm()
        {
            InitializeComponent();

        }

        public AddFilesExtForm(
            AddExtCommandHelper addExtCmdHelper,
            bool topmost,
            String[] filesAndFoldersToAdd)
            : base(addExtCmdHelper, topmost, filesAndFoldersToAdd)
        {
            InitializeComponent();
            // Must be assigned before updateSettingsIcons runs at the end of this constructor,
            // because that method reads GenerateDwfs, ExtractBom and TemplateName from it.
            m_addExtCmdHelper = addExtCmdHelper;

            // ToolTip delays are in milliseconds. The tip appears after 1 s of hovering, stays for
            // 5 s, and takes 300 ms to reappear when moving to another icon. ShowAlways shows it
            // even while the form is not active.
            m_dwfPublishStatusTip.AutoPopDelay = 5000;
            m_dwfPublishStatusTip.InitialDelay = 1000;
            m_dwfPublishStatusTip.ReshowDelay = 300;
            m_dwfPublishStatusTip.ShowAlways = true;

            m_bomExtractStatusTip.AutoPopDelay = 5000;
            m_bomExtractStatusTip.InitialDelay = 1000;
            m_bomExtractStatusTip.ReshowDelay = 300;
            m_bomExtractStatusTip.ShowAlways = true;

            // set our default text
            updateSettingsIcons();
        }

        /// <summary>
        /// Safely updates our settings icons to reflect
        /// current options.
        /// </summary>
        private void updateSettingsIcons()
        {
            // Each option chooses one of two images plus a matching tip. Calling the method again
            // overwrites both, so it can be called after any change.
            if (m_addExtCmdHelper.GenerateDwfs)
            {
                m_dwfPublishStatusIcon.Image = FrameworkImages.GetImage(FrameworkImages.ImageIds16.DwfPublish);
                m_dwfPublishStatusTip.SetToolTip(m_dwfPublishStatusIcon,
                    CompUtilities.ResourceUtil.GetString("DwfOnTip"));
            }
            else
            {
                m_dwfPublishStatusIcon.Image = FrameworkImages.GetImage(FrameworkImages.ImageIds16.DwfSkip);
                m_dwfPublishStatusTip.SetToolTip(m_dwfPublishStatusIcon,
                    CompUtilities.ResourceUtil.GetString("DwfOffTip"));
            }

            if (m_addExtCmdHelper.ExtractBom)
            {
                m_bomExtractStatusIcon.Image = VaultImages.GetImage(VaultImages.ImageIds16.FileBom);
                // The "on" tip formats the current template name into the resource string, so the
                // text follows a template change once the icons are refreshed.
                m_bomExtractStatusTip.SetToolTip(m_bomExtractStatusIcon,
                    String.Format(CompUtilities.ResourceUtil.GetString("ExtractBomOnTip"), m_addExtCmdHelper.TemplateName));
            }
            else
            {
                m_bomExtractStatusIcon.Image = VaultImages.GetImage(VaultImages.ImageIds16.EmptyStructure);
                m_bomExtractStatusTip.SetToolTip(m_bomExtractStatusIcon,
                    CompUtilities.ResourceUtil.GetString("ExtractBomOffTip"));
            }
        }

        /// <summary>
        ///  Launches settings dialog.
        /// </summary>
        private void m_settingsButton_Click(object sender, System.EventArgs e)
        {
            AddFilesSettingsForm addSettingsForm =
                new AddFilesSettingsForm();

            // update settings
            addSettingsForm.GenerateDwfs = m_addExtCmdHelper.GenerateDwfs;
            addSettingsForm.ApplyToAllFiles = m_addExtCmdHelper.GenerateDwfsForAllFiles;
            addSettingsForm.ExtractBom = m_addExtCmdHelper.ExtractBom;
            addSettingsForm.DefaultBomTemplateName = m_addExtCmdHelper.TemplateName;
            // this setting is ignored, so disable it
            addSettingsForm.DisableApplyToAllFiles = true;

            // launch settings form
            if (addSettingsForm.ShowDialog() == DialogResult.OK)
            {
                // Options are written back only on OK; cancelling leaves the helper and the icons
                // as they were. The template goes in as TemplateName but comes back through
                // Template, taken from BomTemplate.
                m_addExtCmdHelper.GenerateDwfs = addSettingsForm.GenerateDwfs;
                m_addExtCmdHelper.GenerateDwfsForAllFiles = addSettingsForm.ApplyToAllFiles;
                m_addExtCmdHelper.ExtractBom = addSettingsForm.ExtractBom;
                m_addExtCmdHelper.Template = addSettingsForm.BomTemplate;

                // refresh the icons
                updateSettingsIcons();
            }

            // A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            addSettingsForm.Dispose();
        }
    }
}
