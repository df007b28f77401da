/*
 * A check-in dialog that adds two status icons with tooltips showing the DWF and BOM settings of
 * the extended data model. Its settings button opens a settings form seeded from the model. On OK
 * it copies the choices back, refreshes the icons and reloads the dialog data; cancelling leaves
 * the model unchanged.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;
using Connectivity.Application.VaultBase;

using Connectivity.Common;

namespace Connectivity.Explorer.Component
{
    public class CheckInExtForm : Connectivity.Explorer.Document.CheckInForm
    {
        
        // settings icons and tooltips
        private CheckInExtCommand.CheckInExtDataModel m_extDataModel;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.PictureBox m_bomExtractStatusIcon;
        private System.Windows.Forms.PictureBox m_dwfPublishStatusIcon;

        private ToolTip m_dwfPublishStatusTip = new ToolTip();
        private ToolTip m_bomExtractStatusTip = new ToolTip();
        

        /// <summary>
        /// Builds the controls without a data model; updateSettingsIcons is not called here because
        /// it reads the model.
        /// </summary>
        public CheckInExtForm()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

        }

        /// <summary>
        /// InitializeComponent must run before updateSettingsIcons, because it creates the picture
        /// boxes the icons are drawn into.
        /// </summary>
        public CheckInExtForm(CheckInExtCommand.CheckInExtDataModel extDataModel)
            : base(extDataModel)
        {

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            m_extDataModel = extDataModel;

            // while you hover over the status icons, tips will be shown about their current state
            m_dwfPublishStatusTip.AutoPopDelay = 5000;
            // Times are in milliseconds: a tip appears after one second of hovering, stays for
            // five seconds, and the next appears after 0.3 seconds. ShowAlways lets tips show even
            // when the form is not active.
            m_dwfPublishStatusTip.InitialDelay = 1000;
            m_dwfPublishStatusTip.ReshowDelay = 300;
            m_dwfPublishStatusTip.ShowAlways = true;

            m_bomExtractStatusTip.AutoPopDelay = 5000;
            m_bomExtractStatusTip.InitialDelay = 1000;
            m_bomExtractStatusTip.ReshowDelay = 300;
            m_bomExtractStatusTip.ShowAlways = true;

            updateSettingsIcons();
        }

        /// <summary>
        /// The DWF tooltip also tells whether generation applies to all files, and the BOM tooltip
        /// includes the template name, which is empty when none is set.
        /// </summary>
        private void updateSettingsIcons()
        {
            if (m_extDataModel.GenerateDwfs)
            {
                m_dwfPublishStatusIcon.Image = FrameworkImages.GetImage(FrameworkImages.ImageIds16.DwfStatusOn);
                if (m_extDataModel.GenerateDwfsForAllFiles)
                {
                    m_dwfPublishStatusTip.SetToolTip(m_dwfPublishStatusIcon, Connectivity.Explorer.Component.CompUtilities.ResourceUtil.GetString("DwfOnApplyAllOnTip"));
                }
                else
                {
                    m_dwfPublishStatusTip.SetToolTip(m_dwfPublishStatusIcon, Connectivity.Explorer.Component.CompUtilities.ResourceUtil.GetString("DwfOnTip"));
                }
            }
            else
            {
                m_dwfPublishStatusIcon.Image = FrameworkImages.GetImage(FrameworkImages.ImageIds16.DwfStatusOff);
                m_dwfPublishStatusTip.SetToolTip(m_dwfPublishStatusIcon, Connectivity.Explorer.Component.CompUtilities.ResourceUtil.GetString("DwfOffTip"));
            }
            
            if (m_extDataModel.ExtractBom)
            {
                m_bomExtractStatusIcon.Image = VaultImages.GetImage(VaultImages.ImageIds16.CheckBoxChecked);
                m_bomExtractStatusTip.SetToolTip(m_bomExtractStatusIcon, String.Format(Connectivity.Explorer.Component.CompUtilities.ResourceUtil.GetString("ExtractBomOnTip"),  m_extDataModel.TemplateName ));
            }
            else
            {
                m_bomExtractStatusIcon.Image = VaultImages.GetImage(VaultImages.ImageIds16.CheckBoxUnChecked);
                m_bomExtractStatusTip.SetToolTip(m_bomExtractStatusIcon, Connectivity.Explorer.Component.CompUtilities.ResourceUtil.GetString("ExtractBomOffTip"));
            }
        }

        protected override void SettingsButton_Click(Object sender, System.EventArgs e)
        {
            // Relations and RecurseParents seed the form; RecurseChildren is read back on OK but
            // is not seeded.
            CheckinFilesSettingsForm settingsForm = new CheckinFilesSettingsForm(m_extDataModel.Relations, m_extDataModel.RecurseParents);

            settingsForm.GenerateDwfs = m_extDataModel.GenerateDwfs;
            settingsForm.ApplyToAllFiles = m_extDataModel.GenerateDwfsForAllFiles;
            settingsForm.ExtractBom = m_extDataModel.ExtractBom;
            settingsForm.DefaultBomTemplateName = m_extDataModel.TemplateName;
            

            // A whole-folder check-in already generates DWFs for every changed file, so the
            // apply-to-all option is disabled.
            if (m_extDataModel.CheckInEntireFolder)
            {
                settingsForm.DisableApplyToAllFiles = true;
            }


            //Show the setting form and if the user pressed OK, retrieve the new settings
            if (settingsForm.ShowDialog() == DialogResult.OK)
            {
                m_extDataModel.Relations = settingsForm.Relations;
                m_extDataModel.RecurseChildren = settingsForm.RecurseChildren;
                m_extDataModel.RecurseParents = settingsForm.RecurseParents;
                m_extDataModel.GenerateDwfs = settingsForm.GenerateDwfs;
                m_extDataModel.GenerateDwfsForAllFiles = settingsForm.ApplyToAllFiles;
                m_extDataModel.ExtractBom = settingsForm.ExtractBom;
                // The template is replaced by the form's choice, and SaveSettings later stores its
                // name.
                m_extDataModel.Template = settingsForm.BomTemplate;

                updateSettingsIcons();

                // Reloads the base dialog so new relation and recursion settings take effect in
                // the displayed file list.
                SetDialogData();
            }

            // Disposed on both the OK and cancel paths.
            settingsForm.Dispose();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CheckInExtForm));
            m_bomExtractStatusIcon = new System.Windows.Forms.PictureBox();
            m_dwfPublishStatusIcon = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(m_bomExtractStatusIcon)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(m_dwfPublishStatusIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // m_bomExtractStatusIcon
            // 
            resources.ApplyResources(this.m_bomExtractStatusIcon, "m_bomExtractStatusIcon");
            this.m_bomExtractStatusIcon.Name = "m_bomExtractStatusIcon";
            this.m_helpProviderDialog.SetShowHelp(this.m_bomExtractStatusIcon, ((bool)(resources.GetObject("m_bomExtractStatusIcon.ShowHelp"))));
            this.m_bomExtractStatusIcon.TabStop = false;
            // 
            // m_dwfPublishStatusIcon
            // 
            resources.ApplyResources(this.m_dwfPublishStatusIcon, "m_dwfPublishStatusIcon");
            this.m_dwfPublishStatusIcon.Name = "m_dwfPublishStatusIcon";
            this.m_helpProviderDialog.SetShowHelp(this.m_dwfPublishStatusIcon, ((bool)(resources.GetObject("m_dwfPublishStatusIcon.ShowHelp"))));
            this.m_dwfPublishStatusIcon.TabStop = false;
            // 
            // CheckInExtForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_dwfPublishStatusIcon);
            this.Controls.Add(this.m_bomExtractStatusIcon);
            this.m_helpProviderDialog.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "CheckInExtForm";
            this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.m_bomExtractStatusIcon, 0);
            this.Controls.SetChildIndex(this.m_dwfPublishStatusIcon, 0);
            ((System.ComponentModel.ISupportInitialize)(m_bomExtractStatusIcon)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(m_dwfPublishStatusIcon)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }

}
