/*
 * Shows the vault command options: two check boxes control whether the check-in dialog is
 * suppressed for normal check-in and for check-in on file close, and each box has a settings
 * button that opens its own OptionSettingsDlg. On load the boxes take their state from
 * SuppressCheckInDialog and SuppressCheckInDialogOnFileClose, and each settings button is enabled
 * only while its box is checked. OK and Apply write the sub-dialog settings and both box states
 * back through SaveOptionSettings, then save the global preferences. Cancel reloads the global
 * preferences instead. Help requested inside either sub-dialog is passed on to the owner through
 * OnOptionSettingsHelp.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;

namespace Connectivity.CVC.Forms
{
	/// <summary>
	/// This dialog display the option for
	/// the commands related to the vault.
	/// </summary>
	public class OptionDlg : Connectivity.Common.CommonDialog
	{
		public event EventHandler OnHelp;

		/// <summary>
		/// Raised with the sub-dialog as sender whenever either check-in settings dialog raises its
		/// own OnHelp event.
		/// </summary>
		public event EventHandler OnOptionSettingsHelp;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// One settings dialog per check-in mode, kept for the dialog's lifetime so settings edited
		/// in them can be saved later by SaveOptionSettings.
		/// </summary>
		private OptionSettingsDlg m_checkInDlg = null;
        private OptionSettingsDlg m_checkInCloseDlg = null;
		private System.Windows.Forms.GroupBox m_generalOptionsGroupBox;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button m_promptsButton;
		private System.Windows.Forms.GroupBox m_dialogSuppressionGroupBox;
		private System.Windows.Forms.Button m_okButton;
		private System.Windows.Forms.Button m_cancelButton;
		private System.Windows.Forms.Button m_applyButton;
		private System.Windows.Forms.Button m_helpButton;
        private System.Windows.Forms.CheckBox m_checkInCheckBox;
        private System.Windows.Forms.Button m_checkInSettingsButton;
        private System.Windows.Forms.CheckBox m_checkInOnCloseCheckBox;
        private System.Windows.Forms.Button m_checkInOnCloseSettingsButton;

		/// <summary>
		/// Feature flags handed to both OptionSettingsDlg instances; the parameterless constructor
		/// keeps all three true.
		/// </summary>
		private bool m_bSupportDepedency = true;
		private bool m_bSupportPublishDWF = true;
		private bool m_bSupportDeleteLocalCopy = true;
	
        /// <summary>
		/// Construct an Option Dialog. This dialog provides access to all
		/// the behavior options
		/// </summary>
		public OptionDlg()
		{   
			Util.FixFPU();
			InitializeComponent();
			// Sub-dialogs are built here so their help events are wired to
			// HandlerOptionSettingsHelp from the start.
			m_checkInDlg = new OptionSettingsDlg( OptionSettingDlgType.CheckInDlg,m_bSupportPublishDWF,m_bSupportDepedency, m_bSupportDeleteLocalCopy);
			m_checkInDlg.OnHelp += new EventHandler( HandlerOptionSettingsHelp );
			m_checkInCloseDlg = new OptionSettingsDlg( OptionSettingDlgType.CheckInDlgOnFileClose,m_bSupportPublishDWF,m_bSupportDepedency, m_bSupportDeleteLocalCopy);
			m_checkInCloseDlg.OnHelp += new EventHandler( HandlerOptionSettingsHelp );
		}

		public OptionDlg(bool bSupportPublishDWF, bool bSupportDepedency, bool bSupportDeleteLocalCopy)
		{
			Util.FixFPU();
			// The flags must be stored before the sub-dialogs are constructed below, or those
			// dialogs would receive the default true values instead of the caller's.
			m_bSupportDepedency = bSupportDepedency;
            m_bSupportPublishDWF = bSupportPublishDWF;
			m_bSupportDeleteLocalCopy = bSupportDeleteLocalCopy;
			InitializeComponent();
			m_checkInDlg = new OptionSettingsDlg( OptionSettingDlgType.CheckInDlg,m_bSupportPublishDWF,m_bSupportDepedency, m_bSupportDeleteLocalCopy);
			m_checkInDlg.OnHelp += new EventHandler( HandlerOptionSettingsHelp );
			m_checkInCloseDlg = new OptionSettingsDlg( OptionSettingDlgType.CheckInDlgOnFileClose,m_bSupportPublishDWF,m_bSupportDepedency, m_bSupportDeleteLocalCopy);
			m_checkInCloseDlg.OnHelp += new EventHandler( HandlerOptionSettingsHelp );
		}

		

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only managed designer components are released here; the base class handles the rest.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void OptionDlg_Load(object sender, System.EventArgs e)
		{
			PageGeneral_Load();
		}

		/// <summary>
		/// Load the General page of the options page
		/// </summary>
		private void PageGeneral_Load()
		{
            // The settings button follows the check box, so a user can only open check-in settings
            // while that dialog is being suppressed.
            m_checkInCheckBox.Checked = SuppressCheckInDialog.SuppressSetting;
            if (m_checkInCheckBox.Checked)
                m_checkInSettingsButton.Enabled = true;
            else
                m_checkInSettingsButton.Enabled = false;


            m_checkInOnCloseCheckBox.Checked = SuppressCheckInDialogOnFileClose.SuppressSetting;
            if (m_checkInOnCloseCheckBox.Checked)
                m_checkInOnCloseSettingsButton.Enabled = true;
            else
                m_checkInOnCloseSettingsButton.Enabled = false;


        }

		/// <summary>
		/// Persist the option settings
		/// </summary>
		private void SaveOptionSettings()
		{
			// Each sub-dialog saves its own settings before the matching suppression flag is
			// written from its check box; a null sub-dialog is skipped, but its flag is still
			// written.
			if( m_checkInDlg != null)
				m_checkInDlg.SaveOptionSettings();

            //how should the check-in command be invoked
            SuppressCheckInDialog.SuppressSetting = m_checkInCheckBox.Checked;

            if (m_checkInCloseDlg != null)
                m_checkInCloseDlg.SaveOptionSettings();

            //how should the check-in command be invoked
            SuppressCheckInDialogOnFileClose.SuppressSetting = m_checkInOnCloseCheckBox.Checked;
        }
     
		/// <summary>
		/// Called when the HELP button is hit on the Check In Dialog
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void HandlerOptionSettingsHelp(object sender, EventArgs e)
		{
			//forward the event somewhere else
			if (OnOptionSettingsHelp != null)
				OnOptionSettingsHelp(sender, e);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(OptionDlg));
			this.m_generalOptionsGroupBox = new System.Windows.Forms.GroupBox();
			this.m_promptsButton = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.m_dialogSuppressionGroupBox = new System.Windows.Forms.GroupBox();
			this.m_checkInOnCloseSettingsButton = new System.Windows.Forms.Button();
			this.m_checkInOnCloseCheckBox = new System.Windows.Forms.CheckBox();
			this.m_checkInSettingsButton = new System.Windows.Forms.Button();
			this.m_checkInCheckBox = new System.Windows.Forms.CheckBox();
			this.m_okButton = new System.Windows.Forms.Button();
			this.m_cancelButton = new System.Windows.Forms.Button();
			this.m_applyButton = new System.Windows.Forms.Button();
			this.m_helpButton = new System.Windows.Forms.Button();
			this.m_generalOptionsGroupBox.SuspendLayout();
			this.m_dialogSuppressionGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_generalOptionsGroupBox
			// 
			this.m_generalOptionsGroupBox.AccessibleDescription = resources.GetString("m_generalOptionsGroupBox.AccessibleDescription");
			this.m_generalOptionsGroupBox.AccessibleName = resources.GetString("m_generalOptionsGroupBox.AccessibleName");
			this.m_generalOptionsGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_generalOptionsGroupBox.Anchor")));
			this.m_generalOptionsGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_generalOptionsGroupBox.BackgroundImage")));
			this.m_generalOptionsGroupBox.Controls.Add(this.m_promptsButton);
			this.m_generalOptionsGroupBox.Controls.Add(this.label1);
			this.m_generalOptionsGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_generalOptionsGroupBox.Dock")));
			this.m_generalOptionsGroupBox.Enabled = ((bool)(resources.GetObject("m_generalOptionsGroupBox.Enabled")));
			this.m_generalOptionsGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_generalOptionsGroupBox.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_generalOptionsGroupBox, resources.GetString("m_generalOptionsGroupBox.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_generalOptionsGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_generalOptionsGroupBox.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_generalOptionsGroupBox, resources.GetString("m_generalOptionsGroupBox.HelpString"));
			this.m_generalOptionsGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_generalOptionsGroupBox.ImeMode")));
			this.m_generalOptionsGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_generalOptionsGroupBox.Location")));
			this.m_generalOptionsGroupBox.Name = "m_generalOptionsGroupBox";
			this.m_generalOptionsGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_generalOptionsGroupBox.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_generalOptionsGroupBox, ((bool)(resources.GetObject("m_generalOptionsGroupBox.ShowHelp"))));
			this.m_generalOptionsGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_generalOptionsGroupBox.Size")));
			this.m_generalOptionsGroupBox.TabIndex = ((int)(resources.GetObject("m_generalOptionsGroupBox.TabIndex")));
			this.m_generalOptionsGroupBox.TabStop = false;
			this.m_generalOptionsGroupBox.Text = resources.GetString("m_generalOptionsGroupBox.Text");
			this.m_generalOptionsGroupBox.Visible = ((bool)(resources.GetObject("m_generalOptionsGroupBox.Visible")));
			// 
			// m_promptsButton
			// 
			this.m_promptsButton.AccessibleDescription = resources.GetString("m_promptsButton.AccessibleDescription");
			this.m_promptsButton.AccessibleName = resources.GetString("m_promptsButton.AccessibleName");
			this.m_promptsButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_promptsButton.Anchor")));
			this.m_promptsButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_promptsButton.BackgroundImage")));
			this.m_promptsButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_promptsButton.Dock")));
			this.m_promptsButton.Enabled = ((bool)(resources.GetObject("m_promptsButton.Enabled")));
			this.m_promptsButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_promptsButton.FlatStyle")));
			this.m_promptsButton.Font = ((System.Drawing.Font)(resources.GetObject("m_promptsButton.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_promptsButton, resources.GetString("m_promptsButton.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_promptsButton, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_promptsButton.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_promptsButton, resources.GetString("m_promptsButton.HelpString"));
			this.m_promptsButton.Image = ((System.Drawing.Image)(resources.GetObject("m_promptsButton.Image")));
			this.m_promptsButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_promptsButton.ImageAlign")));
			this.m_promptsButton.ImageIndex = ((int)(resources.GetObject("m_promptsButton.ImageIndex")));
			this.m_promptsButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_promptsButton.ImeMode")));
			this.m_promptsButton.Location = ((System.Drawing.Point)(resources.GetObject("m_promptsButton.Location")));
			this.m_promptsButton.Name = "m_promptsButton";
			this.m_promptsButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_promptsButton.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_promptsButton, ((bool)(resources.GetObject("m_promptsButton.ShowHelp"))));
			this.m_promptsButton.Size = ((System.Drawing.Size)(resources.GetObject("m_promptsButton.Size")));
			this.m_promptsButton.TabIndex = ((int)(resources.GetObject("m_promptsButton.TabIndex")));
			this.m_promptsButton.Text = resources.GetString("m_promptsButton.Text");
			this.m_promptsButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_promptsButton.TextAlign")));
			this.m_promptsButton.Visible = ((bool)(resources.GetObject("m_promptsButton.Visible")));
			this.m_promptsButton.Click += new System.EventHandler(this.m_promptsButton_Click);
			// 
			// label1
			// 
			this.label1.AccessibleDescription = resources.GetString("label1.AccessibleDescription");
			this.label1.AccessibleName = resources.GetString("label1.AccessibleName");
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label1.Anchor")));
			this.label1.AutoSize = ((bool)(resources.GetObject("label1.AutoSize")));
			this.label1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label1.Dock")));
			this.label1.Enabled = ((bool)(resources.GetObject("label1.Enabled")));
			this.label1.Font = ((System.Drawing.Font)(resources.GetObject("label1.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.label1, resources.GetString("label1.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.label1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label1.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.label1, resources.GetString("label1.HelpString"));
			this.label1.Image = ((System.Drawing.Image)(resources.GetObject("label1.Image")));
			this.label1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.ImageAlign")));
			this.label1.ImageIndex = ((int)(resources.GetObject("label1.ImageIndex")));
			this.label1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label1.ImeMode")));
			this.label1.Location = ((System.Drawing.Point)(resources.GetObject("label1.Location")));
			this.label1.Name = "label1";
			this.label1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label1.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			this.label1.Size = ((System.Drawing.Size)(resources.GetObject("label1.Size")));
			this.label1.TabIndex = ((int)(resources.GetObject("label1.TabIndex")));
			this.label1.Text = resources.GetString("label1.Text");
			this.label1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.TextAlign")));
			this.label1.Visible = ((bool)(resources.GetObject("label1.Visible")));
			// 
			// m_dialogSuppressionGroupBox
			// 
			this.m_dialogSuppressionGroupBox.AccessibleDescription = resources.GetString("m_dialogSuppressionGroupBox.AccessibleDescription");
			this.m_dialogSuppressionGroupBox.AccessibleName = resources.GetString("m_dialogSuppressionGroupBox.AccessibleName");
			this.m_dialogSuppressionGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_dialogSuppressionGroupBox.Anchor")));
			this.m_dialogSuppressionGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_dialogSuppressionGroupBox.BackgroundImage")));
			this.m_dialogSuppressionGroupBox.Controls.Add(this.m_checkInOnCloseSettingsButton);
			this.m_dialogSuppressionGroupBox.Controls.Add(this.m_checkInOnCloseCheckBox);
			this.m_dialogSuppressionGroupBox.Controls.Add(this.m_checkInSettingsButton);
			this.m_dialogSuppressionGroupBox.Controls.Add(this.m_checkInCheckBox);
			this.m_dialogSuppressionGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_dialogSuppressionGroupBox.Dock")));
			this.m_dialogSuppressionGroupBox.Enabled = ((bool)(resources.GetObject("m_dialogSuppressionGroupBox.Enabled")));
			this.m_dialogSuppressionGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_dialogSuppressionGroupBox.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_dialogSuppressionGroupBox, resources.GetString("m_dialogSuppressionGroupBox.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_dialogSuppressionGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_dialogSuppressionGroupBox.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_dialogSuppressionGroupBox, resources.GetString("m_dialogSuppressionGroupBox.HelpString"));
			this.m_dialogSuppressionGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_dialogSuppressionGroupBox.ImeMode")));
			this.m_dialogSuppressionGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_dialogSuppressionGroupBox.Location")));
			this.m_dialogSuppressionGroupBox.Name = "m_dialogSuppressionGroupBox";
			this.m_dialogSuppressionGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_dialogSuppressionGroupBox.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_dialogSuppressionGroupBox, ((bool)(resources.GetObject("m_dialogSuppressionGroupBox.ShowHelp"))));
			this.m_dialogSuppressionGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_dialogSuppressionGroupBox.Size")));
			this.m_dialogSuppressionGroupBox.TabIndex = ((int)(resources.GetObject("m_dialogSuppressionGroupBox.TabIndex")));
			this.m_dialogSuppressionGroupBox.TabStop = false;
			this.m_dialogSuppressionGroupBox.Text = resources.GetString("m_dialogSuppressionGroupBox.Text");
			this.m_dialogSuppressionGroupBox.Visible = ((bool)(resources.GetObject("m_dialogSuppressionGroupBox.Visible")));
			// 
			// m_checkInOnCloseSettingsButton
			// 
			this.m_checkInOnCloseSettingsButton.AccessibleDescription = resources.GetString("m_checkInOnCloseSettingsButton.AccessibleDescription");
			this.m_checkInOnCloseSettingsButton.AccessibleName = resources.GetString("m_checkInOnCloseSettingsButton.AccessibleName");
			this.m_checkInOnCloseSettingsButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkInOnCloseSettingsButton.Anchor")));
			this.m_checkInOnCloseSettingsButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkInOnCloseSettingsButton.BackgroundImage")));
			this.m_checkInOnCloseSettingsButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkInOnCloseSettingsButton.Dock")));
			this.m_checkInOnCloseSettingsButton.Enabled = ((bool)(resources.GetObject("m_checkInOnCloseSettingsButton.Enabled")));
			this.m_checkInOnCloseSettingsButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkInOnCloseSettingsButton.FlatStyle")));
			this.m_checkInOnCloseSettingsButton.Font = ((System.Drawing.Font)(resources.GetObject("m_checkInOnCloseSettingsButton.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_checkInOnCloseSettingsButton, resources.GetString("m_checkInOnCloseSettingsButton.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_checkInOnCloseSettingsButton, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInOnCloseSettingsButton.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_checkInOnCloseSettingsButton, resources.GetString("m_checkInOnCloseSettingsButton.HelpString"));
			this.m_checkInOnCloseSettingsButton.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInOnCloseSettingsButton.Image")));
			this.m_checkInOnCloseSettingsButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInOnCloseSettingsButton.ImageAlign")));
			this.m_checkInOnCloseSettingsButton.ImageIndex = ((int)(resources.GetObject("m_checkInOnCloseSettingsButton.ImageIndex")));
			this.m_checkInOnCloseSettingsButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInOnCloseSettingsButton.ImeMode")));
			this.m_checkInOnCloseSettingsButton.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInOnCloseSettingsButton.Location")));
			this.m_checkInOnCloseSettingsButton.Name = "m_checkInOnCloseSettingsButton";
			this.m_checkInOnCloseSettingsButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInOnCloseSettingsButton.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_checkInOnCloseSettingsButton, ((bool)(resources.GetObject("m_checkInOnCloseSettingsButton.ShowHelp"))));
			this.m_checkInOnCloseSettingsButton.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInOnCloseSettingsButton.Size")));
			this.m_checkInOnCloseSettingsButton.TabIndex = ((int)(resources.GetObject("m_checkInOnCloseSettingsButton.TabIndex")));
			this.m_checkInOnCloseSettingsButton.Text = resources.GetString("m_checkInOnCloseSettingsButton.Text");
			this.m_checkInOnCloseSettingsButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInOnCloseSettingsButton.TextAlign")));
			this.m_checkInOnCloseSettingsButton.Visible = ((bool)(resources.GetObject("m_checkInOnCloseSettingsButton.Visible")));
			this.m_checkInOnCloseSettingsButton.Click += new System.EventHandler(this.m_checkInOnCloseSettingsButton_Click);
			// 
			// m_checkInOnCloseCheckBox
			// 
			this.m_checkInOnCloseCheckBox.AccessibleDescription = resources.GetString("m_checkInOnCloseCheckBox.AccessibleDescription");
			this.m_checkInOnCloseCheckBox.AccessibleName = resources.GetString("m_checkInOnCloseCheckBox.AccessibleName");
			this.m_checkInOnCloseCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkInOnCloseCheckBox.Anchor")));
			this.m_checkInOnCloseCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_checkInOnCloseCheckBox.Appearance")));
			this.m_checkInOnCloseCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkInOnCloseCheckBox.BackgroundImage")));
			this.m_checkInOnCloseCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInOnCloseCheckBox.CheckAlign")));
			this.m_checkInOnCloseCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkInOnCloseCheckBox.Dock")));
			this.m_checkInOnCloseCheckBox.Enabled = ((bool)(resources.GetObject("m_checkInOnCloseCheckBox.Enabled")));
			this.m_checkInOnCloseCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkInOnCloseCheckBox.FlatStyle")));
			this.m_checkInOnCloseCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_checkInOnCloseCheckBox.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_checkInOnCloseCheckBox, resources.GetString("m_checkInOnCloseCheckBox.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_checkInOnCloseCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInOnCloseCheckBox.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_checkInOnCloseCheckBox, resources.GetString("m_checkInOnCloseCheckBox.HelpString"));
			this.m_checkInOnCloseCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInOnCloseCheckBox.Image")));
			this.m_checkInOnCloseCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInOnCloseCheckBox.ImageAlign")));
			this.m_checkInOnCloseCheckBox.ImageIndex = ((int)(resources.GetObject("m_checkInOnCloseCheckBox.ImageIndex")));
			this.m_checkInOnCloseCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInOnCloseCheckBox.ImeMode")));
			this.m_checkInOnCloseCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInOnCloseCheckBox.Location")));
			this.m_checkInOnCloseCheckBox.Name = "m_checkInOnCloseCheckBox";
			this.m_checkInOnCloseCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInOnCloseCheckBox.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_checkInOnCloseCheckBox, ((bool)(resources.GetObject("m_checkInOnCloseCheckBox.ShowHelp"))));
			this.m_checkInOnCloseCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInOnCloseCheckBox.Size")));
			this.m_checkInOnCloseCheckBox.TabIndex = ((int)(resources.GetObject("m_checkInOnCloseCheckBox.TabIndex")));
			this.m_checkInOnCloseCheckBox.Text = resources.GetString("m_checkInOnCloseCheckBox.Text");
			this.m_checkInOnCloseCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInOnCloseCheckBox.TextAlign")));
			this.m_checkInOnCloseCheckBox.Visible = ((bool)(resources.GetObject("m_checkInOnCloseCheckBox.Visible")));
			this.m_checkInOnCloseCheckBox.CheckedChanged += new System.EventHandler(this.m_checkInCloseCheckBox_CheckedChanged);
			// 
			// m_checkInSettingsButton
			// 
			this.m_checkInSettingsButton.AccessibleDescription = resources.GetString("m_checkInSettingsButton.AccessibleDescription");
			this.m_checkInSettingsButton.AccessibleName = resources.GetString("m_checkInSettingsButton.AccessibleName");
			this.m_checkInSettingsButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkInSettingsButton.Anchor")));
			this.m_checkInSettingsButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkInSettingsButton.BackgroundImage")));
			this.m_checkInSettingsButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkInSettingsButton.Dock")));
			this.m_checkInSettingsButton.Enabled = ((bool)(resources.GetObject("m_checkInSettingsButton.Enabled")));
			this.m_checkInSettingsButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkInSettingsButton.FlatStyle")));
			this.m_checkInSettingsButton.Font = ((System.Drawing.Font)(resources.GetObject("m_checkInSettingsButton.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_checkInSettingsButton, resources.GetString("m_checkInSettingsButton.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_checkInSettingsButton, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInSettingsButton.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_checkInSettingsButton, resources.GetString("m_checkInSettingsButton.HelpString"));
			this.m_checkInSettingsButton.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInSettingsButton.Image")));
			this.m_checkInSettingsButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInSettingsButton.ImageAlign")));
			this.m_checkInSettingsButton.ImageIndex = ((int)(resources.GetObject("m_checkInSettingsButton.ImageIndex")));
			this.m_checkInSettingsButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInSettingsButton.ImeMode")));
			this.m_checkInSettingsButton.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInSettingsButton.Location")));
			this.m_checkInSettingsButton.Name = "m_checkInSettingsButton";
			this.m_checkInSettingsButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInSettingsButton.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_checkInSettingsButton, ((bool)(resources.GetObject("m_checkInSettingsButton.ShowHelp"))));
			this.m_checkInSettingsButton.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInSettingsButton.Size")));
			this.m_checkInSettingsButton.TabIndex = ((int)(resources.GetObject("m_checkInSettingsButton.TabIndex")));
			this.m_checkInSettingsButton.Text = resources.GetString("m_checkInSettingsButton.Text");
			this.m_checkInSettingsButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInSettingsButton.TextAlign")));
			this.m_checkInSettingsButton.Visible = ((bool)(resources.GetObject("m_checkInSettingsButton.Visible")));
			this.m_checkInSettingsButton.Click += new System.EventHandler(this.m_checkInSettingsButton_Click);
			// 
			// m_checkInCheckBox
			// 
			this.m_checkInCheckBox.AccessibleDescription = resources.GetString("m_checkInCheckBox.AccessibleDescription");
			this.m_checkInCheckBox.AccessibleName = resources.GetString("m_checkInCheckBox.AccessibleName");
			this.m_checkInCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkInCheckBox.Anchor")));
			this.m_checkInCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_checkInCheckBox.Appearance")));
			this.m_checkInCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkInCheckBox.BackgroundImage")));
			this.m_checkInCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCheckBox.CheckAlign")));
			this.m_checkInCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkInCheckBox.Dock")));
			this.m_checkInCheckBox.Enabled = ((bool)(resources.GetObject("m_checkInCheckBox.Enabled")));
			this.m_checkInCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkInCheckBox.FlatStyle")));
			this.m_checkInCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_checkInCheckBox.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_checkInCheckBox, resources.GetString("m_checkInCheckBox.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_checkInCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInCheckBox.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_checkInCheckBox, resources.GetString("m_checkInCheckBox.HelpString"));
			this.m_checkInCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInCheckBox.Image")));
			this.m_checkInCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCheckBox.ImageAlign")));
			this.m_checkInCheckBox.ImageIndex = ((int)(resources.GetObject("m_checkInCheckBox.ImageIndex")));
			this.m_checkInCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInCheckBox.ImeMode")));
			this.m_checkInCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInCheckBox.Location")));
			this.m_checkInCheckBox.Name = "m_checkInCheckBox";
			this.m_checkInCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInCheckBox.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_checkInCheckBox, ((bool)(resources.GetObject("m_checkInCheckBox.ShowHelp"))));
			this.m_checkInCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInCheckBox.Size")));
			this.m_checkInCheckBox.TabIndex = ((int)(resources.GetObject("m_checkInCheckBox.TabIndex")));
			this.m_checkInCheckBox.Text = resources.GetString("m_checkInCheckBox.Text");
			this.m_checkInCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCheckBox.TextAlign")));
			this.m_checkInCheckBox.Visible = ((bool)(resources.GetObject("m_checkInCheckBox.Visible")));
			this.m_checkInCheckBox.CheckedChanged += new System.EventHandler(this.m_checkInCheckBox_CheckedChanged);
			// 
			// m_okButton
			// 
			this.m_okButton.AccessibleDescription = resources.GetString("m_okButton.AccessibleDescription");
			this.m_okButton.AccessibleName = resources.GetString("m_okButton.AccessibleName");
			this.m_okButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_okButton.Anchor")));
			this.m_okButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_okButton.BackgroundImage")));
			this.m_okButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_okButton.Dock")));
			this.m_okButton.Enabled = ((bool)(resources.GetObject("m_okButton.Enabled")));
			this.m_okButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_okButton.FlatStyle")));
			this.m_okButton.Font = ((System.Drawing.Font)(resources.GetObject("m_okButton.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_okButton, resources.GetString("m_okButton.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_okButton, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_okButton.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_okButton, resources.GetString("m_okButton.HelpString"));
			this.m_okButton.Image = ((System.Drawing.Image)(resources.GetObject("m_okButton.Image")));
			this.m_okButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_okButton.ImageAlign")));
			this.m_okButton.ImageIndex = ((int)(resources.GetObject("m_okButton.ImageIndex")));
			this.m_okButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_okButton.ImeMode")));
			this.m_okButton.Location = ((System.Drawing.Point)(resources.GetObject("m_okButton.Location")));
			this.m_okButton.Name = "m_okButton";
			this.m_okButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_okButton.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_okButton, ((bool)(resources.GetObject("m_okButton.ShowHelp"))));
			this.m_okButton.Size = ((System.Drawing.Size)(resources.GetObject("m_okButton.Size")));
			this.m_okButton.TabIndex = ((int)(resources.GetObject("m_okButton.TabIndex")));
			this.m_okButton.Text = resources.GetString("m_okButton.Text");
			this.m_okButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_okButton.TextAlign")));
			this.m_okButton.Visible = ((bool)(resources.GetObject("m_okButton.Visible")));
			this.m_okButton.Click += new System.EventHandler(this.m_okButton_Click);
			// 
			// m_cancelButton
			// 
			this.m_cancelButton.AccessibleDescription = resources.GetString("m_cancelButton.AccessibleDescription");
			this.m_cancelButton.AccessibleName = resources.GetString("m_cancelButton.AccessibleName");
			this.m_cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_cancelButton.Anchor")));
			this.m_cancelButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_cancelButton.BackgroundImage")));
			this.m_cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.m_cancelButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_cancelButton.Dock")));
			this.m_cancelButton.Enabled = ((bool)(resources.GetObject("m_cancelButton.Enabled")));
			this.m_cancelButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_cancelButton.FlatStyle")));
			this.m_cancelButton.Font = ((System.Drawing.Font)(resources.GetObject("m_cancelButton.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_cancelButton, resources.GetString("m_cancelButton.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_cancelButton, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_cancelButton.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_cancelButton, resources.GetString("m_cancelButton.HelpString"));
			this.m_cancelButton.Image = ((System.Drawing.Image)(resources.GetObject("m_cancelButton.Image")));
			this.m_cancelButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_cancelButton.ImageAlign")));
			this.m_cancelButton.ImageIndex = ((int)(resources.GetObject("m_cancelButton.ImageIndex")));
			this.m_cancelButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_cancelButton.ImeMode")));
			this.m_cancelButton.Location = ((System.Drawing.Point)(resources.GetObject("m_cancelButton.Location")));
			this.m_cancelButton.Name = "m_cancelButton";
			this.m_cancelButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_cancelButton.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_cancelButton, ((bool)(resources.GetObject("m_cancelButton.ShowHelp"))));
			this.m_cancelButton.Size = ((System.Drawing.Size)(resources.GetObject("m_cancelButton.Size")));
			this.m_cancelButton.TabIndex = ((int)(resources.GetObject("m_cancelButton.TabIndex")));
			this.m_cancelButton.Text = resources.GetString("m_cancelButton.Text");
			this.m_cancelButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_cancelButton.TextAlign")));
			this.m_cancelButton.Visible = ((bool)(resources.GetObject("m_cancelButton.Visible")));
			this.m_cancelButton.Click += new System.EventHandler(this.m_cancelButton_Click);
			// 
			// m_applyButton
			// 
			this.m_applyButton.AccessibleDescription = resources.GetString("m_applyButton.AccessibleDescription");
			this.m_applyButton.AccessibleName = resources.GetString("m_applyButton.AccessibleName");
			this.m_applyButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_applyButton.Anchor")));
			this.m_applyButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_applyButton.BackgroundImage")));
			this.m_applyButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_applyButton.Dock")));
			this.m_applyButton.Enabled = ((bool)(resources.GetObject("m_applyButton.Enabled")));
			this.m_applyButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_applyButton.FlatStyle")));
			this.m_applyButton.Font = ((System.Drawing.Font)(resources.GetObject("m_applyButton.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_applyButton, resources.GetString("m_applyButton.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_applyButton, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_applyButton.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_applyButton, resources.GetString("m_applyButton.HelpString"));
			this.m_applyButton.Image = ((System.Drawing.Image)(resources.GetObject("m_applyButton.Image")));
			this.m_applyButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_applyButton.ImageAlign")));
			this.m_applyButton.ImageIndex = ((int)(resources.GetObject("m_applyButton.ImageIndex")));
			this.m_applyButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_applyButton.ImeMode")));
			this.m_applyButton.Location = ((System.Drawing.Point)(resources.GetObject("m_applyButton.Location")));
			this.m_applyButton.Name = "m_applyButton";
			this.m_applyButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_applyButton.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_applyButton, ((bool)(resources.GetObject("m_applyButton.ShowHelp"))));
			this.m_applyButton.Size = ((System.Drawing.Size)(resources.GetObject("m_applyButton.Size")));
			this.m_applyButton.TabIndex = ((int)(resources.GetObject("m_applyButton.TabIndex")));
			this.m_applyButton.Text = resources.GetString("m_applyButton.Text");
			this.m_applyButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_applyButton.TextAlign")));
			this.m_applyButton.Visible = ((bool)(resources.GetObject("m_applyButton.Visible")));
			this.m_applyButton.Click += new System.EventHandler(this.m_applyButton_Click);
			// 
			// m_helpButton
			// 
			this.m_helpButton.AccessibleDescription = resources.GetString("m_helpButton.AccessibleDescription");
			this.m_helpButton.AccessibleName = resources.GetString("m_helpButton.AccessibleName");
			this.m_helpButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_helpButton.Anchor")));
			this.m_helpButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_helpButton.BackgroundImage")));
			this.m_helpButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_helpButton.Dock")));
			this.m_helpButton.Enabled = ((bool)(resources.GetObject("m_helpButton.Enabled")));
			this.m_helpButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_helpButton.FlatStyle")));
			this.m_helpButton.Font = ((System.Drawing.Font)(resources.GetObject("m_helpButton.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_helpButton, resources.GetString("m_helpButton.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_helpButton, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_helpButton.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_helpButton, resources.GetString("m_helpButton.HelpString"));
			this.m_helpButton.Image = ((System.Drawing.Image)(resources.GetObject("m_helpButton.Image")));
			this.m_helpButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_helpButton.ImageAlign")));
			this.m_helpButton.ImageIndex = ((int)(resources.GetObject("m_helpButton.ImageIndex")));
			this.m_helpButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_helpButton.ImeMode")));
			this.m_helpButton.Location = ((System.Drawing.Point)(resources.GetObject("m_helpButton.Location")));
			this.m_helpButton.Name = "m_helpButton";
			this.m_helpButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_helpButton.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_helpButton, ((bool)(resources.GetObject("m_helpButton.ShowHelp"))));
			this.m_helpButton.Size = ((System.Drawing.Size)(resources.GetObject("m_helpButton.Size")));
			this.m_helpButton.TabIndex = ((int)(resources.GetObject("m_helpButton.TabIndex")));
			this.m_helpButton.Text = resources.GetString("m_helpButton.Text");
			this.m_helpButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_helpButton.TextAlign")));
			this.m_helpButton.Visible = ((bool)(resources.GetObject("m_helpButton.Visible")));
			this.m_helpButton.Click += new System.EventHandler(this.m_helpButton_Click);
			// 
			// OptionDlg
			// 
			this.AcceptButton = this.m_okButton;
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.CancelButton = this.m_cancelButton;
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.Add(this.m_helpButton);
			this.Controls.Add(this.m_applyButton);
			this.Controls.Add(this.m_cancelButton);
			this.Controls.Add(this.m_okButton);
			this.Controls.Add(this.m_dialogSuppressionGroupBox);
			this.Controls.Add(this.m_generalOptionsGroupBox);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.HelpKeyword = "ID_options_Page.htm";
			this.m_helpProviderDialog.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "OptionDlg";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.Load += new System.EventHandler(this.OptionDlg_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.OptionDlg_HelpRequested);
			this.m_generalOptionsGroupBox.ResumeLayout(false);
			this.m_dialogSuppressionGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
        /// <summary>
        /// Opens the prompt configuration dialog modally on the shared prompt manager; its result
        /// is ignored.
        /// </summary>
        private void m_promptsButton_Click(object sender, System.EventArgs e)
        {
            Connectivity.Common.PromptConfigurationDialog dlg = new Connectivity.Common.PromptConfigurationDialog(InventorVaultPromptMgr.PromptManager);

            dlg.ShowDialog();

        }

		private void m_checkInSettingsButton_Click(object sender, System.EventArgs e)
		{
			// Rebuilds the dialog if it is null, so the button keeps working even if the field was
			// cleared.
			if (m_checkInDlg == null)
				m_checkInDlg = new OptionSettingsDlg( OptionSettingDlgType.CheckInDlg,m_bSupportPublishDWF,m_bSupportDepedency, m_bSupportDeleteLocalCopy);

			m_checkInDlg.ShowDialog();
		}

        private void m_checkInOnCloseSettingsButton_Click(object sender, System.EventArgs e)
        {
            if (m_checkInCloseDlg == null)
                m_checkInCloseDlg = new OptionSettingsDlg(OptionSettingDlgType.CheckInDlgOnFileClose, m_bSupportPublishDWF, m_bSupportDepedency, m_bSupportDeleteLocalCopy);

            m_checkInCloseDlg.ShowDialog();
        }

		/// <summary>
		/// Writes the dialog state through SaveOptionSettings, saves the global preferences with an
		/// empty vault name, then closes with an OK result.
		/// </summary>
		private void m_okButton_Click(object sender, System.EventArgs e)
		{
            SaveOptionSettings();           

			ExplorerApp.GlobalPreferences.Save(String.Empty/*vault name*/);

			DialogResult = DialogResult.OK;
			Close();
		}

		private void m_cancelButton_Click(object sender, System.EventArgs e)
		{
	
			// Unlike OK and Apply, SaveOptionSettings is not called here, so the check box states
			// are not written back; the global preferences are reloaded and the dialog closes with
			// Cancel.
			ExplorerApp.GlobalPreferences.Load(String.Empty/*vault name*/);

			DialogResult = DialogResult.Cancel;
			Close();
		}

		/// <summary>
		/// Same save path as OK, but the dialog stays open.
		/// </summary>
		private void m_applyButton_Click(object sender, System.EventArgs e)
		{
            SaveOptionSettings();

			ExplorerApp.GlobalPreferences.Save(String.Empty/*vault name*/);
		}

		/// <summary>
		/// Display Dialog Help
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="hlpevent"></param>
		private void OptionDlg_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			// F1 help and the Help button both go through the base dialog's ShowHelp.
			ShowHelp();
		}

		private void m_helpButton_Click(object sender, System.EventArgs e)
		{
			ShowHelp();
		}

		/// <summary>
		/// Applies the same rule as PageGeneral_Load each time the box changes, so the button state
		/// stays in step with the check box.
		/// </summary>
		private void m_checkInCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			if (m_checkInCheckBox.Checked)
				m_checkInSettingsButton.Enabled = true;
			else
				m_checkInSettingsButton.Enabled = false;
		}

        private void m_checkInCloseCheckBox_CheckedChanged(object sender, System.EventArgs e)
        {
            if (m_checkInOnCloseCheckBox.Checked)
                m_checkInOnCloseSettingsButton.Enabled = true;
            else
                m_checkInOnCloseSettingsButton.Enabled = false;
        }

	


	}
}
