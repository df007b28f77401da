/*
 * A dialog that shows the server, vault and user of the current EdmSecurity sign-in and lets the
 * user test that connection. On load it fills the fields from the stored login preferences, or
 * marks them as not logged in. Several labels serve as text sources: their resource text is copied
 * into other controls. Clicking the link disables OK, shows the checking text and starts a timer.
 * On its first tick the timer stops itself, performs a blocking sign-in and reports the result.
 */
using System;
namespace Connectivity.InventorAddin.EdmAddin
{
	/// <summary>
	/// Summary description for StatusDialog.
	/// </summary>
    public class StatusDialog : Connectivity.Common.CommonDialog
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label serverNameLabel;
		private System.Windows.Forms.Label userLogonNameLabel;
		private System.Windows.Forms.Label vaultNameLabel;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button okButton;
		private System.Windows.Forms.Label notLoggedInLabel;
   		private System.Windows.Forms.Label userLogonNameTextLabel;
		private System.Windows.Forms.Label connectedStatusLabel;
		private System.Windows.Forms.Label notConnectedStatusLabel;
		private System.Windows.Forms.Label contactYourSysAdminLabel;
		private System.Windows.Forms.ImageList m_imageList;
		private System.Windows.Forms.Label anonymousUserLabel;
		private System.Windows.Forms.Label iconLabel;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.LinkLabel checkConnectionLinkLabel;
		private System.Windows.Forms.Label vaultNameTextLabel;
		private System.Windows.Forms.Label checkingConnectionLabel;
		private System.Windows.Forms.Timer checkConnectionTimer;
		private System.Windows.Forms.ToolTip m_toolTip;
		private System.ComponentModel.IContainer components;

        public StatusDialog()
        {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Makes the entire resource-supplied text clickable.
			checkConnectionLinkLabel.LinkArea = new System.Windows.Forms.LinkArea(0, checkConnectionLinkLabel.Text.Length);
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
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StatusDialog));
			this.label1 = new System.Windows.Forms.Label();
			this.vaultNameTextLabel = new System.Windows.Forms.Label();
			this.userLogonNameTextLabel = new System.Windows.Forms.Label();
			this.serverNameLabel = new System.Windows.Forms.Label();
			this.userLogonNameLabel = new System.Windows.Forms.Label();
			this.vaultNameLabel = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.label3 = new System.Windows.Forms.Label();
			this.checkConnectionLinkLabel = new System.Windows.Forms.LinkLabel();
			this.notConnectedStatusLabel = new System.Windows.Forms.Label();
			this.connectedStatusLabel = new System.Windows.Forms.Label();
			this.iconLabel = new System.Windows.Forms.Label();
			this.m_imageList = new System.Windows.Forms.ImageList(this.components);
			this.okButton = new System.Windows.Forms.Button();
			this.notLoggedInLabel = new System.Windows.Forms.Label();
			this.contactYourSysAdminLabel = new System.Windows.Forms.Label();
			this.anonymousUserLabel = new System.Windows.Forms.Label();
			this.checkingConnectionLabel = new System.Windows.Forms.Label();
			this.checkConnectionTimer = new System.Windows.Forms.Timer(this.components);
			this.m_toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.m_helpProviderDialog.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			// 
			// vaultNameTextLabel
			// 
			resources.ApplyResources(this.vaultNameTextLabel, "vaultNameTextLabel");
			this.vaultNameTextLabel.Name = "vaultNameTextLabel";
			this.m_helpProviderDialog.SetShowHelp(this.vaultNameTextLabel, ((bool)(resources.GetObject("vaultNameTextLabel.ShowHelp"))));
			// 
			// userLogonNameTextLabel
			// 
			resources.ApplyResources(this.userLogonNameTextLabel, "userLogonNameTextLabel");
			this.userLogonNameTextLabel.Name = "userLogonNameTextLabel";
			this.m_helpProviderDialog.SetShowHelp(this.userLogonNameTextLabel, ((bool)(resources.GetObject("userLogonNameTextLabel.ShowHelp"))));
			// 
			// serverNameLabel
			// 
			this.serverNameLabel.AutoEllipsis = true;
			resources.ApplyResources(this.serverNameLabel, "serverNameLabel");
			this.serverNameLabel.Name = "serverNameLabel";
			this.m_helpProviderDialog.SetShowHelp(this.serverNameLabel, ((bool)(resources.GetObject("serverNameLabel.ShowHelp"))));
			// 
			// userLogonNameLabel
			// 
			this.userLogonNameLabel.AutoEllipsis = true;
			resources.ApplyResources(this.userLogonNameLabel, "userLogonNameLabel");
			this.userLogonNameLabel.Name = "userLogonNameLabel";
			this.m_helpProviderDialog.SetShowHelp(this.userLogonNameLabel, ((bool)(resources.GetObject("userLogonNameLabel.ShowHelp"))));
			// 
			// vaultNameLabel
			// 
			this.vaultNameLabel.AutoEllipsis = true;
			resources.ApplyResources(this.vaultNameLabel, "vaultNameLabel");
			this.vaultNameLabel.Name = "vaultNameLabel";
			this.m_helpProviderDialog.SetShowHelp(this.vaultNameLabel, ((bool)(resources.GetObject("vaultNameLabel.ShowHelp"))));
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.label3);
			this.panel1.Controls.Add(this.checkConnectionLinkLabel);
			this.panel1.Controls.Add(this.serverNameLabel);
			this.panel1.Controls.Add(this.label1);
			this.panel1.Controls.Add(this.vaultNameLabel);
			this.panel1.Controls.Add(this.userLogonNameTextLabel);
			this.panel1.Controls.Add(this.userLogonNameLabel);
			this.panel1.Controls.Add(this.vaultNameTextLabel);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			this.m_helpProviderDialog.SetShowHelp(this.panel1, ((bool)(resources.GetObject("panel1.ShowHelp"))));
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.m_helpProviderDialog.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// checkConnectionLinkLabel
			// 
			this.checkConnectionLinkLabel.AutoEllipsis = true;
			resources.ApplyResources(this.checkConnectionLinkLabel, "checkConnectionLinkLabel");
			this.checkConnectionLinkLabel.Name = "checkConnectionLinkLabel";
			this.m_helpProviderDialog.SetShowHelp(this.checkConnectionLinkLabel, ((bool)(resources.GetObject("checkConnectionLinkLabel.ShowHelp"))));
			this.checkConnectionLinkLabel.TabStop = true;
			this.checkConnectionLinkLabel.UseCompatibleTextRendering = true;
			this.checkConnectionLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.checkConnectionLinkLabel_LinkClicked);
			// 
			// notConnectedStatusLabel
			// 
			resources.ApplyResources(this.notConnectedStatusLabel, "notConnectedStatusLabel");
			this.notConnectedStatusLabel.Name = "notConnectedStatusLabel";
			this.m_helpProviderDialog.SetShowHelp(this.notConnectedStatusLabel, ((bool)(resources.GetObject("notConnectedStatusLabel.ShowHelp"))));
			// 
			// connectedStatusLabel
			// 
			resources.ApplyResources(this.connectedStatusLabel, "connectedStatusLabel");
			this.connectedStatusLabel.Name = "connectedStatusLabel";
			this.m_helpProviderDialog.SetShowHelp(this.connectedStatusLabel, ((bool)(resources.GetObject("connectedStatusLabel.ShowHelp"))));
			// 
			// iconLabel
			// 
			resources.ApplyResources(this.iconLabel, "iconLabel");
			this.iconLabel.ImageList = this.m_imageList;
			this.iconLabel.Name = "iconLabel";
			this.m_helpProviderDialog.SetShowHelp(this.iconLabel, ((bool)(resources.GetObject("iconLabel.ShowHelp"))));
			// 
			// m_imageList
			// 
			this.m_imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("m_imageList.ImageStream")));
			this.m_imageList.TransparentColor = System.Drawing.Color.Transparent;
			this.m_imageList.Images.SetKeyName(0, "");
			this.m_imageList.Images.SetKeyName(1, "");
			// 
			// okButton
			// 
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.okButton, "okButton");
			this.okButton.Name = "okButton";
			this.m_helpProviderDialog.SetShowHelp(this.okButton, ((bool)(resources.GetObject("okButton.ShowHelp"))));
			// 
			// notLoggedInLabel
			// 
			resources.ApplyResources(this.notLoggedInLabel, "notLoggedInLabel");
			this.notLoggedInLabel.Name = "notLoggedInLabel";
			this.m_helpProviderDialog.SetShowHelp(this.notLoggedInLabel, ((bool)(resources.GetObject("notLoggedInLabel.ShowHelp"))));
			// 
			// contactYourSysAdminLabel
			// 
			resources.ApplyResources(this.contactYourSysAdminLabel, "contactYourSysAdminLabel");
			this.contactYourSysAdminLabel.Name = "contactYourSysAdminLabel";
			this.m_helpProviderDialog.SetShowHelp(this.contactYourSysAdminLabel, ((bool)(resources.GetObject("contactYourSysAdminLabel.ShowHelp"))));
			// 
			// anonymousUserLabel
			// 
			resources.ApplyResources(this.anonymousUserLabel, "anonymousUserLabel");
			this.anonymousUserLabel.Name = "anonymousUserLabel";
			this.m_helpProviderDialog.SetShowHelp(this.anonymousUserLabel, ((bool)(resources.GetObject("anonymousUserLabel.ShowHelp"))));
			// 
			// checkingConnectionLabel
			// 
			resources.ApplyResources(this.checkingConnectionLabel, "checkingConnectionLabel");
			this.checkingConnectionLabel.Name = "checkingConnectionLabel";
			this.m_helpProviderDialog.SetShowHelp(this.checkingConnectionLabel, ((bool)(resources.GetObject("checkingConnectionLabel.ShowHelp"))));
			// 
			// checkConnectionTimer
			// 
			this.checkConnectionTimer.Tick += new System.EventHandler(this.checkConnectionTimer_Tick);
			// 
			// StatusDialog
			// 
			this.AcceptButton = this.okButton;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.okButton;
			this.Controls.Add(this.checkingConnectionLabel);
			this.Controls.Add(this.anonymousUserLabel);
			this.Controls.Add(this.contactYourSysAdminLabel);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.iconLabel);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.notLoggedInLabel);
			this.Controls.Add(this.notConnectedStatusLabel);
			this.Controls.Add(this.connectedStatusLabel);
			this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "StatusDialog";
			this.PersistLocation = true;
			this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Load += new System.EventHandler(this.StatusDialog_Load);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion


		private void StatusDialog_Load(object sender, System.EventArgs e)
		{			
			// For an anonymous sign-in, the vault and user fields are grayed and the user field
			// shows anonymousUserLabel's text in italics.
			if(EdmSecurity.Instance.IsSignedIn() == true) // we are logged in...pre-populate the fields
			{
				Connectivity.Common.Vault.LoginPreferences loginPrefs;
				EdmLoginPreferences edmLoginPrefs = EdmSecurity.Instance.GetEdmLoginPreferences(out loginPrefs);

				serverNameLabel.Text = edmLoginPrefs.Server;				
				vaultNameLabel.Text = edmLoginPrefs.VaultName;
				if(edmLoginPrefs.Anonymous == true)
				{
					vaultNameTextLabel.Enabled = vaultNameLabel.Enabled = false; // gray out vault stuff
					userLogonNameTextLabel.Enabled = userLogonNameLabel.Enabled = false;
					userLogonNameLabel.Font = new System.Drawing.Font(userLogonNameLabel.Font, userLogonNameLabel.Font.Style | System.Drawing.FontStyle.Italic);
					userLogonNameLabel.Text = anonymousUserLabel.Text;
				}
				else
				{
					userLogonNameLabel.Text = edmLoginPrefs.UserName;														
				}
			}
			else
			{
				//they are not logged in...gray some things out and indicate that they are not logging.
				checkConnectionLinkLabel.Enabled = false;
				// When not signed in, all three fields show notLoggedInLabel's text in italics,
				// and the link is disabled so no check can start.
				serverNameLabel.Font = new System.Drawing.Font(serverNameLabel.Font, serverNameLabel.Font.Style | System.Drawing.FontStyle.Italic);
				userLogonNameLabel.Font = new System.Drawing.Font(userLogonNameLabel.Font, userLogonNameLabel.Font.Style | System.Drawing.FontStyle.Italic);
				vaultNameLabel.Font = new System.Drawing.Font(vaultNameLabel.Font, vaultNameLabel.Font.Style | System.Drawing.FontStyle.Italic);
				serverNameLabel.Text = userLogonNameLabel.Text = vaultNameLabel.Text = notLoggedInLabel.Text;
			}

			// Tooltips are set after the texts so the full value can still be seen when
			// AutoEllipsis truncates a field.
			m_toolTip.SetToolTip(this.serverNameLabel,		serverNameLabel.Text);
			m_toolTip.SetToolTip(this.userLogonNameLabel,	userLogonNameLabel.Text);
			m_toolTip.SetToolTip(this.vaultNameLabel,		vaultNameLabel.Text);
			m_toolTip.SetToolTip(this.checkConnectionLinkLabel, checkConnectionLinkLabel.Text);
		}

		private static bool isConnectedCheck()
		{
			// Returns false without contacting the server when there is no current sign-in.
			if(EdmSecurity.Instance.IsSignedIn() == false) return false;

			Connectivity.Common.Vault.LoginPreferences loginPrefs;
			EdmLoginPreferences edmLoginPrefs = EdmSecurity.Instance.GetEdmLoginPreferences(out loginPrefs);

			string unencryptedPassword = String.Empty;
			if(edmLoginPrefs.Password != null && edmLoginPrefs.Password.Length > 0)  // because we encrypt the empty password...
			{
				unencryptedPassword = Connectivity.Common.Security.Decrypt(edmLoginPrefs.Password);
			}

			// Each check builds a new connection from the stored preferences and attempts a full
			// sign-in. Exceptions from SignIn are not caught here.
			Connectivity.Common.Vault.VaultConnection vaultConnection = new Connectivity.Common.Vault.VaultConnection(loginPrefs);
			if(edmLoginPrefs.Anonymous == true)
				vaultConnection.AllowAnonymousLogin = true;

			bool connected = vaultConnection.SignIn(
					edmLoginPrefs.UserName, unencryptedPassword, 
					edmLoginPrefs.VaultName, edmLoginPrefs.Server, edmLoginPrefs.Anonymous);

			return connected;
		}	
		
		/// <summary>
		/// Only the failure case changes the icon to image 0 and shows the contact-administrator
		/// label. Both cases re-enable OK and replace the wait cursor set by the timer tick with
		/// the form's own cursor.
		/// </summary>
		private void updateConnectionStatus(bool connected)
		{
			if(connected == true)
			{
				checkConnectionLinkLabel.Text = connectedStatusLabel.Text;
			}
			else
			{
				iconLabel.ImageIndex = 0;
				checkConnectionLinkLabel.Text = notConnectedStatusLabel.Text;
				contactYourSysAdminLabel.Visible = true;					
			}	
			okButton.Enabled = true;
			System.Windows.Forms.Cursor.Current = this.Cursor;
		}

		private void checkConnectionLinkLabel_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			checkConnectionLinkLabel.Font = new System.Drawing.Font(checkConnectionLinkLabel.Font, checkConnectionLinkLabel.Font.Style | System.Drawing.FontStyle.Bold);
			// Focus leaves the link before it goes (Mono's link label still looks up its focused link).
			okButton.Focus();
			// An empty link area makes the text non-clickable, so a second check cannot be started
			// while one is pending. Nothing in this class restores the area afterwards.
			checkConnectionLinkLabel.LinkArea = new System.Windows.Forms.LinkArea(0,0);
			checkConnectionLinkLabel.Text = checkingConnectionLabel.Text;
			okButton.Enabled = false;
			checkConnectionTimer.Start();			
		}

		private void checkConnectionTimer_Tick(object sender, System.EventArgs e)
		{
			// Stopping on the first tick makes the timer one-shot. Because the check starts only
			// after control has returned to the message loop, the checking text can be painted
			// before the sign-in blocks the UI thread.
			checkConnectionTimer.Stop();
			checkConnectionTimer.Enabled = false;
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            bool isConnected = isConnectedCheck();
			updateConnectionStatus(isConnected);
		}
	}
}
