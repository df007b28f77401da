/*
 * A settings dialog for two check-in options: keep the file checked out, or delete the working
 * copy. The dialog type chooses whether they are read from and written to SuppressCheckInDialog or
 * SuppressCheckInDialogOnFileClose. InitializeItems copies the stored values into the checkboxes
 * after the controls are built, and again on Load and on Cancel. The click handlers stop both
 * boxes from being checked at once, and OK writes them back through SaveOptionSettings.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Connectivity.Common;

namespace Connectivity.CVC.Forms
{
	/// <summary>
	/// Summary description for OptionSettingsDlg.
	/// </summary>
	public class OptionSettingsDlg : Connectivity.Common.CommonDialog
	{
#region Event
		public event EventHandler OnHelp;
#endregion
		private GroupBox m_workingFolderGroupBox;
		private CheckBox m_keepCheckBox;
		private CheckBox m_deleteCheckBox;
		private Button m_okBtn;
		private Button m_cancelBtn;
		private System.ComponentModel.Container components = null;
		private OptionSettingDlgType m_dlgType;
		private Button m_helpBtn;
		private bool m_bSupportDepedency = true;
		private bool m_bSupportPublishDWF = true;
		/// <summary>
		/// Only this flag among the three is read here, by InitializeItems and
		/// m_keepCheckBox_Click, to decide whether the delete box may be enabled in the file-close
		/// dialog.
		/// </summary>
		private bool m_bSupportDeleteLocalCopy = true;
		/// <summary>
		/// The three support flags keep their default of true with this constructor.
		/// </summary>
		public OptionSettingsDlg(OptionSettingDlgType dlgType)
		{
			Util.FixFPU();
			//
			// Required for Windows Form Designer support
			//
			
			InitializeComponent();

			m_dlgType = dlgType;
			InitializeItems();

		}
		public OptionSettingsDlg(OptionSettingDlgType dlgType, bool bSupportPublishDWF, bool bSupportDepedency, bool bSupportDeleteLocalCopy)
		{
			// Runs before any control is created, so the floating-point mask is changed before the
			// form is built.
			Util.FixFPU();
			// The flags must be set before InitializeItems, which reads m_bSupportDeleteLocalCopy.
			m_bSupportDepedency		= bSupportDepedency;
			m_bSupportPublishDWF	= bSupportPublishDWF;
			m_bSupportDeleteLocalCopy=bSupportDeleteLocalCopy;
			InitializeComponent();
			m_dlgType = dlgType;
			InitializeItems();
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		/// <summary>
		/// Reads the stored settings again, so values saved after construction appear when the form
		/// is shown.
		/// </summary>
		private void OptionSettingsDlg_Load(object sender, System.EventArgs e)
		{
			InitializeItems();
		}
		///<summary>
		///initialize dlg
		///</summary>
		private void InitializeItems()
		{
			// Any other dialog type keeps the title and enabled states from the resources.
			switch(m_dlgType)
			{
				case OptionSettingDlgType.CheckInDlg:
					this.Text = ResourceUtil.GetString("SettingDlgTitle_CheckIn");
					m_keepCheckBox.Enabled = true;
					if ( m_bSupportDeleteLocalCopy )
					{
						m_deleteCheckBox.Enabled=true;
					}							
					m_keepCheckBox.Checked=SuppressCheckInDialog.KeepCheckedOutSetting ;
					m_deleteCheckBox.Checked = SuppressCheckInDialog.DeleteWorkingCopy;
					// If both stored values are true, keep wins: keep=true and delete=true load as
					// keep checked, delete unchecked and disabled.
					if (m_keepCheckBox.Checked)
					{
						m_deleteCheckBox.Checked = false;
						m_deleteCheckBox.Enabled = false;
					}
					else if (m_deleteCheckBox.Checked)
					{
						m_keepCheckBox.Checked = false;
						m_keepCheckBox.Enabled = false;
					}
					break;
				case OptionSettingDlgType.CheckInDlgOnFileClose:
					this.Text = ResourceUtil.GetString("SettingDlgTitle_CheckIn");
					m_keepCheckBox.Enabled = true;
					if ( m_bSupportDeleteLocalCopy )
					{
						m_deleteCheckBox.Enabled=true;
						m_keepCheckBox.Checked=SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting ;
						m_deleteCheckBox.Checked = SuppressCheckInDialogOnFileClose.DeleteWorkingCopy;
						if (m_keepCheckBox.Checked)
						{
							m_deleteCheckBox.Checked = false;
							m_deleteCheckBox.Enabled = false;
						}
						else if (m_deleteCheckBox.Checked)
						{
							m_keepCheckBox.Checked = false;
							m_keepCheckBox.Enabled = false;
						}
					}
					else
					{
						m_deleteCheckBox.Enabled=false;
						m_keepCheckBox.Enabled=true;
						m_keepCheckBox.Checked=SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting ;
					}
					break;
				default:
					break;
			}
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(OptionSettingsDlg));
			this.m_workingFolderGroupBox = new System.Windows.Forms.GroupBox();
			this.m_deleteCheckBox = new System.Windows.Forms.CheckBox();
			this.m_keepCheckBox = new System.Windows.Forms.CheckBox();
			this.m_okBtn = new System.Windows.Forms.Button();
			this.m_cancelBtn = new System.Windows.Forms.Button();
			this.m_helpBtn = new System.Windows.Forms.Button();
			this.m_workingFolderGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_workingFolderGroupBox
			// 
			this.m_workingFolderGroupBox.AccessibleDescription = ((string)(resources.GetObject("m_workingFolderGroupBox.AccessibleDescription")));
			this.m_workingFolderGroupBox.AccessibleName = ((string)(resources.GetObject("m_workingFolderGroupBox.AccessibleName")));
			this.m_workingFolderGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_workingFolderGroupBox.Anchor")));
			this.m_workingFolderGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_workingFolderGroupBox.BackgroundImage")));
			this.m_workingFolderGroupBox.Controls.AddRange(new System.Windows.Forms.Control[] {
																								  this.m_deleteCheckBox,
																								  this.m_keepCheckBox});
			this.m_workingFolderGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_workingFolderGroupBox.Dock")));
			this.m_workingFolderGroupBox.Enabled = ((bool)(resources.GetObject("m_workingFolderGroupBox.Enabled")));
			this.m_workingFolderGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_workingFolderGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_workingFolderGroupBox.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_workingFolderGroupBox, ((string)(resources.GetObject("m_workingFolderGroupBox.HelpKeyword"))));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_workingFolderGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_workingFolderGroupBox.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_workingFolderGroupBox, ((string)(resources.GetObject("m_workingFolderGroupBox.HelpString"))));
			this.m_workingFolderGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_workingFolderGroupBox.ImeMode")));
			this.m_workingFolderGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_workingFolderGroupBox.Location")));
			this.m_workingFolderGroupBox.Name = "m_workingFolderGroupBox";
			this.m_workingFolderGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_workingFolderGroupBox.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_workingFolderGroupBox, ((bool)(resources.GetObject("m_workingFolderGroupBox.ShowHelp"))));
			this.m_workingFolderGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_workingFolderGroupBox.Size")));
			this.m_workingFolderGroupBox.TabIndex = ((int)(resources.GetObject("m_workingFolderGroupBox.TabIndex")));
			this.m_workingFolderGroupBox.TabStop = false;
			this.m_workingFolderGroupBox.Text = resources.GetString("m_workingFolderGroupBox.Text");
			this.m_workingFolderGroupBox.Visible = ((bool)(resources.GetObject("m_workingFolderGroupBox.Visible")));
			// 
			// m_deleteCheckBox
			// 
			this.m_deleteCheckBox.AccessibleDescription = ((string)(resources.GetObject("m_deleteCheckBox.AccessibleDescription")));
			this.m_deleteCheckBox.AccessibleName = ((string)(resources.GetObject("m_deleteCheckBox.AccessibleName")));
			this.m_deleteCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_deleteCheckBox.Anchor")));
			this.m_deleteCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_deleteCheckBox.Appearance")));
			this.m_deleteCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_deleteCheckBox.BackgroundImage")));
			this.m_deleteCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_deleteCheckBox.CheckAlign")));
			this.m_deleteCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_deleteCheckBox.Dock")));
			this.m_deleteCheckBox.Enabled = ((bool)(resources.GetObject("m_deleteCheckBox.Enabled")));
			this.m_deleteCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_deleteCheckBox.FlatStyle")));
			this.m_deleteCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_deleteCheckBox.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_deleteCheckBox, ((string)(resources.GetObject("m_deleteCheckBox.HelpKeyword"))));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_deleteCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_deleteCheckBox.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_deleteCheckBox, ((string)(resources.GetObject("m_deleteCheckBox.HelpString"))));
			this.m_deleteCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_deleteCheckBox.Image")));
			this.m_deleteCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_deleteCheckBox.ImageAlign")));
			this.m_deleteCheckBox.ImageIndex = ((int)(resources.GetObject("m_deleteCheckBox.ImageIndex")));
			this.m_deleteCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_deleteCheckBox.ImeMode")));
			this.m_deleteCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_deleteCheckBox.Location")));
			this.m_deleteCheckBox.Name = "m_deleteCheckBox";
			this.m_deleteCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_deleteCheckBox.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_deleteCheckBox, ((bool)(resources.GetObject("m_deleteCheckBox.ShowHelp"))));
			this.m_deleteCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_deleteCheckBox.Size")));
			this.m_deleteCheckBox.TabIndex = ((int)(resources.GetObject("m_deleteCheckBox.TabIndex")));
			this.m_deleteCheckBox.Text = resources.GetString("m_deleteCheckBox.Text");
			this.m_deleteCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_deleteCheckBox.TextAlign")));
			this.m_deleteCheckBox.Visible = ((bool)(resources.GetObject("m_deleteCheckBox.Visible")));
			this.m_deleteCheckBox.Click += new System.EventHandler(this.m_deleteCheckBox_Click);
			// 
			// m_keepCheckBox
			// 
			this.m_keepCheckBox.AccessibleDescription = ((string)(resources.GetObject("m_keepCheckBox.AccessibleDescription")));
			this.m_keepCheckBox.AccessibleName = ((string)(resources.GetObject("m_keepCheckBox.AccessibleName")));
			this.m_keepCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_keepCheckBox.Anchor")));
			this.m_keepCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_keepCheckBox.Appearance")));
			this.m_keepCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_keepCheckBox.BackgroundImage")));
			this.m_keepCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_keepCheckBox.CheckAlign")));
			this.m_keepCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_keepCheckBox.Dock")));
			this.m_keepCheckBox.Enabled = ((bool)(resources.GetObject("m_keepCheckBox.Enabled")));
			this.m_keepCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_keepCheckBox.FlatStyle")));
			this.m_keepCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_keepCheckBox.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_keepCheckBox, ((string)(resources.GetObject("m_keepCheckBox.HelpKeyword"))));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_keepCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_keepCheckBox.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_keepCheckBox, ((string)(resources.GetObject("m_keepCheckBox.HelpString"))));
			this.m_keepCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_keepCheckBox.Image")));
			this.m_keepCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_keepCheckBox.ImageAlign")));
			this.m_keepCheckBox.ImageIndex = ((int)(resources.GetObject("m_keepCheckBox.ImageIndex")));
			this.m_keepCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_keepCheckBox.ImeMode")));
			this.m_keepCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_keepCheckBox.Location")));
			this.m_keepCheckBox.Name = "m_keepCheckBox";
			this.m_keepCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_keepCheckBox.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_keepCheckBox, ((bool)(resources.GetObject("m_keepCheckBox.ShowHelp"))));
			this.m_keepCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_keepCheckBox.Size")));
			this.m_keepCheckBox.TabIndex = ((int)(resources.GetObject("m_keepCheckBox.TabIndex")));
			this.m_keepCheckBox.Text = resources.GetString("m_keepCheckBox.Text");
			this.m_keepCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_keepCheckBox.TextAlign")));
			this.m_keepCheckBox.Visible = ((bool)(resources.GetObject("m_keepCheckBox.Visible")));
			this.m_keepCheckBox.Click += new System.EventHandler(this.m_keepCheckBox_Click);
			// 
			// m_okBtn
			// 
			this.m_okBtn.AccessibleDescription = ((string)(resources.GetObject("m_okBtn.AccessibleDescription")));
			this.m_okBtn.AccessibleName = ((string)(resources.GetObject("m_okBtn.AccessibleName")));
			this.m_okBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_okBtn.Anchor")));
			this.m_okBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_okBtn.BackgroundImage")));
			this.m_okBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_okBtn.Dock")));
			this.m_okBtn.Enabled = ((bool)(resources.GetObject("m_okBtn.Enabled")));
			this.m_okBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_okBtn.FlatStyle")));
			this.m_okBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_okBtn.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_okBtn, ((string)(resources.GetObject("m_okBtn.HelpKeyword"))));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_okBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_okBtn.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_okBtn, ((string)(resources.GetObject("m_okBtn.HelpString"))));
			this.m_okBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_okBtn.Image")));
			this.m_okBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_okBtn.ImageAlign")));
			this.m_okBtn.ImageIndex = ((int)(resources.GetObject("m_okBtn.ImageIndex")));
			this.m_okBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_okBtn.ImeMode")));
			this.m_okBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_okBtn.Location")));
			this.m_okBtn.Name = "m_okBtn";
			this.m_okBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_okBtn.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_okBtn, ((bool)(resources.GetObject("m_okBtn.ShowHelp"))));
			this.m_okBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_okBtn.Size")));
			this.m_okBtn.TabIndex = ((int)(resources.GetObject("m_okBtn.TabIndex")));
			this.m_okBtn.Text = resources.GetString("m_okBtn.Text");
			this.m_okBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_okBtn.TextAlign")));
			this.m_okBtn.Visible = ((bool)(resources.GetObject("m_okBtn.Visible")));
			this.m_okBtn.Click += new System.EventHandler(this.m_okBtn_Click);
			// 
			// m_cancelBtn
			// 
			this.m_cancelBtn.AccessibleDescription = ((string)(resources.GetObject("m_cancelBtn.AccessibleDescription")));
			this.m_cancelBtn.AccessibleName = ((string)(resources.GetObject("m_cancelBtn.AccessibleName")));
			this.m_cancelBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_cancelBtn.Anchor")));
			this.m_cancelBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_cancelBtn.BackgroundImage")));
			this.m_cancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.m_cancelBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_cancelBtn.Dock")));
			this.m_cancelBtn.Enabled = ((bool)(resources.GetObject("m_cancelBtn.Enabled")));
			this.m_cancelBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_cancelBtn.FlatStyle")));
			this.m_cancelBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_cancelBtn.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_cancelBtn, ((string)(resources.GetObject("m_cancelBtn.HelpKeyword"))));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_cancelBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_cancelBtn.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_cancelBtn, ((string)(resources.GetObject("m_cancelBtn.HelpString"))));
			this.m_cancelBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_cancelBtn.Image")));
			this.m_cancelBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_cancelBtn.ImageAlign")));
			this.m_cancelBtn.ImageIndex = ((int)(resources.GetObject("m_cancelBtn.ImageIndex")));
			this.m_cancelBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_cancelBtn.ImeMode")));
			this.m_cancelBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_cancelBtn.Location")));
			this.m_cancelBtn.Name = "m_cancelBtn";
			this.m_cancelBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_cancelBtn.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_cancelBtn, ((bool)(resources.GetObject("m_cancelBtn.ShowHelp"))));
			this.m_cancelBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_cancelBtn.Size")));
			this.m_cancelBtn.TabIndex = ((int)(resources.GetObject("m_cancelBtn.TabIndex")));
			this.m_cancelBtn.Text = resources.GetString("m_cancelBtn.Text");
			this.m_cancelBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_cancelBtn.TextAlign")));
			this.m_cancelBtn.Visible = ((bool)(resources.GetObject("m_cancelBtn.Visible")));
			this.m_cancelBtn.Click += new System.EventHandler(this.m_cancelBtn_Click);
			// 
			// m_helpBtn
			// 
			this.m_helpBtn.AccessibleDescription = ((string)(resources.GetObject("m_helpBtn.AccessibleDescription")));
			this.m_helpBtn.AccessibleName = ((string)(resources.GetObject("m_helpBtn.AccessibleName")));
			this.m_helpBtn.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_helpBtn.Anchor")));
			this.m_helpBtn.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_helpBtn.BackgroundImage")));
			this.m_helpBtn.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_helpBtn.Dock")));
			this.m_helpBtn.Enabled = ((bool)(resources.GetObject("m_helpBtn.Enabled")));
			this.m_helpBtn.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_helpBtn.FlatStyle")));
			this.m_helpBtn.Font = ((System.Drawing.Font)(resources.GetObject("m_helpBtn.Font")));
			this.m_helpProviderDialog.SetHelpKeyword(this.m_helpBtn, ((string)(resources.GetObject("m_helpBtn.HelpKeyword"))));
			this.m_helpProviderDialog.SetHelpNavigator(this.m_helpBtn, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_helpBtn.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this.m_helpBtn, ((string)(resources.GetObject("m_helpBtn.HelpString"))));
			this.m_helpBtn.Image = ((System.Drawing.Image)(resources.GetObject("m_helpBtn.Image")));
			this.m_helpBtn.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_helpBtn.ImageAlign")));
			this.m_helpBtn.ImageIndex = ((int)(resources.GetObject("m_helpBtn.ImageIndex")));
			this.m_helpBtn.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_helpBtn.ImeMode")));
			this.m_helpBtn.Location = ((System.Drawing.Point)(resources.GetObject("m_helpBtn.Location")));
			this.m_helpBtn.Name = "m_helpBtn";
			this.m_helpBtn.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_helpBtn.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this.m_helpBtn, ((bool)(resources.GetObject("m_helpBtn.ShowHelp"))));
			this.m_helpBtn.Size = ((System.Drawing.Size)(resources.GetObject("m_helpBtn.Size")));
			this.m_helpBtn.TabIndex = ((int)(resources.GetObject("m_helpBtn.TabIndex")));
			this.m_helpBtn.Text = resources.GetString("m_helpBtn.Text");
			this.m_helpBtn.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_helpBtn.TextAlign")));
			this.m_helpBtn.Visible = ((bool)(resources.GetObject("m_helpBtn.Visible")));
			this.m_helpBtn.Click += new System.EventHandler(this.m_helpBtn_Click);
			// 
			// OptionSettingsDlg
			// 
			this.AcceptButton = this.m_okBtn;
			this.AccessibleDescription = ((string)(resources.GetObject("$this.AccessibleDescription")));
			this.AccessibleName = ((string)(resources.GetObject("$this.AccessibleName")));
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.CancelButton = this.m_cancelBtn;
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.m_helpBtn,
																		  this.m_cancelBtn,
																		  this.m_okBtn,
																		  this.m_workingFolderGroupBox});
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.HelpKeyword = "";
			this.m_helpProviderDialog.SetHelpKeyword(this, ((string)(resources.GetObject("$this.HelpKeyword"))));
			this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.m_helpProviderDialog.SetHelpString(this, ((string)(resources.GetObject("$this.HelpString"))));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "OptionSettingsDlg";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.Load += new System.EventHandler(this.OptionSettingsDlg_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.OptionSettingsDlg_HelpRequested);
			this.m_workingFolderGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		#region Private method
		private void m_keepCheckBox_Click(object sender, System.EventArgs e)
		{
			if ( m_keepCheckBox.Checked == true )
			{
				m_deleteCheckBox.Checked = false;
				m_deleteCheckBox.Enabled = false;
			}
			else
			{
				// Unchecking keep always re-enables delete in the check-in dialog; in the
				// file-close dialog only when delete is supported.
				if ( m_dlgType == OptionSettingDlgType.CheckInDlg )
				{
					m_deleteCheckBox.Enabled = true;
				}
				if ( m_dlgType == OptionSettingDlgType.CheckInDlgOnFileClose && m_bSupportDeleteLocalCopy)
				{
					m_deleteCheckBox.Enabled = true;
				}
			}
		}

		private void m_deleteCheckBox_Click(object sender, System.EventArgs e)
		{
			if ( m_deleteCheckBox.Checked == true )
			{
				m_keepCheckBox.Checked = false;
				m_keepCheckBox.Enabled = false;
			}
			else
			{
				// Unchecking delete always re-enables keep, whatever the dialog type.
				m_keepCheckBox.Enabled = true;
			}
		}
		private void m_okBtn_Click(object sender, System.EventArgs e)
		{
			SaveOptionSettings();
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.Close();
		}
		private void m_cancelBtn_Click(object sender, System.EventArgs e)
		{
			// Puts the stored values back into the boxes, dropping the user's edits; nothing is
			// saved.
			InitializeItems();
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.Close();
		}

#endregion

		private void m_helpBtn_Click(object sender, System.EventArgs e)
		{
			// Any type other than CheckInDlg gets the file-close help page.
			if (m_dlgType == OptionSettingDlgType.CheckInDlg)
			{
				HelpKeyword = "ID_settings_checkinPage.htm";
			}
			else
			{
				HelpKeyword = "ID_settings_checkinclosePage.htm";
			}
			ShowHelp();
		}

		/// <summary>
		/// F1 help picks the same page as the Help button.
		/// </summary>
		private void OptionSettingsDlg_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			if (m_dlgType == OptionSettingDlgType.CheckInDlg)
			{
				HelpKeyword = "ID_settings_checkinPage.htm";
			}
			else
			{
				HelpKeyword = "ID_settings_checkinclosePage.htm";
			}
			ShowHelp();
		}

		/// <summary>
		/// Writes both checkbox states to the settings class that matches the dialog type; other
		/// types write nothing.
		/// </summary>
		public void SaveOptionSettings()
		{
			switch(m_dlgType)
			{
				case OptionSettingDlgType.CheckInDlg:
					SuppressCheckInDialog.KeepCheckedOutSetting = m_keepCheckBox.Checked;
					SuppressCheckInDialog.DeleteWorkingCopy=m_deleteCheckBox.Checked;
					break;
				case OptionSettingDlgType.CheckInDlgOnFileClose:
					SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting = m_keepCheckBox.Checked;
					SuppressCheckInDialogOnFileClose.DeleteWorkingCopy=m_deleteCheckBox.Checked;
					break;
				default:
					break;
			}
		}
	}
}
