/*
 * Adds a product auto-settings panel to the check-in options dialog, for DWF generation and BOM
 * extraction with a chosen template. The constructor loads the persisted check-in options into
 * both the panel and a set of private fields. SaveFormSetting copies the panel's current state
 * into those fields, and init writes the fields back into the panel. SaveOptionSettings writes the
 * panel's state to the persisted options.
 */
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using Connectivity.Explorer.Document;
using Proxy = Connectivity.Services.Document;

namespace Connectivity.Explorer.Component
{
    public class CheckInOptionsExtSettingsForm : CheckInOptionsSettingsForm
    {
        private ProductAutoSettings m_productAutoSettings;
        private bool m_bApplyToAllFiles;
        private bool m_bExtractBom;
        private bool m_bGenerateDwfs = true;
        private string m_extractTemplateName = string.Empty;
        

        public CheckInOptionsExtSettingsForm()
        {
            InitializeComponent();

            // In the designer the persisted options are not read, so the panel keeps the false
            // defaults set in InitializeComponent.
            if ( DesignMode )
                return;

            m_productAutoSettings.GenerateDwfAttachment = 
                m_bGenerateDwfs = ProductCheckInDialogOptions.CreateDwfs;

            m_productAutoSettings.GenerateDwfForAll = 
                m_bApplyToAllFiles = ProductCheckInDialogOptions.ApplyToAll;

            m_productAutoSettings.ExtractBomAndTitleBlock =
                m_bExtractBom = ProductCheckInDialogOptions.ExtractBom;

            m_productAutoSettings.DefaultBomTemplateName =
                m_extractTemplateName = ProductCheckInDialogOptions.BomTemplateName;
        }

        /// <summary>
        /// The base init runs first, and then the panel is reset from the fields. The fields hold
        /// either the persisted values or the values last stored by SaveFormSetting.
        /// </summary>
        protected override void init()
        {
            base.init();

            m_productAutoSettings.GenerateDwfAttachment = m_bGenerateDwfs;
            m_productAutoSettings.GenerateDwfForAll = m_bApplyToAllFiles;
            m_productAutoSettings.ExtractBomAndTitleBlock = m_bExtractBom;
            m_productAutoSettings.DefaultBomTemplateName = m_extractTemplateName;
        }

        public override void SaveOptionSettings()
        {
            base.SaveOptionSettings();
            ProductCheckInDialogOptions.CreateDwfs = m_productAutoSettings.GenerateDwfAttachment;
            ProductCheckInDialogOptions.ApplyToAll = m_productAutoSettings.GenerateDwfForAll;

            // Bom Extract
            ProductCheckInDialogOptions.ExtractBom = m_productAutoSettings.ExtractBomAndTitleBlock;
            // The template name is persisted only while extraction is on, so turning extraction
            // off keeps the last saved name.
            if (m_productAutoSettings.ExtractBomAndTitleBlock)
                ProductCheckInDialogOptions.BomTemplateName = m_productAutoSettings.SelectedBomTemplateName;
        }

        public override void SaveFormSetting()
        {
            base.SaveFormSetting();
            m_bGenerateDwfs = m_productAutoSettings.GenerateDwfAttachment;
            m_bApplyToAllFiles = m_productAutoSettings.GenerateDwfForAll;
            m_bExtractBom = m_productAutoSettings.ExtractBomAndTitleBlock;
            m_extractTemplateName = m_productAutoSettings.SelectedBomTemplateName;
        }
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(
                typeof(CheckInOptionsExtSettingsForm));
            this.m_productAutoSettings = new ProductAutoSettings();
            this.SuspendLayout();
            // 
            // m_okButton
            // 
            resources.ApplyResources(this.m_okButton, "m_okButton");
            this.m_helpProviderDialog.SetShowHelp(this.m_okButton, ((bool)(resources.GetObject("m_okButton.ShowHelp"))));
            // 
            // m_cancelButton
            // 
            resources.ApplyResources(this.m_cancelButton, "m_cancelButton");
            this.m_helpProviderDialog.SetShowHelp(this.m_cancelButton, ((bool)(resources.GetObject("m_cancelButton.ShowHelp"))));
            // 
            // m_helpButton
            // 
            resources.ApplyResources(this.m_helpButton, "m_helpButton");
            this.m_helpProviderDialog.SetShowHelp(this.m_helpButton, ((bool)(resources.GetObject("m_helpButton.ShowHelp"))));
            // 
            // m_productAutoSettings
            // 
            this.m_productAutoSettings.ExtractBomAndTitleBlock = false;
            this.m_productAutoSettings.GenerateDwfAttachment = false;
            this.m_productAutoSettings.GenerateDwfForAll = false;
            resources.ApplyResources(this.m_productAutoSettings, "m_productAutoSettings");
            this.m_productAutoSettings.Name = "m_productAutoSettings";
            // 
            // CheckInOptionsExtSettingsForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_productAutoSettings);
            this.m_helpProviderDialog.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "CheckInOptionsExtSettingsForm";
            this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.m_okButton, 0);
            this.Controls.SetChildIndex(this.m_cancelButton, 0);
            this.Controls.SetChildIndex(this.m_helpButton, 0);
            this.Controls.SetChildIndex(this.m_productAutoSettings, 0);
            this.ResumeLayout(false);

        }

    }
}
