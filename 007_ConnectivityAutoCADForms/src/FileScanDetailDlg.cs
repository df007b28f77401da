/*
 * Dialog that lists file scan details in an embedded ViewDetail with Yes and No buttons, prepared
 * for check-in details and the check-in folder help topic, and passes the view's selected index
 * and change event through to callers.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Connectivity.AutoCAD.Forms
{
	/// <summary>
	/// Show file scan warnings in detail view.
	/// </summary>
	public class FileScanDetailDlg : Connectivity.Common.CommonDialog
	{		
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnYes;
		private System.Windows.Forms.Button btnNo;

		private ViewDetail FileScanDetails;
        private static string CheckInFolderTopic = "DLG_HELP_VAULT_CHECKIN_FOLDER";

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public FileScanDetailDlg()
		{
			// Required for Windows Form Designer support
			InitializeComponent();

			// Must follow InitializeComponent, which creates FileScanDetails.
			this.FileScanDetails.InitCheckinDetails();

            // Yields "DLG_HELP_VAULT_CHECKIN_FOLDER.htm".
            HelpKeyword = CheckInFolderTopic + ".htm";

		}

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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FileScanDetailDlg));
			this.btnYes = new System.Windows.Forms.Button();
			this.btnNo = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.FileScanDetails = new Connectivity.AutoCAD.Forms.ViewDetail();
			this.SuspendLayout();
			// 
			// btnYes
			// 
			resources.ApplyResources(this.btnYes, "btnYes");
			this.btnYes.Name = "btnYes";
			this.m_helpProviderDialog.SetShowHelp(this.btnYes, ((bool)(resources.GetObject("btnYes.ShowHelp"))));
			this.btnYes.Click += new System.EventHandler(this.btnYes_Click);
			// 
			// btnNo
			// 
			resources.ApplyResources(this.btnNo, "btnNo");
			this.btnNo.Name = "btnNo";
			this.m_helpProviderDialog.SetShowHelp(this.btnNo, ((bool)(resources.GetObject("btnNo.ShowHelp"))));
			this.btnNo.Click += new System.EventHandler(this.btnNo_Click);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.m_helpProviderDialog.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			// 
			// FileScanDetails
			// 
			resources.ApplyResources(this.FileScanDetails, "FileScanDetails");
			this.FileScanDetails.Name = "FileScanDetails";
			this.m_helpProviderDialog.SetShowHelp(this.FileScanDetails, ((bool)(resources.GetObject("FileScanDetails.ShowHelp"))));
			// 
			// FileScanDetailDlg
			// 
			this.AcceptButton = this.btnYes;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.btnNo;
			this.Controls.Add(this.label1);
			this.Controls.Add(this.btnNo);
			this.Controls.Add(this.btnYes);
			this.Controls.Add(this.FileScanDetails);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
			this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "FileScanDetailDlg";
			this.PersistLocation = true;
			this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.ResumeLayout(false);

		}
		#endregion

		public void AppendMessageText(string txtMessage)
		{
			this.FileScanDetails.AppendMessageText(txtMessage);
		}

		private void btnYes_Click(object sender, System.EventArgs e)
		{
			// After Close the result is set to OK; No sets Cancel the same way, and Enter and
			// Escape reach these buttons through AcceptButton and CancelButton.
			this.Close();
			this.DialogResult = DialogResult.OK;
		}

		private void btnNo_Click(object sender, System.EventArgs e)
		{
			this.Close();
			this.DialogResult = DialogResult.Cancel;
		}

		public int FileScanDetailSelectedIndex
		{
			get { return this.FileScanDetails.DetailSelectedIndex; }
		}

		/// <summary>
		/// Handlers attach straight to the embedded view's DetailIndexChanged, so the view, not
		/// this dialog, raises them.
		/// </summary>
		public event System.EventHandler FileScanDetailIndexChanged 
		{
			add { this.FileScanDetails.DetailIndexChanged += value; }
			remove {this.FileScanDetails.DetailIndexChanged -= value; } 
		}

	}
}
