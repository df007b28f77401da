/*
 * Shows a modal options dialog. It copies the large-icon option and five dialog-suppression
 * settings into checkboxes when it loads, and writes them back only when OK is pressed. Each
 * suppression checkbox has its own Settings button, which is enabled only while the checkbox is
 * checked: Load sets this first, and the CheckedChanged handlers keep it in step. OK saves the
 * global preferences; Cancel reloads them instead. F1 and the Help button both go through
 * ShowHelp, which reads the help namespace and keyword that Load stored on m_helpProvider for the
 * form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Connectivity.Explorer.Framework;

namespace Connectivity.Inventor.Forms
{
	/// <summary>
	/// Summary description for OptionDlg.
	/// </summary>
	public class OptionDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button m_okBtn;
		private System.Windows.Forms.Button m_cancelBtn;
		private System.Windows.Forms.Button m_helpBtn;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.GroupBox m_suppressionGroupBox;
		private System.Windows.Forms.Button m_undoCheckOutBtn;
		private System.Windows.Forms.Button m_checkOutOpenBtn;
		private System.Windows.Forms.Button m_checkOutBtn;
		private System.Windows.Forms.Button m_checkInCloseBtn;
		private System.Windows.Forms.Button m_checkInBtn;
		private System.Windows.Forms.CheckBox m_undoCheckOutCheckBox;
		private System.Windows.Forms.CheckBox m_checkOutOpenCheckBox;
		private System.Windows.Forms.CheckBox m_checkOutCheckBox;
		private System.Windows.Forms.CheckBox m_checkInCloseCheckBox;
		private System.Windows.Forms.CheckBox m_checkInCheckBox;
		private System.Windows.Forms.CheckBox m_largeIconsCheckBox;
		private System.Windows.Forms.GroupBox m_optionsGroupBox;
		private System.Windows.Forms.Label m_promptsLabel;
		private System.Windows.Forms.Button m_promptsBtn;
		/// <summary>
		/// Help Provider
		/// </summary>
		private System.Windows.Forms.HelpProvider m_helpProvider;		

		public OptionDlg()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Child components are released only when disposing is true, meaning Dispose() was
			// called rather than a finalizer, because managed objects must not be touched during
			// finalization.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Setting Checked raises CheckedChanged only when the value actually changes. The explicit
		/// if/else is therefore still needed: with a false setting on an unchecked box no event
		/// fires, and the button would keep the Enabled value loaded from resources.
		/// </summary>
		private void OptionDlg_Load(object sender, System.EventArgs e)
		{
			m_largeIconsCheckBox.Checked = GeneralOptions.UseLargeStatusIcons;

			m_checkInCheckBox.Checked = SuppressCheckInDialog.SuppressSetting;
			if ( m_checkInCheckBox.Checked )
				m_checkInBtn.Enabled = true;
			else
				m_checkInBtn.Enabled = false;

			m_checkInCloseCheckBox.Checked = SuppressCheckInDialogOnFileClose.SuppressSetting;
			if ( m_checkInCloseCheckBox.Checked )
				m_checkInCloseBtn.Enabled = true;
			else
				m_checkInCloseBtn.Enabled = false;

			m_checkOutCheckBox.Checked = SuppressCheckOutDialog.SuppressSetting;
			if ( m_checkOutCheckBox.Checked )
				m_checkOutBtn.Enabled = true;
			else
				m_checkOutBtn.Enabled = false;

			m_checkOutOpenCheckBox.Checked = SuppressCheckOutDialogOnFileOpen.SuppressSetting;
			if ( m_checkOutOpenCheckBox.Checked )
				m_checkOutOpenBtn.Enabled = true;
			else
				m_checkOutOpenBtn.Enabled = false;

			m_undoCheckOutCheckBox.Checked = SuppressUndoCheckOutDialog.SuppressSetting;
			if ( m_undoCheckOutCheckBox.Checked )
				m_undoCheckOutBtn.Enabled = true;
			else
				m_undoCheckOutBtn.Enabled = false;

			//Set up context sensitive help
			HelpNamespace = OptionHelpProvider.HelpNamespace;
			// HelpType and HelpKeyword store per-control values on m_helpProvider against the form
			// itself; ShowHelp reads them back later.
			HelpType = OptionHelpProvider.HelpType;
			HelpKeyword = OptionHelpProvider.OptionDlgHelpKeyword;
			// Turning off the provider's own help for the form leaves F1 to the HelpRequested
			// handler subscribed next, so both help paths end in ShowHelp.
			m_helpProvider.SetShowHelp( this, false );
			this.HelpRequested += new HelpEventHandler(OptionDlg_HelpRequested);
		}

		/// <summary>
		/// Called only from the OK handler, so until then the checkboxes act as an editable copy
		/// and the settings themselves stay untouched. This method only assigns values; persisting
		/// them happens in the OK handler.
		/// </summary>
		private void SaveOptionSettings()
		{
			GeneralOptions.UseLargeStatusIcons = m_largeIconsCheckBox.Checked;
			SuppressCheckInDialog.SuppressSetting = m_checkInCheckBox.Checked;
			SuppressCheckInDialogOnFileClose.SuppressSetting = m_checkInCloseCheckBox.Checked;
			SuppressCheckOutDialog.SuppressSetting = m_checkOutCheckBox.Checked;
			SuppressCheckOutDialogOnFileOpen.SuppressSetting = m_checkOutOpenCheckBox.Checked;
			SuppressUndoCheckOutDialog.SuppressSetting = m_undoCheckOutCheckBox.Checked;
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(OptionDlg));
            this.m_okBtn = new System.Windows.Forms.Button();
            this.m_cancelBtn = new System.Windows.Forms.Button();
            this.m_helpBtn = new System.Windows.Forms.Button();
            this.m_suppressionGroupBox = new System.Windows.Forms.GroupBox();
            this.m_undoCheckOutBtn = new System.Windows.Forms.Button();
            this.m_checkOutOpenBtn = new System.Windows.Forms.Button();
            this.m_checkOutBtn = new System.Windows.Forms.Button();
            this.m_checkInCloseBtn = new System.Windows.Forms.Button();
            this.m_checkInBtn = new System.Windows.Forms.Button();
            this.m_undoCheckOutCheckBox = new System.Windows.Forms.CheckBox();
            this.m_checkOutOpenCheckBox = new System.Windows.Forms.CheckBox();
            this.m_checkOutCheckBox = new System.Windows.Forms.CheckBox();
            this.m_checkInCloseCheckBox = new System.Windows.Forms.CheckBox();
            this.m_checkInCheckBox = new System.Windows.Forms.CheckBox();
            this.m_largeIconsCheckBox = new System.Windows.Forms.CheckBox();
            this.m_optionsGroupBox = new System.Windows.Forms.GroupBox();
            this.m_promptsBtn = new System.Windows.Forms.Button();
            this.m_promptsLabel = new System.Windows.Forms.Label();
            this.m_helpProvider = new System.Windows.Forms.HelpProvider();
            this.m_suppressionGroupBox.SuspendLayout();
            this.m_optionsGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_okBtn
            // 
            this.m_okBtn.AccessibleDescription = resources.GetString("m_okBtn.AccessibleDescription");
            this.m_okBtn.AccessibleName = resources.GetString("m_okBtn.AccessibleName");
            this.m_okBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_okBtn.Anchor")));
            this.m_okBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_okBtn.BackgroundImage")));
            this.m_okBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_okBtn.Dock")));
            this.m_okBtn.Enabled = ((bool)(resources.GetObject("m_okBtn.Enabled")));
            this.m_okBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_okBtn.FlatStyle")));
            this.m_okBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_okBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_okBtn, resources.GetString("m_okBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_okBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_okBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_okBtn, resources.GetString("m_okBtn.HelpString"));
            this.m_okBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_okBtn.Image")));
            this.m_okBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_okBtn.ImageAlign")));
            this.m_okBtn.ImageIndex = ((int)(resources.GetObject("m_okBtn.ImageIndex")));
            this.m_okBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_okBtn.ImeMode")));
            this.m_okBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_okBtn.Location")));
            this.m_okBtn.Name = "m_okBtn";
            this.m_okBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_okBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_okBtn, ((bool)(resources.GetObject("m_okBtn.ShowHelp"))));
            this.m_okBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_okBtn.Size")));
            this.m_okBtn.TabIndex = ((int)(resources.GetObject("m_okBtn.TabIndex")));
            this.m_okBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_OK" );
            this.m_okBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_okBtn.TextAlign")));
            this.m_okBtn.Visible = ((bool)(resources.GetObject("m_okBtn.Visible")));
            this.m_okBtn.Click += new System.EventHandler(this.m_okBtn_Click);
            // 
            // m_cancelBtn
            // 
            this.m_cancelBtn.AccessibleDescription = resources.GetString("m_cancelBtn.AccessibleDescription");
            this.m_cancelBtn.AccessibleName = resources.GetString("m_cancelBtn.AccessibleName");
            this.m_cancelBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_cancelBtn.Anchor")));
            this.m_cancelBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_cancelBtn.BackgroundImage")));
            this.m_cancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.m_cancelBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_cancelBtn.Dock")));
            this.m_cancelBtn.Enabled = ((bool)(resources.GetObject("m_cancelBtn.Enabled")));
            this.m_cancelBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_cancelBtn.FlatStyle")));
            this.m_cancelBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_cancelBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_cancelBtn, resources.GetString("m_cancelBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_cancelBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_cancelBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_cancelBtn, resources.GetString("m_cancelBtn.HelpString"));
            this.m_cancelBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_cancelBtn.Image")));
            this.m_cancelBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_cancelBtn.ImageAlign")));
            this.m_cancelBtn.ImageIndex = ((int)(resources.GetObject("m_cancelBtn.ImageIndex")));
            this.m_cancelBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_cancelBtn.ImeMode")));
            this.m_cancelBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_cancelBtn.Location")));
            this.m_cancelBtn.Name = "m_cancelBtn";
            this.m_cancelBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_cancelBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_cancelBtn, ((bool)(resources.GetObject("m_cancelBtn.ShowHelp"))));
            this.m_cancelBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_cancelBtn.Size")));
            this.m_cancelBtn.TabIndex = ((int)(resources.GetObject("m_cancelBtn.TabIndex")));
            this.m_cancelBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Cancel" );
            this.m_cancelBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_cancelBtn.TextAlign")));
            this.m_cancelBtn.Visible = ((bool)(resources.GetObject("m_cancelBtn.Visible")));
            this.m_cancelBtn.Click += new System.EventHandler(this.m_cancelBtn_Click);
            // 
            // m_helpBtn
            // 
            this.m_helpBtn.AccessibleDescription = resources.GetString("m_helpBtn.AccessibleDescription");
            this.m_helpBtn.AccessibleName = resources.GetString("m_helpBtn.AccessibleName");
            this.m_helpBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_helpBtn.Anchor")));
            this.m_helpBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_helpBtn.BackgroundImage")));
            this.m_helpBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_helpBtn.Dock")));
            this.m_helpBtn.Enabled = ((bool)(resources.GetObject("m_helpBtn.Enabled")));
            this.m_helpBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_helpBtn.FlatStyle")));
            this.m_helpBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_helpBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_helpBtn, resources.GetString("m_helpBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_helpBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_helpBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_helpBtn, resources.GetString("m_helpBtn.HelpString"));
            this.m_helpBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_helpBtn.Image")));
            this.m_helpBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_helpBtn.ImageAlign")));
            this.m_helpBtn.ImageIndex = ((int)(resources.GetObject("m_helpBtn.ImageIndex")));
            this.m_helpBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_helpBtn.ImeMode")));
            this.m_helpBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_helpBtn.Location")));
            this.m_helpBtn.Name = "m_helpBtn";
            this.m_helpBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_helpBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_helpBtn, ((bool)(resources.GetObject("m_helpBtn.ShowHelp"))));
            this.m_helpBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_helpBtn.Size")));
            this.m_helpBtn.TabIndex = ((int)(resources.GetObject("m_helpBtn.TabIndex")));
            this.m_helpBtn.Text = resources.GetString("m_helpBtn.Text");
            this.m_helpBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_helpBtn.TextAlign")));
            this.m_helpBtn.Visible = ((bool)(resources.GetObject("m_helpBtn.Visible")));
            this.m_helpBtn.Click += new System.EventHandler(this.m_helpBtn_Click);
            // 
            // m_suppressionGroupBox
            // 
            this.m_suppressionGroupBox.AccessibleDescription = resources.GetString("m_suppressionGroupBox.AccessibleDescription");
            this.m_suppressionGroupBox.AccessibleName = resources.GetString("m_suppressionGroupBox.AccessibleName");
            this.m_suppressionGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_suppressionGroupBox.Anchor")));
            this.m_suppressionGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_suppressionGroupBox.BackgroundImage")));
            this.m_suppressionGroupBox.Controls.Add(this.m_undoCheckOutBtn);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkOutOpenBtn);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkOutBtn);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkInCloseBtn);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkInBtn);
            this.m_suppressionGroupBox.Controls.Add(this.m_undoCheckOutCheckBox);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkOutOpenCheckBox);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkOutCheckBox);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkInCloseCheckBox);
            this.m_suppressionGroupBox.Controls.Add(this.m_checkInCheckBox);
            this.m_suppressionGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_suppressionGroupBox.Dock")));
            this.m_suppressionGroupBox.Enabled = ((bool)(resources.GetObject("m_suppressionGroupBox.Enabled")));
            this.m_suppressionGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.m_suppressionGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_suppressionGroupBox.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_suppressionGroupBox, resources.GetString("m_suppressionGroupBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_suppressionGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_suppressionGroupBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_suppressionGroupBox, resources.GetString("m_suppressionGroupBox.HelpString"));
            this.m_suppressionGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_suppressionGroupBox.ImeMode")));
            this.m_suppressionGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_suppressionGroupBox.Location")));
            this.m_suppressionGroupBox.Name = "m_suppressionGroupBox";
            this.m_suppressionGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_suppressionGroupBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_suppressionGroupBox, ((bool)(resources.GetObject("m_suppressionGroupBox.ShowHelp"))));
            this.m_suppressionGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_suppressionGroupBox.Size")));
            this.m_suppressionGroupBox.TabIndex = ((int)(resources.GetObject("m_suppressionGroupBox.TabIndex")));
            this.m_suppressionGroupBox.TabStop = false;
            this.m_suppressionGroupBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_DialogSuppression" );
            this.m_suppressionGroupBox.Visible = ((bool)(resources.GetObject("m_suppressionGroupBox.Visible")));
            // 
            // m_undoCheckOutBtn
            // 
            this.m_undoCheckOutBtn.AccessibleDescription = resources.GetString("m_undoCheckOutBtn.AccessibleDescription");
            this.m_undoCheckOutBtn.AccessibleName = resources.GetString("m_undoCheckOutBtn.AccessibleName");
            this.m_undoCheckOutBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_undoCheckOutBtn.Anchor")));
            this.m_undoCheckOutBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_undoCheckOutBtn.BackgroundImage")));
            this.m_undoCheckOutBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_undoCheckOutBtn.Dock")));
            this.m_undoCheckOutBtn.Enabled = ((bool)(resources.GetObject("m_undoCheckOutBtn.Enabled")));
            this.m_undoCheckOutBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_undoCheckOutBtn.FlatStyle")));
            this.m_undoCheckOutBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_undoCheckOutBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_undoCheckOutBtn, resources.GetString("m_undoCheckOutBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_undoCheckOutBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_undoCheckOutBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_undoCheckOutBtn, resources.GetString("m_undoCheckOutBtn.HelpString"));
            this.m_undoCheckOutBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_undoCheckOutBtn.Image")));
            this.m_undoCheckOutBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_undoCheckOutBtn.ImageAlign")));
            this.m_undoCheckOutBtn.ImageIndex = ((int)(resources.GetObject("m_undoCheckOutBtn.ImageIndex")));
            this.m_undoCheckOutBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_undoCheckOutBtn.ImeMode")));
            this.m_undoCheckOutBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_undoCheckOutBtn.Location")));
            this.m_undoCheckOutBtn.Name = "m_undoCheckOutBtn";
            this.m_undoCheckOutBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_undoCheckOutBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_undoCheckOutBtn, ((bool)(resources.GetObject("m_undoCheckOutBtn.ShowHelp"))));
            this.m_undoCheckOutBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_undoCheckOutBtn.Size")));
            this.m_undoCheckOutBtn.TabIndex = ((int)(resources.GetObject("m_undoCheckOutBtn.TabIndex")));
            this.m_undoCheckOutBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Settings" );
            this.m_undoCheckOutBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_undoCheckOutBtn.TextAlign")));
            this.m_undoCheckOutBtn.Visible = ((bool)(resources.GetObject("m_undoCheckOutBtn.Visible")));
            this.m_undoCheckOutBtn.Click += new System.EventHandler(this.m_undoCheckOutBtn_Click);
            // 
            // m_checkOutOpenBtn
            // 
            this.m_checkOutOpenBtn.AccessibleDescription = resources.GetString("m_checkOutOpenBtn.AccessibleDescription");
            this.m_checkOutOpenBtn.AccessibleName = resources.GetString("m_checkOutOpenBtn.AccessibleName");
            this.m_checkOutOpenBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkOutOpenBtn.Anchor")));
            this.m_checkOutOpenBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkOutOpenBtn.BackgroundImage")));
            this.m_checkOutOpenBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkOutOpenBtn.Dock")));
            this.m_checkOutOpenBtn.Enabled = ((bool)(resources.GetObject("m_checkOutOpenBtn.Enabled")));
            this.m_checkOutOpenBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkOutOpenBtn.FlatStyle")));
            this.m_checkOutOpenBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_checkOutOpenBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_checkOutOpenBtn, resources.GetString("m_checkOutOpenBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkOutOpenBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkOutOpenBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkOutOpenBtn, resources.GetString("m_checkOutOpenBtn.HelpString"));
            this.m_checkOutOpenBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_checkOutOpenBtn.Image")));
            this.m_checkOutOpenBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutOpenBtn.ImageAlign")));
            this.m_checkOutOpenBtn.ImageIndex = ((int)(resources.GetObject("m_checkOutOpenBtn.ImageIndex")));
            this.m_checkOutOpenBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkOutOpenBtn.ImeMode")));
            this.m_checkOutOpenBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_checkOutOpenBtn.Location")));
            this.m_checkOutOpenBtn.Name = "m_checkOutOpenBtn";
            this.m_checkOutOpenBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkOutOpenBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkOutOpenBtn, ((bool)(resources.GetObject("m_checkOutOpenBtn.ShowHelp"))));
            this.m_checkOutOpenBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_checkOutOpenBtn.Size")));
            this.m_checkOutOpenBtn.TabIndex = ((int)(resources.GetObject("m_checkOutOpenBtn.TabIndex")));
            this.m_checkOutOpenBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Settings" );
            this.m_checkOutOpenBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutOpenBtn.TextAlign")));
            this.m_checkOutOpenBtn.Visible = ((bool)(resources.GetObject("m_checkOutOpenBtn.Visible")));
            this.m_checkOutOpenBtn.Click += new System.EventHandler(this.m_checkOutOpenBtn_Click);
            // 
            // m_checkOutBtn
            // 
            this.m_checkOutBtn.AccessibleDescription = resources.GetString("m_checkOutBtn.AccessibleDescription");
            this.m_checkOutBtn.AccessibleName = resources.GetString("m_checkOutBtn.AccessibleName");
            this.m_checkOutBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkOutBtn.Anchor")));
            this.m_checkOutBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkOutBtn.BackgroundImage")));
            this.m_checkOutBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkOutBtn.Dock")));
            this.m_checkOutBtn.Enabled = ((bool)(resources.GetObject("m_checkOutBtn.Enabled")));
            this.m_checkOutBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkOutBtn.FlatStyle")));
            this.m_checkOutBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_checkOutBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_checkOutBtn, resources.GetString("m_checkOutBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkOutBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkOutBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkOutBtn, resources.GetString("m_checkOutBtn.HelpString"));
            this.m_checkOutBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_checkOutBtn.Image")));
            this.m_checkOutBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutBtn.ImageAlign")));
            this.m_checkOutBtn.ImageIndex = ((int)(resources.GetObject("m_checkOutBtn.ImageIndex")));
            this.m_checkOutBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkOutBtn.ImeMode")));
            this.m_checkOutBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_checkOutBtn.Location")));
            this.m_checkOutBtn.Name = "m_checkOutBtn";
            this.m_checkOutBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkOutBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkOutBtn, ((bool)(resources.GetObject("m_checkOutBtn.ShowHelp"))));
            this.m_checkOutBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_checkOutBtn.Size")));
            this.m_checkOutBtn.TabIndex = ((int)(resources.GetObject("m_checkOutBtn.TabIndex")));
            this.m_checkOutBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Settings" );
            this.m_checkOutBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutBtn.TextAlign")));
            this.m_checkOutBtn.Visible = ((bool)(resources.GetObject("m_checkOutBtn.Visible")));
            this.m_checkOutBtn.Click += new System.EventHandler(this.m_checkOutBtn_Click);
            // 
            // m_checkInCloseBtn
            // 
            this.m_checkInCloseBtn.AccessibleDescription = resources.GetString("m_checkInCloseBtn.AccessibleDescription");
            this.m_checkInCloseBtn.AccessibleName = resources.GetString("m_checkInCloseBtn.AccessibleName");
            this.m_checkInCloseBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkInCloseBtn.Anchor")));
            this.m_checkInCloseBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkInCloseBtn.BackgroundImage")));
            this.m_checkInCloseBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkInCloseBtn.Dock")));
            this.m_checkInCloseBtn.Enabled = ((bool)(resources.GetObject("m_checkInCloseBtn.Enabled")));
            this.m_checkInCloseBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkInCloseBtn.FlatStyle")));
            this.m_checkInCloseBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_checkInCloseBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_checkInCloseBtn, resources.GetString("m_checkInCloseBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkInCloseBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInCloseBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkInCloseBtn, resources.GetString("m_checkInCloseBtn.HelpString"));
            this.m_checkInCloseBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInCloseBtn.Image")));
            this.m_checkInCloseBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCloseBtn.ImageAlign")));
            this.m_checkInCloseBtn.ImageIndex = ((int)(resources.GetObject("m_checkInCloseBtn.ImageIndex")));
            this.m_checkInCloseBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInCloseBtn.ImeMode")));
            this.m_checkInCloseBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInCloseBtn.Location")));
            this.m_checkInCloseBtn.Name = "m_checkInCloseBtn";
            this.m_checkInCloseBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInCloseBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkInCloseBtn, ((bool)(resources.GetObject("m_checkInCloseBtn.ShowHelp"))));
            this.m_checkInCloseBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInCloseBtn.Size")));
            this.m_checkInCloseBtn.TabIndex = ((int)(resources.GetObject("m_checkInCloseBtn.TabIndex")));
            this.m_checkInCloseBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Settings" );
            this.m_checkInCloseBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCloseBtn.TextAlign")));
            this.m_checkInCloseBtn.Visible = ((bool)(resources.GetObject("m_checkInCloseBtn.Visible")));
            this.m_checkInCloseBtn.Click += new System.EventHandler(this.m_checkInCloseBtn_Click);
            // 
            // m_checkInBtn
            // 
            this.m_checkInBtn.AccessibleDescription = resources.GetString("m_checkInBtn.AccessibleDescription");
            this.m_checkInBtn.AccessibleName = resources.GetString("m_checkInBtn.AccessibleName");
            this.m_checkInBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkInBtn.Anchor")));
            this.m_checkInBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkInBtn.BackgroundImage")));
            this.m_checkInBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkInBtn.Dock")));
            this.m_checkInBtn.Enabled = ((bool)(resources.GetObject("m_checkInBtn.Enabled")));
            this.m_checkInBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkInBtn.FlatStyle")));
            this.m_checkInBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_checkInBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_checkInBtn, resources.GetString("m_checkInBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkInBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkInBtn, resources.GetString("m_checkInBtn.HelpString"));
            this.m_checkInBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInBtn.Image")));
            this.m_checkInBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInBtn.ImageAlign")));
            this.m_checkInBtn.ImageIndex = ((int)(resources.GetObject("m_checkInBtn.ImageIndex")));
            this.m_checkInBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInBtn.ImeMode")));
            this.m_checkInBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInBtn.Location")));
            this.m_checkInBtn.Name = "m_checkInBtn";
            this.m_checkInBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkInBtn, ((bool)(resources.GetObject("m_checkInBtn.ShowHelp"))));
            this.m_checkInBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInBtn.Size")));
            this.m_checkInBtn.TabIndex = ((int)(resources.GetObject("m_checkInBtn.TabIndex")));
            this.m_checkInBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Settings" );
            this.m_checkInBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInBtn.TextAlign")));
            this.m_checkInBtn.Visible = ((bool)(resources.GetObject("m_checkInBtn.Visible")));
            this.m_checkInBtn.Click += new System.EventHandler(this.m_checkInBtn_Click);
            // 
            // m_undoCheckOutCheckBox
            // 
            this.m_undoCheckOutCheckBox.AccessibleDescription = resources.GetString("m_undoCheckOutCheckBox.AccessibleDescription");
            this.m_undoCheckOutCheckBox.AccessibleName = resources.GetString("m_undoCheckOutCheckBox.AccessibleName");
            this.m_undoCheckOutCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_undoCheckOutCheckBox.Anchor")));
            this.m_undoCheckOutCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_undoCheckOutCheckBox.Appearance")));
            this.m_undoCheckOutCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_undoCheckOutCheckBox.BackgroundImage")));
            this.m_undoCheckOutCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_undoCheckOutCheckBox.CheckAlign")));
            this.m_undoCheckOutCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_undoCheckOutCheckBox.Dock")));
            this.m_undoCheckOutCheckBox.Enabled = ((bool)(resources.GetObject("m_undoCheckOutCheckBox.Enabled")));
            this.m_undoCheckOutCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_undoCheckOutCheckBox.FlatStyle")));
            this.m_undoCheckOutCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_undoCheckOutCheckBox.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_undoCheckOutCheckBox, resources.GetString("m_undoCheckOutCheckBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_undoCheckOutCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_undoCheckOutCheckBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_undoCheckOutCheckBox, resources.GetString("m_undoCheckOutCheckBox.HelpString"));
            this.m_undoCheckOutCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_undoCheckOutCheckBox.Image")));
            this.m_undoCheckOutCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_undoCheckOutCheckBox.ImageAlign")));
            this.m_undoCheckOutCheckBox.ImageIndex = ((int)(resources.GetObject("m_undoCheckOutCheckBox.ImageIndex")));
            this.m_undoCheckOutCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_undoCheckOutCheckBox.ImeMode")));
            this.m_undoCheckOutCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_undoCheckOutCheckBox.Location")));
            this.m_undoCheckOutCheckBox.Name = "m_undoCheckOutCheckBox";
            this.m_undoCheckOutCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_undoCheckOutCheckBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_undoCheckOutCheckBox, ((bool)(resources.GetObject("m_undoCheckOutCheckBox.ShowHelp"))));
            this.m_undoCheckOutCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_undoCheckOutCheckBox.Size")));
            this.m_undoCheckOutCheckBox.TabIndex = ((int)(resources.GetObject("m_undoCheckOutCheckBox.TabIndex")));
            this.m_undoCheckOutCheckBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_UndoCheckOutDlg" );
            this.m_undoCheckOutCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_undoCheckOutCheckBox.TextAlign")));
            this.m_undoCheckOutCheckBox.Visible = ((bool)(resources.GetObject("m_undoCheckOutCheckBox.Visible")));
            this.m_undoCheckOutCheckBox.CheckedChanged += new System.EventHandler(this.m_undoCheckOutCheckBox_CheckedChanged);
            // 
            // m_checkOutOpenCheckBox
            // 
            this.m_checkOutOpenCheckBox.AccessibleDescription = resources.GetString("m_checkOutOpenCheckBox.AccessibleDescription");
            this.m_checkOutOpenCheckBox.AccessibleName = resources.GetString("m_checkOutOpenCheckBox.AccessibleName");
            this.m_checkOutOpenCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkOutOpenCheckBox.Anchor")));
            this.m_checkOutOpenCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_checkOutOpenCheckBox.Appearance")));
            this.m_checkOutOpenCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkOutOpenCheckBox.BackgroundImage")));
            this.m_checkOutOpenCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutOpenCheckBox.CheckAlign")));
            this.m_checkOutOpenCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkOutOpenCheckBox.Dock")));
            this.m_checkOutOpenCheckBox.Enabled = ((bool)(resources.GetObject("m_checkOutOpenCheckBox.Enabled")));
            this.m_checkOutOpenCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkOutOpenCheckBox.FlatStyle")));
            this.m_checkOutOpenCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_checkOutOpenCheckBox.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_checkOutOpenCheckBox, resources.GetString("m_checkOutOpenCheckBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkOutOpenCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkOutOpenCheckBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkOutOpenCheckBox, resources.GetString("m_checkOutOpenCheckBox.HelpString"));
            this.m_checkOutOpenCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_checkOutOpenCheckBox.Image")));
            this.m_checkOutOpenCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutOpenCheckBox.ImageAlign")));
            this.m_checkOutOpenCheckBox.ImageIndex = ((int)(resources.GetObject("m_checkOutOpenCheckBox.ImageIndex")));
            this.m_checkOutOpenCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkOutOpenCheckBox.ImeMode")));
            this.m_checkOutOpenCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_checkOutOpenCheckBox.Location")));
            this.m_checkOutOpenCheckBox.Name = "m_checkOutOpenCheckBox";
            this.m_checkOutOpenCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkOutOpenCheckBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkOutOpenCheckBox, ((bool)(resources.GetObject("m_checkOutOpenCheckBox.ShowHelp"))));
            this.m_checkOutOpenCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_checkOutOpenCheckBox.Size")));
            this.m_checkOutOpenCheckBox.TabIndex = ((int)(resources.GetObject("m_checkOutOpenCheckBox.TabIndex")));
            this.m_checkOutOpenCheckBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_CheckOutOnFileOpenDlg" );
            this.m_checkOutOpenCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutOpenCheckBox.TextAlign")));
            this.m_checkOutOpenCheckBox.Visible = ((bool)(resources.GetObject("m_checkOutOpenCheckBox.Visible")));
            this.m_checkOutOpenCheckBox.CheckedChanged += new System.EventHandler(this.m_checkOutOpenCheckBox_CheckedChanged);
            // 
            // m_checkOutCheckBox
            // 
            this.m_checkOutCheckBox.AccessibleDescription = resources.GetString("m_checkOutCheckBox.AccessibleDescription");
            this.m_checkOutCheckBox.AccessibleName = resources.GetString("m_checkOutCheckBox.AccessibleName");
            this.m_checkOutCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkOutCheckBox.Anchor")));
            this.m_checkOutCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_checkOutCheckBox.Appearance")));
            this.m_checkOutCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkOutCheckBox.BackgroundImage")));
            this.m_checkOutCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutCheckBox.CheckAlign")));
            this.m_checkOutCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkOutCheckBox.Dock")));
            this.m_checkOutCheckBox.Enabled = ((bool)(resources.GetObject("m_checkOutCheckBox.Enabled")));
            this.m_checkOutCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkOutCheckBox.FlatStyle")));
            this.m_checkOutCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_checkOutCheckBox.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_checkOutCheckBox, resources.GetString("m_checkOutCheckBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkOutCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkOutCheckBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkOutCheckBox, resources.GetString("m_checkOutCheckBox.HelpString"));
            this.m_checkOutCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_checkOutCheckBox.Image")));
            this.m_checkOutCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutCheckBox.ImageAlign")));
            this.m_checkOutCheckBox.ImageIndex = ((int)(resources.GetObject("m_checkOutCheckBox.ImageIndex")));
            this.m_checkOutCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkOutCheckBox.ImeMode")));
            this.m_checkOutCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_checkOutCheckBox.Location")));
            this.m_checkOutCheckBox.Name = "m_checkOutCheckBox";
            this.m_checkOutCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkOutCheckBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkOutCheckBox, ((bool)(resources.GetObject("m_checkOutCheckBox.ShowHelp"))));
            this.m_checkOutCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_checkOutCheckBox.Size")));
            this.m_checkOutCheckBox.TabIndex = ((int)(resources.GetObject("m_checkOutCheckBox.TabIndex")));
            this.m_checkOutCheckBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_CheckOutDlg" );
            this.m_checkOutCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkOutCheckBox.TextAlign")));
            this.m_checkOutCheckBox.Visible = ((bool)(resources.GetObject("m_checkOutCheckBox.Visible")));
            this.m_checkOutCheckBox.CheckedChanged += new System.EventHandler(this.m_checkOutCheckBox_CheckedChanged);
            // 
            // m_checkInCloseCheckBox
            // 
            this.m_checkInCloseCheckBox.AccessibleDescription = resources.GetString("m_checkInCloseCheckBox.AccessibleDescription");
            this.m_checkInCloseCheckBox.AccessibleName = resources.GetString("m_checkInCloseCheckBox.AccessibleName");
            this.m_checkInCloseCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_checkInCloseCheckBox.Anchor")));
            this.m_checkInCloseCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_checkInCloseCheckBox.Appearance")));
            this.m_checkInCloseCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_checkInCloseCheckBox.BackgroundImage")));
            this.m_checkInCloseCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCloseCheckBox.CheckAlign")));
            this.m_checkInCloseCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_checkInCloseCheckBox.Dock")));
            this.m_checkInCloseCheckBox.Enabled = ((bool)(resources.GetObject("m_checkInCloseCheckBox.Enabled")));
            this.m_checkInCloseCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_checkInCloseCheckBox.FlatStyle")));
            this.m_checkInCloseCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_checkInCloseCheckBox.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_checkInCloseCheckBox, resources.GetString("m_checkInCloseCheckBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkInCloseCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInCloseCheckBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkInCloseCheckBox, resources.GetString("m_checkInCloseCheckBox.HelpString"));
            this.m_checkInCloseCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInCloseCheckBox.Image")));
            this.m_checkInCloseCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCloseCheckBox.ImageAlign")));
            this.m_checkInCloseCheckBox.ImageIndex = ((int)(resources.GetObject("m_checkInCloseCheckBox.ImageIndex")));
            this.m_checkInCloseCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInCloseCheckBox.ImeMode")));
            this.m_checkInCloseCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInCloseCheckBox.Location")));
            this.m_checkInCloseCheckBox.Name = "m_checkInCloseCheckBox";
            this.m_checkInCloseCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInCloseCheckBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkInCloseCheckBox, ((bool)(resources.GetObject("m_checkInCloseCheckBox.ShowHelp"))));
            this.m_checkInCloseCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInCloseCheckBox.Size")));
            this.m_checkInCloseCheckBox.TabIndex = ((int)(resources.GetObject("m_checkInCloseCheckBox.TabIndex")));
            this.m_checkInCloseCheckBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_CheckInOnFileCloseDlg" );
            this.m_checkInCloseCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCloseCheckBox.TextAlign")));
            this.m_checkInCloseCheckBox.Visible = ((bool)(resources.GetObject("m_checkInCloseCheckBox.Visible")));
            this.m_checkInCloseCheckBox.CheckedChanged += new System.EventHandler(this.m_checkInCloseCheckBox_CheckedChanged);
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
            this.m_helpProvider.SetHelpKeyword(this.m_checkInCheckBox, resources.GetString("m_checkInCheckBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_checkInCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_checkInCheckBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_checkInCheckBox, resources.GetString("m_checkInCheckBox.HelpString"));
            this.m_checkInCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_checkInCheckBox.Image")));
            this.m_checkInCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCheckBox.ImageAlign")));
            this.m_checkInCheckBox.ImageIndex = ((int)(resources.GetObject("m_checkInCheckBox.ImageIndex")));
            this.m_checkInCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_checkInCheckBox.ImeMode")));
            this.m_checkInCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_checkInCheckBox.Location")));
            this.m_checkInCheckBox.Name = "m_checkInCheckBox";
            this.m_checkInCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_checkInCheckBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_checkInCheckBox, ((bool)(resources.GetObject("m_checkInCheckBox.ShowHelp"))));
            this.m_checkInCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_checkInCheckBox.Size")));
            this.m_checkInCheckBox.TabIndex = ((int)(resources.GetObject("m_checkInCheckBox.TabIndex")));
            this.m_checkInCheckBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_CheckInDlg" );
            this.m_checkInCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_checkInCheckBox.TextAlign")));
            this.m_checkInCheckBox.Visible = ((bool)(resources.GetObject("m_checkInCheckBox.Visible")));
            this.m_checkInCheckBox.CheckedChanged += new System.EventHandler(this.m_checkInCheckBox_CheckedChanged);
            // 
            // m_largeIconsCheckBox
            // 
            this.m_largeIconsCheckBox.AccessibleDescription = resources.GetString("m_largeIconsCheckBox.AccessibleDescription");
            this.m_largeIconsCheckBox.AccessibleName = resources.GetString("m_largeIconsCheckBox.AccessibleName");
            this.m_largeIconsCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_largeIconsCheckBox.Anchor")));
            this.m_largeIconsCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_largeIconsCheckBox.Appearance")));
            this.m_largeIconsCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_largeIconsCheckBox.BackgroundImage")));
            this.m_largeIconsCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_largeIconsCheckBox.CheckAlign")));
            this.m_largeIconsCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_largeIconsCheckBox.Dock")));
            this.m_largeIconsCheckBox.Enabled = ((bool)(resources.GetObject("m_largeIconsCheckBox.Enabled")));
            this.m_largeIconsCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_largeIconsCheckBox.FlatStyle")));
            this.m_largeIconsCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_largeIconsCheckBox.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_largeIconsCheckBox, resources.GetString("m_largeIconsCheckBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_largeIconsCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_largeIconsCheckBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_largeIconsCheckBox, resources.GetString("m_largeIconsCheckBox.HelpString"));
            this.m_largeIconsCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_largeIconsCheckBox.Image")));
            this.m_largeIconsCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_largeIconsCheckBox.ImageAlign")));
            this.m_largeIconsCheckBox.ImageIndex = ((int)(resources.GetObject("m_largeIconsCheckBox.ImageIndex")));
            this.m_largeIconsCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_largeIconsCheckBox.ImeMode")));
            this.m_largeIconsCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_largeIconsCheckBox.Location")));
            this.m_largeIconsCheckBox.Name = "m_largeIconsCheckBox";
            this.m_largeIconsCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_largeIconsCheckBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_largeIconsCheckBox, ((bool)(resources.GetObject("m_largeIconsCheckBox.ShowHelp"))));
            this.m_largeIconsCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_largeIconsCheckBox.Size")));
            this.m_largeIconsCheckBox.TabIndex = ((int)(resources.GetObject("m_largeIconsCheckBox.TabIndex")));
            this.m_largeIconsCheckBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_UseLargeIcons" );
            this.m_largeIconsCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_largeIconsCheckBox.TextAlign")));
            this.m_largeIconsCheckBox.Visible = ((bool)(resources.GetObject("m_largeIconsCheckBox.Visible")));
            // 
            // m_optionsGroupBox
            // 
            this.m_optionsGroupBox.AccessibleDescription = resources.GetString("m_optionsGroupBox.AccessibleDescription");
            this.m_optionsGroupBox.AccessibleName = resources.GetString("m_optionsGroupBox.AccessibleName");
            this.m_optionsGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_optionsGroupBox.Anchor")));
            this.m_optionsGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_optionsGroupBox.BackgroundImage")));
            this.m_optionsGroupBox.Controls.Add(this.m_promptsBtn);
            this.m_optionsGroupBox.Controls.Add(this.m_promptsLabel);
            this.m_optionsGroupBox.Controls.Add(this.m_largeIconsCheckBox);
            this.m_optionsGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_optionsGroupBox.Dock")));
            this.m_optionsGroupBox.Enabled = ((bool)(resources.GetObject("m_optionsGroupBox.Enabled")));
            this.m_optionsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.m_optionsGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_optionsGroupBox.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_optionsGroupBox, resources.GetString("m_optionsGroupBox.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_optionsGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_optionsGroupBox.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_optionsGroupBox, resources.GetString("m_optionsGroupBox.HelpString"));
            this.m_optionsGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_optionsGroupBox.ImeMode")));
            this.m_optionsGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_optionsGroupBox.Location")));
            this.m_optionsGroupBox.Name = "m_optionsGroupBox";
            this.m_optionsGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_optionsGroupBox.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_optionsGroupBox, ((bool)(resources.GetObject("m_optionsGroupBox.ShowHelp"))));
            this.m_optionsGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_optionsGroupBox.Size")));
            this.m_optionsGroupBox.TabIndex = ((int)(resources.GetObject("m_optionsGroupBox.TabIndex")));
            this.m_optionsGroupBox.TabStop = false;
            this.m_optionsGroupBox.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Options" );
            this.m_optionsGroupBox.Visible = ((bool)(resources.GetObject("m_optionsGroupBox.Visible")));
            // 
            // m_promptsBtn
            // 
            this.m_promptsBtn.AccessibleDescription = resources.GetString("m_promptsBtn.AccessibleDescription");
            this.m_promptsBtn.AccessibleName = resources.GetString("m_promptsBtn.AccessibleName");
            this.m_promptsBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_promptsBtn.Anchor")));
            this.m_promptsBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_promptsBtn.BackgroundImage")));
            this.m_promptsBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_promptsBtn.Dock")));
            this.m_promptsBtn.Enabled = ((bool)(resources.GetObject("m_promptsBtn.Enabled")));
            this.m_promptsBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_promptsBtn.FlatStyle")));
            this.m_promptsBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_promptsBtn.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_promptsBtn, resources.GetString("m_promptsBtn.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_promptsBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_promptsBtn.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_promptsBtn, resources.GetString("m_promptsBtn.HelpString"));
            this.m_promptsBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_promptsBtn.Image")));
            this.m_promptsBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_promptsBtn.ImageAlign")));
            this.m_promptsBtn.ImageIndex = ((int)(resources.GetObject("m_promptsBtn.ImageIndex")));
            this.m_promptsBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_promptsBtn.ImeMode")));
            this.m_promptsBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_promptsBtn.Location")));
            this.m_promptsBtn.Name = "m_promptsBtn";
            this.m_promptsBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_promptsBtn.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_promptsBtn, ((bool)(resources.GetObject("m_promptsBtn.ShowHelp"))));
            this.m_promptsBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_promptsBtn.Size")));
            this.m_promptsBtn.TabIndex = ((int)(resources.GetObject("m_promptsBtn.TabIndex")));
            this.m_promptsBtn.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Prompts" );
            this.m_promptsBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_promptsBtn.TextAlign")));
            this.m_promptsBtn.Visible = ((bool)(resources.GetObject("m_promptsBtn.Visible")));
            this.m_promptsBtn.Click += new System.EventHandler(this.m_promptsBtn_Click);
            // 
            // m_promptsLabel
            // 
            this.m_promptsLabel.AccessibleDescription = resources.GetString("m_promptsLabel.AccessibleDescription");
            this.m_promptsLabel.AccessibleName = resources.GetString("m_promptsLabel.AccessibleName");
            this.m_promptsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_promptsLabel.Anchor")));
            this.m_promptsLabel.AutoSize = ((bool)(resources.GetObject("m_promptsLabel.AutoSize")));
            this.m_promptsLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_promptsLabel.Dock")));
            this.m_promptsLabel.Enabled = ((bool)(resources.GetObject("m_promptsLabel.Enabled")));
            this.m_promptsLabel.Font = ((System.Drawing.Font)(resources.GetObject("m_promptsLabel.Font")));
            this.m_helpProvider.SetHelpKeyword(this.m_promptsLabel, resources.GetString("m_promptsLabel.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this.m_promptsLabel, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_promptsLabel.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this.m_promptsLabel, resources.GetString("m_promptsLabel.HelpString"));
            this.m_promptsLabel.Image = ((System.Drawing.Image)(resources.GetObject("m_promptsLabel.Image")));
            this.m_promptsLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_promptsLabel.ImageAlign")));
            this.m_promptsLabel.ImageIndex = ((int)(resources.GetObject("m_promptsLabel.ImageIndex")));
            this.m_promptsLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_promptsLabel.ImeMode")));
            this.m_promptsLabel.Location = ((System.Drawing.Point)(resources.GetObject("m_promptsLabel.Location")));
            this.m_promptsLabel.Name = "m_promptsLabel";
            this.m_promptsLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_promptsLabel.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this.m_promptsLabel, ((bool)(resources.GetObject("m_promptsLabel.ShowHelp"))));
            this.m_promptsLabel.Size = ((System.Drawing.Size)(resources.GetObject("m_promptsLabel.Size")));
            this.m_promptsLabel.TabIndex = ((int)(resources.GetObject("m_promptsLabel.TabIndex")));
            this.m_promptsLabel.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_ConfigurePrompts" );
            this.m_promptsLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_promptsLabel.TextAlign")));
            this.m_promptsLabel.Visible = ((bool)(resources.GetObject("m_promptsLabel.Visible")));
            // 
            // m_helpProvider
            // 
            this.m_helpProvider.HelpNamespace = resources.GetString("m_helpProvider.HelpNamespace");
            // 
            // OptionDlg
            // 
            this.AcceptButton = this.m_okBtn;
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.CancelButton = this.m_cancelBtn;
            this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
            this.Controls.Add(this.m_optionsGroupBox);
            this.Controls.Add(this.m_suppressionGroupBox);
            this.Controls.Add(this.m_helpBtn);
            this.Controls.Add(this.m_cancelBtn);
            this.Controls.Add(this.m_okBtn);
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.m_helpProvider.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.m_helpProvider.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.m_helpProvider.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.MaximizeBox = false;
            this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
            this.MinimizeBox = false;
            this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
            this.Name = "OptionDlg";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.m_helpProvider.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.ShowInTaskbar = false;
            this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
            this.Text = Connectivity.Inventor.Forms.ResourceUtil.GetString( "OptionDlg_Title" );
            this.Load += new System.EventHandler(this.OptionDlg_Load);
            this.m_suppressionGroupBox.ResumeLayout(false);
            this.m_optionsGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		#region Context help
		/// <summary>
		/// Gets or sets the help file name
		/// </summary>
		[
		Description("Get or set the Help providers filename associated with this control."),
		Category("Help")
		]
		public string HelpNamespace
		{
			// One namespace is shared by every control registered with m_helpProvider, unlike
			// HelpType and HelpKeyword, which are stored against this form only.
			get { return m_helpProvider.HelpNamespace; } 
			set { m_helpProvider.HelpNamespace = value; }
		}

		/// <summary>
		/// Gets or sets the HelpNavigation Type
		/// </summary>
		[
		Description("Get or set the Help provider Navigation Type for this control."),
		Category("Help")
		]
		public System.Windows.Forms.HelpNavigator HelpType
		{
			get { return m_helpProvider.GetHelpNavigator(this); } 
			set { m_helpProvider.SetHelpNavigator(this, value); }
		}

		/// <summary>
		/// Gets or sets the associated HelpNavigatorKeyword 
		/// </summary>
		[
		Description("Get or set the Help provider Keyword to retrieve help for this control."),
		Category("Help")
		]
		public string HelpKeyword
		{
			get { return m_helpProvider.GetHelpKeyword(this); }
			set { m_helpProvider.SetHelpKeyword(this,value);}
		}

		/// <summary>
		/// A null or empty keyword opens the help file without a topic. For example, keyword "k"
		/// calls ShowHelp(this, ns, "k"), while "" calls ShowHelp(this, ns).
		/// </summary>
		public void ShowHelp()
		{
			//Trigger the help to show if the user presses either the Helpbutton of F1.
			if (HelpKeyword != null && HelpKeyword != string.Empty )
			{
				Help.ShowHelp(this,HelpNamespace,HelpKeyword);
			}
			else
				Help.ShowHelp(this,HelpNamespace);	
		}
			
		#endregion

		private void m_promptsBtn_Click(object sender, System.EventArgs e)
		{
			// ExplorerApp's dialog help namespace is swapped to the options namespace for the
			// prompt dialog. Because ShowDialog blocks until that dialog closes, the saved value
			// is restored right after it.
			Connectivity.Common.PromptConfigurationDialog optionDlg = new Connectivity.Common.PromptConfigurationDialog(InventorVaultPromptMgr.PromptManager);
			String saveNamespace = ExplorerApp.Instance.DialogHelpNamespace;
			ExplorerApp.Instance.DialogHelpNamespace = OptionHelpProvider.HelpNamespace;
			optionDlg.HelpKeyword = OptionHelpProvider.ManagedPromptDlgHelpKeyword;
			optionDlg.ShowDialog();	
			ExplorerApp.Instance.DialogHelpNamespace = saveNamespace;
		}

		private void m_checkInBtn_Click(object sender, System.EventArgs e)
		{
			// Each Settings button opens OptionSettingsDlg with the type matching its checkbox;
			// the dialog result is not examined.
			OptionSettingsDlg m_optionSettingsDlg = new OptionSettingsDlg(OptionSettingDlgType.CheckInDlg);
			m_optionSettingsDlg.ShowDialog();
		}

		private void m_checkInCloseBtn_Click(object sender, System.EventArgs e)
		{
			OptionSettingsDlg m_optionSettingsDlg = new OptionSettingsDlg(OptionSettingDlgType.CheckInDlgOnFileClose);
			m_optionSettingsDlg.ShowDialog();
		}

		private void m_checkOutBtn_Click(object sender, System.EventArgs e)
		{
			OptionSettingsDlg m_optionSettingsDlg = new OptionSettingsDlg(OptionSettingDlgType.CheckOutDlg);
			m_optionSettingsDlg.ShowDialog();
		}

		private void m_checkOutOpenBtn_Click(object sender, System.EventArgs e)
		{
			OptionSettingsDlg m_optionSettingsDlg = new OptionSettingsDlg(OptionSettingDlgType.CheckOutDlgOnFileOpen);
			m_optionSettingsDlg.ShowDialog();
		}

		private void m_undoCheckOutBtn_Click(object sender, System.EventArgs e)
		{
			OptionSettingsDlg m_optionSettingsDlg = new OptionSettingsDlg(OptionSettingDlgType.UndoCheckOutDlg);
			m_optionSettingsDlg.ShowDialog();
		}

		/// <summary>
		/// Checkbox states are copied into the settings before Save("") persists the global
		/// preferences. Setting DialogResult on a modal form already ends ShowDialog, and Close
		/// follows.
		/// </summary>
		private void m_okBtn_Click(object sender, System.EventArgs e)
		{
			SaveOptionSettings();
			ExplorerApp.GlobalPreferences.Save("");

			DialogResult = DialogResult.OK;
			Close();
		}

		/// <summary>
		/// Pressing Esc triggers this too, because the form's CancelButton performs a click on
		/// m_cancelBtn. Preferences are reloaded rather than saved, and the settings objects were
		/// never written by this dialog.
		/// </summary>
		private void m_cancelBtn_Click(object sender, System.EventArgs e)
		{
			ExplorerApp.GlobalPreferences.Load("");

			DialogResult = DialogResult.Cancel;
			Close();
		}

		private void m_helpBtn_Click(object sender, System.EventArgs e)
		{
			ShowHelp();
		}

		/// <summary>
		/// This and the next four handlers enforce the same rule for their pair: a Settings button
		/// is usable only while its suppression checkbox is checked.
		/// </summary>
		private void m_checkInCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( m_checkInCheckBox.Checked )
				m_checkInBtn.Enabled = true;
			else 
				m_checkInBtn.Enabled = false;
		}

		private void m_checkInCloseCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( m_checkInCloseCheckBox.Checked )
				m_checkInCloseBtn.Enabled = true;
			else 
				m_checkInCloseBtn.Enabled = false;
		}

		private void m_checkOutCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( m_checkOutCheckBox.Checked )
				m_checkOutBtn.Enabled = true;
			else 
				m_checkOutBtn.Enabled = false;
		}

		private void m_checkOutOpenCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( m_checkOutOpenCheckBox.Checked )
				m_checkOutOpenBtn.Enabled = true;
			else 
				m_checkOutOpenBtn.Enabled = false;
		}

		private void m_undoCheckOutCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			if ( m_undoCheckOutCheckBox.Checked )
				m_undoCheckOutBtn.Enabled = true;
			else 
				m_undoCheckOutBtn.Enabled = false;
		}

		/// <summary>
		/// Marking the event handled stops it from being passed on to the parent control after
		/// ShowHelp has run.
		/// </summary>
		private void OptionDlg_HelpRequested(object sender, HelpEventArgs helpArgs)
		{
			ShowHelp();
			helpArgs.Handled = true;
		}
	}
}
