/*
 * Shows a modal form that edits one of five groups of stored option settings, chosen by the
 * OptionSettingDlgType passed to the constructor. On Load, InitializeItems copies that group's
 * static values into one shared set of checkboxes. It also retitles, hides or disables the
 * controls the group lacks and picks a help keyword. OK runs SaveOptionSettings, which writes the
 * checkbox states back to the same group, while Cancel closes without writing anything. The
 * m_dlgType field is the only state linking load and save, so both switches must cover the same
 * cases. Help comes from the form's HelpProvider, through the wrapper properties, via the Help
 * button or a help request.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Inventor.Forms
{
	public class OptionSettingsDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.GroupBox m_workingFolderGroupBox;
		/// <summary>
		/// Its label and meaning change with the dialog type: keep checked out for check-in, get
		/// latest version for check-out, and replace working copy for undo check-out.
		/// </summary>
		private System.Windows.Forms.CheckBox m_keepCheckBox;
		private System.Windows.Forms.CheckBox m_deleteCheckBox;
		private System.Windows.Forms.GroupBox m_relationshipsGroupBox;
		private System.Windows.Forms.CheckBox m_parentsCheckBox;
		private System.Windows.Forms.CheckBox m_childrenCheckBox;
		private System.Windows.Forms.GroupBox m_DWFGroupBox;
		private System.Windows.Forms.CheckBox m_applyCheckBox;
		private System.Windows.Forms.CheckBox m_createCheckBox;
		private System.Windows.Forms.Button m_okBtn;
		private System.Windows.Forms.Button m_cancelBtn;
		private System.Windows.Forms.Button m_helpBtn;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Enabled only while m_parentsCheckBox is checked, both at load and through
		/// m_parentsCheckBox_CheckedChanged.
		/// </summary>
		private System.Windows.Forms.CheckBox m_directParentsCheckBox;
		private System.Windows.Forms.HelpProvider m_helpProvider;
		/// <summary>
		/// Selects which settings group InitializeItems reads and SaveOptionSettings writes.
		/// </summary>
		private OptionSettingDlgType m_dlgType;

		public OptionSettingsDlg(OptionSettingDlgType dlgType)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Stored after InitializeComponent; it is read later, when Load fires as the form is
			// shown.
			m_dlgType = dlgType;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		/// <summary>
		/// Initialize all the controls according 
		/// to the stored settings.
		/// </summary>
		private void OptionSettingsDlg_Load(object sender, System.EventArgs e)
		{
			// Runs before the help hookup; it sets HelpKeyword on m_helpProvider for this form,
			// which ShowHelp reads later.
			InitializeItems();

			// Hook up the help....
			HelpNamespace = OptionHelpProvider.HelpNamespace;
			HelpType = OptionHelpProvider.HelpType;
			// Turning off the provider's own help for the form leaves help requests to the
			// HelpRequested handler added next.
			m_helpProvider.SetShowHelp(this, false);
			this.HelpRequested += new HelpEventHandler(OptionSettingsDlg_HelpRequested);
		}
		
		private void InitializeItems()
		{
			// There is no default case, so an unlisted type leaves the designer's title, labels
			// and states unchanged.
			switch(m_dlgType)
			{
				case OptionSettingDlgType.CheckInDlg:
					this.Text			  = ResourceUtil.GetString("OptionSettingsDlgTitle_CheckIn");
					// The delete checkbox stays visible only in the on-file-close check-in case,
					// the only case that loads and saves DeleteWorkingCopy.
					m_deleteCheckBox.Visible = false;
					m_keepCheckBox.Checked        = SuppressCheckInDialog.KeepCheckedOutSetting;	
					m_childrenCheckBox.Checked    = SuppressCheckInDialog.IncludeChildren;
					m_parentsCheckBox.Checked     = SuppressCheckInDialog.IncludeParents;
					m_createCheckBox.Checked      = SuppressCheckInDialog.CreateDWFAttachment;
					m_applyCheckBox.Checked       = SuppressCheckInDialog.ApplyToAllFiles;
					// The explicit Enabled assignment is still needed when Checked does not
					// change, because CheckedChanged does not fire then. DirectParentsOnly is
					// loaded only when parents are included; otherwise the box keeps its designer
					// state.
					if(m_parentsCheckBox.Checked)
					{
						m_directParentsCheckBox.Enabled = true;
						m_directParentsCheckBox.Checked = SuppressCheckInDialog.DirectParentsOnly;
					}
					else
					{
						m_directParentsCheckBox.Enabled = false;
					}
					HelpKeyword = OptionHelpProvider.CheckInSettingsDlgHelpKeyword;
					break;

				case OptionSettingDlgType.CheckInDlgOnFileClose:
					this.Text			  = ResourceUtil.GetString("OptionSettingsDlgTitle_CheckIn");
					m_keepCheckBox.Checked        = SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting;
					m_deleteCheckBox.Checked      = SuppressCheckInDialogOnFileClose.DeleteWorkingCopy;
					m_childrenCheckBox.Checked    = SuppressCheckInDialogOnFileClose.IncludeChildren;
					m_parentsCheckBox.Checked     = SuppressCheckInDialogOnFileClose.IncludeParents;
					m_createCheckBox.Checked      = SuppressCheckInDialogOnFileClose.CreateDWFAttachment;
					m_applyCheckBox.Checked       = SuppressCheckInDialogOnFileClose.ApplyToAllFiles;
					if(m_parentsCheckBox.Checked)
					{
						m_directParentsCheckBox.Enabled = true;
						m_directParentsCheckBox.Checked = SuppressCheckInDialogOnFileClose.DirectParentsOnly;
					}
					else
					{
						m_directParentsCheckBox.Enabled = false;
					}
					HelpKeyword = OptionHelpProvider.CheckInCloseSettingsDlgHelpKeyword;
					break;

				case OptionSettingDlgType.CheckOutDlg:
					this.Text			  = ResourceUtil.GetString("OptionSettingsDlgTitle_CheckOut");
					m_keepCheckBox.Text		  = ResourceUtil.GetString("OptionSettingsDlg_GetLatestVersion");
					m_deleteCheckBox.Visible      = false;
					// Check-out has no DWF settings, so these boxes are disabled and never loaded,
					// and SaveOptionSettings does not write them.
					m_createCheckBox.Enabled      = false;
					m_applyCheckBox.Enabled       = false;
					m_keepCheckBox.Checked        = SuppressCheckOutDialog.GetLatestVersion;	
					m_childrenCheckBox.Checked    = SuppressCheckOutDialog.IncludeChildren;
					m_parentsCheckBox.Checked     = SuppressCheckOutDialog.IncludeParents;
					if(m_parentsCheckBox.Checked)
					{
						m_directParentsCheckBox.Enabled = true;
						m_directParentsCheckBox.Checked = SuppressCheckOutDialog.DirectParentsOnly;
					}
					else
					{
						m_directParentsCheckBox.Enabled = false;
					}
					HelpKeyword = OptionHelpProvider.CheckOutSettingsDlgHelpKeyword;
					break;

				case OptionSettingDlgType.CheckOutDlgOnFileOpen:
					this.Text			  = ResourceUtil.GetString("OptionSettingsDlgTitle_CheckOut");
					m_keepCheckBox.Text		  = ResourceUtil.GetString("OptionSettingsDlg_GetLatestVersion");
					m_deleteCheckBox.Visible      = false;
					m_createCheckBox.Enabled      = false;
					m_applyCheckBox.Enabled       = false;
					m_keepCheckBox.Checked        = SuppressCheckOutDialogOnFileOpen.GetLatestVersion;	
					m_childrenCheckBox.Checked    = SuppressCheckOutDialogOnFileOpen.IncludeChildren;
					m_parentsCheckBox.Checked     = SuppressCheckOutDialogOnFileOpen.IncludeParents;
					if(m_parentsCheckBox.Checked)
					{
						m_directParentsCheckBox.Enabled = true;
						m_directParentsCheckBox.Checked = SuppressCheckOutDialogOnFileOpen.DirectParentsOnly;
					}
					else
					{
						m_directParentsCheckBox.Enabled = false;
					}
					HelpKeyword = OptionHelpProvider.CheckOutOpenSettingsDlgHelpKeyword;
					break;

				case OptionSettingDlgType.UndoCheckOutDlg:
					this.Text			  = ResourceUtil.GetString("OptionSettingsDlgTitle_UndoCheckOut");
					m_keepCheckBox.Text		  = ResourceUtil.GetString("OptionSettingsDlg_ReplaceWorkingCopy");
					m_deleteCheckBox.Visible = false;
					m_createCheckBox.Enabled = false;
					m_applyCheckBox.Enabled   = false;
					m_keepCheckBox.Checked        = SuppressUndoCheckOutDialog.ReplaceWorkingCopy;	
					m_childrenCheckBox.Checked    = SuppressUndoCheckOutDialog.IncludeChildren;
					m_parentsCheckBox.Checked     = SuppressUndoCheckOutDialog.IncludeParents;
					if(m_parentsCheckBox.Checked)
					{
						m_directParentsCheckBox.Enabled = true;
						m_directParentsCheckBox.Checked = SuppressUndoCheckOutDialog.DirectParentsOnly;
					}
					else
					{
						m_directParentsCheckBox.Enabled = false;
					}
					HelpKeyword = OptionHelpProvider.UndoCheckOutSettingsDlgHelpKeyword;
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
			this.m_relationshipsGroupBox = new System.Windows.Forms.GroupBox();
			this.m_directParentsCheckBox = new System.Windows.Forms.CheckBox();
			this.m_parentsCheckBox = new System.Windows.Forms.CheckBox();
			this.m_childrenCheckBox = new System.Windows.Forms.CheckBox();
			this.m_DWFGroupBox = new System.Windows.Forms.GroupBox();
			this.m_applyCheckBox = new System.Windows.Forms.CheckBox();
			this.m_createCheckBox = new System.Windows.Forms.CheckBox();
			this.m_okBtn = new System.Windows.Forms.Button();
			this.m_cancelBtn = new System.Windows.Forms.Button();
			this.m_helpBtn = new System.Windows.Forms.Button();
			this.m_helpProvider = new System.Windows.Forms.HelpProvider();
			this.m_workingFolderGroupBox.SuspendLayout();
			this.m_relationshipsGroupBox.SuspendLayout();
			this.m_DWFGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_workingFolderGroupBox
			// 
			this.m_workingFolderGroupBox.AccessibleDescription = resources.GetString("m_workingFolderGroupBox.AccessibleDescription");
			this.m_workingFolderGroupBox.AccessibleName = resources.GetString("m_workingFolderGroupBox.AccessibleName");
			this.m_workingFolderGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_workingFolderGroupBox.Anchor")));
			this.m_workingFolderGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_workingFolderGroupBox.BackgroundImage")));
			this.m_workingFolderGroupBox.Controls.Add(this.m_deleteCheckBox);
			this.m_workingFolderGroupBox.Controls.Add(this.m_keepCheckBox);
			this.m_workingFolderGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_workingFolderGroupBox.Dock")));
			this.m_workingFolderGroupBox.Enabled = ((bool)(resources.GetObject("m_workingFolderGroupBox.Enabled")));
			this.m_workingFolderGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_workingFolderGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_workingFolderGroupBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_workingFolderGroupBox, resources.GetString("m_workingFolderGroupBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_workingFolderGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_workingFolderGroupBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_workingFolderGroupBox, resources.GetString("m_workingFolderGroupBox.HelpString"));
			this.m_workingFolderGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_workingFolderGroupBox.ImeMode")));
			this.m_workingFolderGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_workingFolderGroupBox.Location")));
			this.m_workingFolderGroupBox.Name = "m_workingFolderGroupBox";
			this.m_workingFolderGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_workingFolderGroupBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_workingFolderGroupBox, ((bool)(resources.GetObject("m_workingFolderGroupBox.ShowHelp"))));
			this.m_workingFolderGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_workingFolderGroupBox.Size")));
			this.m_workingFolderGroupBox.TabIndex = ((int)(resources.GetObject("m_workingFolderGroupBox.TabIndex")));
			this.m_workingFolderGroupBox.TabStop = false;
			this.m_workingFolderGroupBox.Text = ResourceUtil.GetString("OptionSettingsDlg_WorkingFolder");
			this.m_workingFolderGroupBox.Visible = ((bool)(resources.GetObject("m_workingFolderGroupBox.Visible")));
			// 
			// m_deleteCheckBox
			// 
			this.m_deleteCheckBox.AccessibleDescription = resources.GetString("m_deleteCheckBox.AccessibleDescription");
			this.m_deleteCheckBox.AccessibleName = resources.GetString("m_deleteCheckBox.AccessibleName");
			this.m_deleteCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_deleteCheckBox.Anchor")));
			this.m_deleteCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_deleteCheckBox.Appearance")));
			this.m_deleteCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_deleteCheckBox.BackgroundImage")));
			this.m_deleteCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_deleteCheckBox.CheckAlign")));
			this.m_deleteCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_deleteCheckBox.Dock")));
			this.m_deleteCheckBox.Enabled = ((bool)(resources.GetObject("m_deleteCheckBox.Enabled")));
			this.m_deleteCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_deleteCheckBox.FlatStyle")));
			this.m_deleteCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_deleteCheckBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_deleteCheckBox, resources.GetString("m_deleteCheckBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_deleteCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_deleteCheckBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_deleteCheckBox, resources.GetString("m_deleteCheckBox.HelpString"));
			this.m_deleteCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_deleteCheckBox.Image")));
			this.m_deleteCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_deleteCheckBox.ImageAlign")));
			this.m_deleteCheckBox.ImageIndex = ((int)(resources.GetObject("m_deleteCheckBox.ImageIndex")));
			this.m_deleteCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_deleteCheckBox.ImeMode")));
			this.m_deleteCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_deleteCheckBox.Location")));
			this.m_deleteCheckBox.Name = "m_deleteCheckBox";
			this.m_deleteCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_deleteCheckBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_deleteCheckBox, ((bool)(resources.GetObject("m_deleteCheckBox.ShowHelp"))));
			this.m_deleteCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_deleteCheckBox.Size")));
			this.m_deleteCheckBox.TabIndex = ((int)(resources.GetObject("m_deleteCheckBox.TabIndex")));
			this.m_deleteCheckBox.Text = ResourceUtil.GetString("OptionSettingsDlg_DeleteWorkingCopy");
			this.m_deleteCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_deleteCheckBox.TextAlign")));
			this.m_deleteCheckBox.Visible = ((bool)(resources.GetObject("m_deleteCheckBox.Visible")));
			// 
			// m_keepCheckBox
			// 
			this.m_keepCheckBox.AccessibleDescription = resources.GetString("m_keepCheckBox.AccessibleDescription");
			this.m_keepCheckBox.AccessibleName = resources.GetString("m_keepCheckBox.AccessibleName");
			this.m_keepCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_keepCheckBox.Anchor")));
			this.m_keepCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_keepCheckBox.Appearance")));
			this.m_keepCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_keepCheckBox.BackgroundImage")));
			this.m_keepCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_keepCheckBox.CheckAlign")));
			this.m_keepCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_keepCheckBox.Dock")));
			this.m_keepCheckBox.Enabled = ((bool)(resources.GetObject("m_keepCheckBox.Enabled")));
			this.m_keepCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_keepCheckBox.FlatStyle")));
			this.m_keepCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_keepCheckBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_keepCheckBox, resources.GetString("m_keepCheckBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_keepCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_keepCheckBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_keepCheckBox, resources.GetString("m_keepCheckBox.HelpString"));
			this.m_keepCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_keepCheckBox.Image")));
			this.m_keepCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_keepCheckBox.ImageAlign")));
			this.m_keepCheckBox.ImageIndex = ((int)(resources.GetObject("m_keepCheckBox.ImageIndex")));
			this.m_keepCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_keepCheckBox.ImeMode")));
			this.m_keepCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_keepCheckBox.Location")));
			this.m_keepCheckBox.Name = "m_keepCheckBox";
			this.m_keepCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_keepCheckBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_keepCheckBox, ((bool)(resources.GetObject("m_keepCheckBox.ShowHelp"))));
			this.m_keepCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_keepCheckBox.Size")));
			this.m_keepCheckBox.TabIndex = ((int)(resources.GetObject("m_keepCheckBox.TabIndex")));
			this.m_keepCheckBox.Text = ResourceUtil.GetString("OptionSettingsDlg_KeepFilesCheckedOut");
			this.m_keepCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_keepCheckBox.TextAlign")));
			this.m_keepCheckBox.Visible = ((bool)(resources.GetObject("m_keepCheckBox.Visible")));
			// 
			// m_relationshipsGroupBox
			// 
			this.m_relationshipsGroupBox.AccessibleDescription = resources.GetString("m_relationshipsGroupBox.AccessibleDescription");
			this.m_relationshipsGroupBox.AccessibleName = resources.GetString("m_relationshipsGroupBox.AccessibleName");
			this.m_relationshipsGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_relationshipsGroupBox.Anchor")));
			this.m_relationshipsGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_relationshipsGroupBox.BackgroundImage")));
			this.m_relationshipsGroupBox.Controls.Add(this.m_directParentsCheckBox);
			this.m_relationshipsGroupBox.Controls.Add(this.m_parentsCheckBox);
			this.m_relationshipsGroupBox.Controls.Add(this.m_childrenCheckBox);
			this.m_relationshipsGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_relationshipsGroupBox.Dock")));
			this.m_relationshipsGroupBox.Enabled = ((bool)(resources.GetObject("m_relationshipsGroupBox.Enabled")));
			this.m_relationshipsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_relationshipsGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_relationshipsGroupBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_relationshipsGroupBox, resources.GetString("m_relationshipsGroupBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_relationshipsGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_relationshipsGroupBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_relationshipsGroupBox, resources.GetString("m_relationshipsGroupBox.HelpString"));
			this.m_relationshipsGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_relationshipsGroupBox.ImeMode")));
			this.m_relationshipsGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_relationshipsGroupBox.Location")));
			this.m_relationshipsGroupBox.Name = "m_relationshipsGroupBox";
			this.m_relationshipsGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_relationshipsGroupBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_relationshipsGroupBox, ((bool)(resources.GetObject("m_relationshipsGroupBox.ShowHelp"))));
			this.m_relationshipsGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_relationshipsGroupBox.Size")));
			this.m_relationshipsGroupBox.TabIndex = ((int)(resources.GetObject("m_relationshipsGroupBox.TabIndex")));
			this.m_relationshipsGroupBox.TabStop = false;
			this.m_relationshipsGroupBox.Text = ResourceUtil.GetString("OptionSettingsDlg_Relationships");
			this.m_relationshipsGroupBox.Visible = ((bool)(resources.GetObject("m_relationshipsGroupBox.Visible")));
			// 
			// m_directParentsCheckBox
			// 
			this.m_directParentsCheckBox.AccessibleDescription = resources.GetString("m_directParentsCheckBox.AccessibleDescription");
			this.m_directParentsCheckBox.AccessibleName = resources.GetString("m_directParentsCheckBox.AccessibleName");
			this.m_directParentsCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_directParentsCheckBox.Anchor")));
			this.m_directParentsCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_directParentsCheckBox.Appearance")));
			this.m_directParentsCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_directParentsCheckBox.BackgroundImage")));
			this.m_directParentsCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_directParentsCheckBox.CheckAlign")));
			this.m_directParentsCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_directParentsCheckBox.Dock")));
			this.m_directParentsCheckBox.Enabled = ((bool)(resources.GetObject("m_directParentsCheckBox.Enabled")));
			this.m_directParentsCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_directParentsCheckBox.FlatStyle")));
			this.m_directParentsCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_directParentsCheckBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_directParentsCheckBox, resources.GetString("m_directParentsCheckBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_directParentsCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_directParentsCheckBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_directParentsCheckBox, resources.GetString("m_directParentsCheckBox.HelpString"));
			this.m_directParentsCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_directParentsCheckBox.Image")));
			this.m_directParentsCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_directParentsCheckBox.ImageAlign")));
			this.m_directParentsCheckBox.ImageIndex = ((int)(resources.GetObject("m_directParentsCheckBox.ImageIndex")));
			this.m_directParentsCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_directParentsCheckBox.ImeMode")));
			this.m_directParentsCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_directParentsCheckBox.Location")));
			this.m_directParentsCheckBox.Name = "m_directParentsCheckBox";
			this.m_directParentsCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_directParentsCheckBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_directParentsCheckBox, ((bool)(resources.GetObject("m_directParentsCheckBox.ShowHelp"))));
			this.m_directParentsCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_directParentsCheckBox.Size")));
			this.m_directParentsCheckBox.TabIndex = ((int)(resources.GetObject("m_directParentsCheckBox.TabIndex")));
			this.m_directParentsCheckBox.Text = ResourceUtil.GetString("OptionSettingsDlg_DirectParents");
			this.m_directParentsCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_directParentsCheckBox.TextAlign")));
			this.m_directParentsCheckBox.Visible = ((bool)(resources.GetObject("m_directParentsCheckBox.Visible")));
			// 
			// m_parentsCheckBox
			// 
			this.m_parentsCheckBox.AccessibleDescription = resources.GetString("m_parentsCheckBox.AccessibleDescription");
			this.m_parentsCheckBox.AccessibleName = resources.GetString("m_parentsCheckBox.AccessibleName");
			this.m_parentsCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_parentsCheckBox.Anchor")));
			this.m_parentsCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_parentsCheckBox.Appearance")));
			this.m_parentsCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_parentsCheckBox.BackgroundImage")));
			this.m_parentsCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_parentsCheckBox.CheckAlign")));
			this.m_parentsCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_parentsCheckBox.Dock")));
			this.m_parentsCheckBox.Enabled = ((bool)(resources.GetObject("m_parentsCheckBox.Enabled")));
			this.m_parentsCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_parentsCheckBox.FlatStyle")));
			this.m_parentsCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_parentsCheckBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_parentsCheckBox, resources.GetString("m_parentsCheckBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_parentsCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_parentsCheckBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_parentsCheckBox, resources.GetString("m_parentsCheckBox.HelpString"));
			this.m_parentsCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_parentsCheckBox.Image")));
			this.m_parentsCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_parentsCheckBox.ImageAlign")));
			this.m_parentsCheckBox.ImageIndex = ((int)(resources.GetObject("m_parentsCheckBox.ImageIndex")));
			this.m_parentsCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_parentsCheckBox.ImeMode")));
			this.m_parentsCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_parentsCheckBox.Location")));
			this.m_parentsCheckBox.Name = "m_parentsCheckBox";
			this.m_parentsCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_parentsCheckBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_parentsCheckBox, ((bool)(resources.GetObject("m_parentsCheckBox.ShowHelp"))));
			this.m_parentsCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_parentsCheckBox.Size")));
			this.m_parentsCheckBox.TabIndex = ((int)(resources.GetObject("m_parentsCheckBox.TabIndex")));
			this.m_parentsCheckBox.Text = ResourceUtil.GetString("OptionSettingsDlg_IncludeParents");
			this.m_parentsCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_parentsCheckBox.TextAlign")));
			this.m_parentsCheckBox.Visible = ((bool)(resources.GetObject("m_parentsCheckBox.Visible")));
			this.m_parentsCheckBox.CheckedChanged += new System.EventHandler(this.m_parentsCheckBox_CheckedChanged);
			// 
			// m_childrenCheckBox
			// 
			this.m_childrenCheckBox.AccessibleDescription = resources.GetString("m_childrenCheckBox.AccessibleDescription");
			this.m_childrenCheckBox.AccessibleName = resources.GetString("m_childrenCheckBox.AccessibleName");
			this.m_childrenCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_childrenCheckBox.Anchor")));
			this.m_childrenCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_childrenCheckBox.Appearance")));
			this.m_childrenCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_childrenCheckBox.BackgroundImage")));
			this.m_childrenCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_childrenCheckBox.CheckAlign")));
			this.m_childrenCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_childrenCheckBox.Dock")));
			this.m_childrenCheckBox.Enabled = ((bool)(resources.GetObject("m_childrenCheckBox.Enabled")));
			this.m_childrenCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_childrenCheckBox.FlatStyle")));
			this.m_childrenCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_childrenCheckBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_childrenCheckBox, resources.GetString("m_childrenCheckBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_childrenCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_childrenCheckBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_childrenCheckBox, resources.GetString("m_childrenCheckBox.HelpString"));
			this.m_childrenCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_childrenCheckBox.Image")));
			this.m_childrenCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_childrenCheckBox.ImageAlign")));
			this.m_childrenCheckBox.ImageIndex = ((int)(resources.GetObject("m_childrenCheckBox.ImageIndex")));
			this.m_childrenCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_childrenCheckBox.ImeMode")));
			this.m_childrenCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_childrenCheckBox.Location")));
			this.m_childrenCheckBox.Name = "m_childrenCheckBox";
			this.m_childrenCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_childrenCheckBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_childrenCheckBox, ((bool)(resources.GetObject("m_childrenCheckBox.ShowHelp"))));
			this.m_childrenCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_childrenCheckBox.Size")));
			this.m_childrenCheckBox.TabIndex = ((int)(resources.GetObject("m_childrenCheckBox.TabIndex")));
			this.m_childrenCheckBox.Text = ResourceUtil.GetString("OptionSettingsDlg_IncludeChildren");
			this.m_childrenCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_childrenCheckBox.TextAlign")));
			this.m_childrenCheckBox.Visible = ((bool)(resources.GetObject("m_childrenCheckBox.Visible")));
			// 
			// m_DWFGroupBox
			// 
			this.m_DWFGroupBox.AccessibleDescription = resources.GetString("m_DWFGroupBox.AccessibleDescription");
			this.m_DWFGroupBox.AccessibleName = resources.GetString("m_DWFGroupBox.AccessibleName");
			this.m_DWFGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_DWFGroupBox.Anchor")));
			this.m_DWFGroupBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_DWFGroupBox.BackgroundImage")));
			this.m_DWFGroupBox.Controls.Add(this.m_applyCheckBox);
			this.m_DWFGroupBox.Controls.Add(this.m_createCheckBox);
			this.m_DWFGroupBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_DWFGroupBox.Dock")));
			this.m_DWFGroupBox.Enabled = ((bool)(resources.GetObject("m_DWFGroupBox.Enabled")));
			this.m_DWFGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_DWFGroupBox.Font = ((System.Drawing.Font)(resources.GetObject("m_DWFGroupBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_DWFGroupBox, resources.GetString("m_DWFGroupBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_DWFGroupBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_DWFGroupBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_DWFGroupBox, resources.GetString("m_DWFGroupBox.HelpString"));
			this.m_DWFGroupBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_DWFGroupBox.ImeMode")));
			this.m_DWFGroupBox.Location = ((System.Drawing.Point)(resources.GetObject("m_DWFGroupBox.Location")));
			this.m_DWFGroupBox.Name = "m_DWFGroupBox";
			this.m_DWFGroupBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_DWFGroupBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_DWFGroupBox, ((bool)(resources.GetObject("m_DWFGroupBox.ShowHelp"))));
			this.m_DWFGroupBox.Size = ((System.Drawing.Size)(resources.GetObject("m_DWFGroupBox.Size")));
			this.m_DWFGroupBox.TabIndex = ((int)(resources.GetObject("m_DWFGroupBox.TabIndex")));
			this.m_DWFGroupBox.TabStop = false;
			this.m_DWFGroupBox.Text = ResourceUtil.GetString("OptionSettingsDlg_DWFOptions");
			this.m_DWFGroupBox.Visible = ((bool)(resources.GetObject("m_DWFGroupBox.Visible")));
			// 
			// m_applyCheckBox
			// 
			this.m_applyCheckBox.AccessibleDescription = resources.GetString("m_applyCheckBox.AccessibleDescription");
			this.m_applyCheckBox.AccessibleName = resources.GetString("m_applyCheckBox.AccessibleName");
			this.m_applyCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_applyCheckBox.Anchor")));
			this.m_applyCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_applyCheckBox.Appearance")));
			this.m_applyCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_applyCheckBox.BackgroundImage")));
			this.m_applyCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_applyCheckBox.CheckAlign")));
			this.m_applyCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_applyCheckBox.Dock")));
			this.m_applyCheckBox.Enabled = ((bool)(resources.GetObject("m_applyCheckBox.Enabled")));
			this.m_applyCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_applyCheckBox.FlatStyle")));
			this.m_applyCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_applyCheckBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_applyCheckBox, resources.GetString("m_applyCheckBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_applyCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_applyCheckBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_applyCheckBox, resources.GetString("m_applyCheckBox.HelpString"));
			this.m_applyCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_applyCheckBox.Image")));
			this.m_applyCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_applyCheckBox.ImageAlign")));
			this.m_applyCheckBox.ImageIndex = ((int)(resources.GetObject("m_applyCheckBox.ImageIndex")));
			this.m_applyCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_applyCheckBox.ImeMode")));
			this.m_applyCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_applyCheckBox.Location")));
			this.m_applyCheckBox.Name = "m_applyCheckBox";
			this.m_applyCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_applyCheckBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_applyCheckBox, ((bool)(resources.GetObject("m_applyCheckBox.ShowHelp"))));
			this.m_applyCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_applyCheckBox.Size")));
			this.m_applyCheckBox.TabIndex = ((int)(resources.GetObject("m_applyCheckBox.TabIndex")));
			this.m_applyCheckBox.Text = ResourceUtil.GetString("OptionSettingsDlg_ApplyToAll");
			this.m_applyCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_applyCheckBox.TextAlign")));
			this.m_applyCheckBox.Visible = ((bool)(resources.GetObject("m_applyCheckBox.Visible")));
			// 
			// m_createCheckBox
			// 
			this.m_createCheckBox.AccessibleDescription = resources.GetString("m_createCheckBox.AccessibleDescription");
			this.m_createCheckBox.AccessibleName = resources.GetString("m_createCheckBox.AccessibleName");
			this.m_createCheckBox.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("m_createCheckBox.Anchor")));
			this.m_createCheckBox.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("m_createCheckBox.Appearance")));
			this.m_createCheckBox.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("m_createCheckBox.BackgroundImage")));
			this.m_createCheckBox.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_createCheckBox.CheckAlign")));
			this.m_createCheckBox.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("m_createCheckBox.Dock")));
			this.m_createCheckBox.Enabled = ((bool)(resources.GetObject("m_createCheckBox.Enabled")));
			this.m_createCheckBox.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("m_createCheckBox.FlatStyle")));
			this.m_createCheckBox.Font = ((System.Drawing.Font)(resources.GetObject("m_createCheckBox.Font")));
			this.m_helpProvider.SetHelpKeyword(this.m_createCheckBox, resources.GetString("m_createCheckBox.HelpKeyword"));
			this.m_helpProvider.SetHelpNavigator(this.m_createCheckBox, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("m_createCheckBox.HelpNavigator"))));
			this.m_helpProvider.SetHelpString(this.m_createCheckBox, resources.GetString("m_createCheckBox.HelpString"));
			this.m_createCheckBox.Image = ((System.Drawing.Image)(resources.GetObject("m_createCheckBox.Image")));
			this.m_createCheckBox.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_createCheckBox.ImageAlign")));
			this.m_createCheckBox.ImageIndex = ((int)(resources.GetObject("m_createCheckBox.ImageIndex")));
			this.m_createCheckBox.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("m_createCheckBox.ImeMode")));
			this.m_createCheckBox.Location = ((System.Drawing.Point)(resources.GetObject("m_createCheckBox.Location")));
			this.m_createCheckBox.Name = "m_createCheckBox";
			this.m_createCheckBox.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("m_createCheckBox.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this.m_createCheckBox, ((bool)(resources.GetObject("m_createCheckBox.ShowHelp"))));
			this.m_createCheckBox.Size = ((System.Drawing.Size)(resources.GetObject("m_createCheckBox.Size")));
			this.m_createCheckBox.TabIndex = ((int)(resources.GetObject("m_createCheckBox.TabIndex")));
			this.m_createCheckBox.Text = ResourceUtil.GetString("OptionSettingsDlg_CreateDWF");
			this.m_createCheckBox.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("m_createCheckBox.TextAlign")));
			this.m_createCheckBox.Visible = ((bool)(resources.GetObject("m_createCheckBox.Visible")));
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
			this.m_okBtn.Text = ResourceUtil.GetString("OptionSettingsDlg_OK");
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
			this.m_cancelBtn.Text = ResourceUtil.GetString("OptionSettingsDlg_Cancel");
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
			// m_helpProvider
			// 
			this.m_helpProvider.HelpNamespace = resources.GetString("m_helpProvider.HelpNamespace");
			// 
			// OptionSettingsDlg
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
			this.Controls.Add(this.m_helpBtn);
			this.Controls.Add(this.m_cancelBtn);
			this.Controls.Add(this.m_okBtn);
			this.Controls.Add(this.m_DWFGroupBox);
			this.Controls.Add(this.m_relationshipsGroupBox);
			this.Controls.Add(this.m_workingFolderGroupBox);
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
			this.Name = "OptionSettingsDlg";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.m_helpProvider.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.ShowInTaskbar = false;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = ResourceUtil.GetString("OptionSettingsDlgTitle_CheckIn");
			this.Load += new System.EventHandler(this.OptionSettingsDlg_Load);
			this.m_workingFolderGroupBox.ResumeLayout(false);
			this.m_relationshipsGroupBox.ResumeLayout(false);
			this.m_DWFGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Passes straight through to m_helpProvider; Load copies it from OptionHelpProvider.
		/// </summary>
		[Category("Help"),Description("Get or set the Help providers filename associated with this control.")]
		public string HelpNamespace
		{
			get{return m_helpProvider.HelpNamespace;}
			set{m_helpProvider.HelpNamespace = value;}
		}

		[ Category("Help"),Description("Get or set the Help provider Navigation Type for this control.") ]
		public HelpNavigator HelpType
		{
			// Reads and writes the navigator the provider holds for this form itself, not for its
			// child controls.
			get{return m_helpProvider.GetHelpNavigator(this);}
			set{m_helpProvider.SetHelpNavigator(this, value);}
		}

		[ Category("Help"),Description("Get or set the Help provider Keyword to retrieve help for this control.") ]
		public string HelpKeyword
		{
			get{return m_helpProvider.GetHelpKeyword(this);}
			set{m_helpProvider.SetHelpKeyword(this, value);}
		}

		public void ShowHelp()
		{
			// A null or empty keyword opens the help file with no topic; otherwise the keyword
			// chosen by InitializeItems selects the topic.
			if ((HelpKeyword != null) && (HelpKeyword != string.Empty))
			{
				Help.ShowHelp(this, HelpNamespace, HelpKeyword);
			}
			else
			{
				Help.ShowHelp(this, HelpNamespace);
			}
		}
		
		#region Event Handlers for UI
		private void m_okBtn_Click(object sender, System.EventArgs e)
		{
			// Settings are written before the result is set, so a caller that sees OK can read the
			// updated static values.
			SaveOptionSettings();
			DialogResult = DialogResult.OK;
			Close();
		}

		private void m_cancelBtn_Click(object sender, System.EventArgs e)
		{
			// Nothing is written, so every setting keeps the value it had when the form loaded.
			DialogResult = DialogResult.Cancel;
			Close();		
		}

		private void m_helpBtn_Click(object sender, System.EventArgs e)
		{
			// Calls the same ShowHelp as the help request handler, so the button and a help
			// request open the same topic.
			ShowHelp();
		}

		private void m_parentsCheckBox_CheckedChanged(object sender, System.EventArgs e)
		{
			// Unchecking parents only disables the direct-parents box; its checked state remains
			// and is saved.
			m_directParentsCheckBox.Enabled = m_parentsCheckBox.Checked;
		}

		private void OptionSettingsDlg_HelpRequested(object sender, HelpEventArgs helpArgs)
		{
			ShowHelp();
			// Marking the request handled stops it from being passed on for further help
			// processing.
			helpArgs.Handled = true;
		}

		#endregion

		/// <summary>
		/// Each case writes back the settings its InitializeItems case loaded, except check-in,
		/// which also writes DirectParentsOnly even if it was not loaded. For example, with parents
		/// unchecked at load, the direct-parents box keeps its designer state, and that state is
		/// stored on OK.
		/// </summary>
		private void SaveOptionSettings()
		{
			switch(m_dlgType)
			{
				case OptionSettingDlgType.CheckInDlg:
					SuppressCheckInDialog.KeepCheckedOutSetting = m_keepCheckBox.Checked;	
					SuppressCheckInDialog.IncludeChildren       = m_childrenCheckBox.Checked;
					SuppressCheckInDialog.IncludeParents        = m_parentsCheckBox.Checked;
					SuppressCheckInDialog.CreateDWFAttachment   = m_createCheckBox.Checked;
					SuppressCheckInDialog.ApplyToAllFiles       = m_applyCheckBox.Checked;
					SuppressCheckInDialog.DirectParentsOnly     = m_directParentsCheckBox.Checked;
					break;

				case OptionSettingDlgType.CheckInDlgOnFileClose:
					SuppressCheckInDialogOnFileClose.KeepCheckedOutSetting = m_keepCheckBox.Checked;
					// Only this case writes DeleteWorkingCopy, matching the one case where the
					// delete box is shown.
					SuppressCheckInDialogOnFileClose.DeleteWorkingCopy     = m_deleteCheckBox.Checked;
					SuppressCheckInDialogOnFileClose.IncludeChildren       = m_childrenCheckBox.Checked;
					SuppressCheckInDialogOnFileClose.IncludeParents        = m_parentsCheckBox.Checked;
					SuppressCheckInDialogOnFileClose.CreateDWFAttachment   = m_createCheckBox.Checked;
					SuppressCheckInDialogOnFileClose.ApplyToAllFiles       = m_applyCheckBox.Checked;
					SuppressCheckInDialogOnFileClose.DirectParentsOnly     = m_directParentsCheckBox.Checked;
					break;

				case OptionSettingDlgType.CheckOutDlg:
					// The keep checkbox was relabelled for check-out, so its state is stored as
					// GetLatestVersion.
					SuppressCheckOutDialog.GetLatestVersion = m_keepCheckBox.Checked;	
					SuppressCheckOutDialog.IncludeChildren  = m_childrenCheckBox.Checked;
					SuppressCheckOutDialog.IncludeParents   = m_parentsCheckBox.Checked;
					SuppressCheckOutDialog.DirectParentsOnly = m_directParentsCheckBox.Checked;
					break;

				case OptionSettingDlgType.CheckOutDlgOnFileOpen:
					SuppressCheckOutDialogOnFileOpen.GetLatestVersion = m_keepCheckBox.Checked;	
					SuppressCheckOutDialogOnFileOpen.IncludeChildren  = m_childrenCheckBox.Checked;
					SuppressCheckOutDialogOnFileOpen.IncludeParents   = m_parentsCheckBox.Checked;
					SuppressCheckOutDialogOnFileOpen.DirectParentsOnly = m_directParentsCheckBox.Checked;
					break;

				case OptionSettingDlgType.UndoCheckOutDlg:
					// For undo check-out the same checkbox means ReplaceWorkingCopy, matching its
					// relabel at load.
					SuppressUndoCheckOutDialog.ReplaceWorkingCopy   = m_keepCheckBox.Checked;	
					SuppressUndoCheckOutDialog.IncludeChildren      = m_childrenCheckBox.Checked;
					SuppressUndoCheckOutDialog.IncludeParents       = m_parentsCheckBox.Checked;
					SuppressUndoCheckOutDialog.DirectParentsOnly    = m_directParentsCheckBox.Checked;
					break;
			}
		}
	}
}
