//********************************************************************************************
//
//  $Workfile: TemplatesControl.cs $
//  $Revision: 95 $
//  $Date: 10/12/06 1:15p $
//
//  DESCRIPTION
//  Contains implementation of the TemplatesControl Class
//********************************************************************************************
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Web.Services.Protocols;
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.Component.Admin
{
	/// <summary>
	/// The Templates Control that allows users to configure
	/// the search and extraction templates
	/// </summary>
	public class TemplatesControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.PictureBox m_pictureBox;
		private System.Windows.Forms.Label m_label;
		private System.Windows.Forms.Button m_reportsButton;
		private System.Windows.Forms.Button m_extractionButton;
		private HeaderLabelControl m_headerLabelControl;
		/// <summary>
		/// These hold the last folder read or chosen, and they persist between clicks for the life
		/// of the control.
		/// </summary>
		private Connectivity.Services.Document.Folder m_reportFolder = null;
		private Connectivity.Services.Document.Folder m_extractionFolder = null;

		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Constructor.
		/// </summary>
		public TemplatesControl()
		{
			// This call is required by the Windows.Forms Designer
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TemplatesControl));
			this.m_pictureBox = new System.Windows.Forms.PictureBox();
			this.m_label = new System.Windows.Forms.Label();
			this.m_reportsButton = new System.Windows.Forms.Button();
			this.m_headerLabelControl = new Connectivity.Common.HeaderLabelControl();
			this.m_extractionButton = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.m_pictureBox)).BeginInit();
			this.SuspendLayout();
			// 
			// m_pictureBox
			// 
			resources.ApplyResources(this.m_pictureBox, "m_pictureBox");
			this.m_pictureBox.Name = "m_pictureBox";
			this.m_pictureBox.TabStop = false;
			// 
			// m_label
			// 
			resources.ApplyResources(this.m_label, "m_label");
			this.m_label.Name = "m_label";
			// 
			// m_reportsButton
			// 
			resources.ApplyResources(this.m_reportsButton, "m_reportsButton");
			this.m_reportsButton.Name = "m_reportsButton";
			this.m_reportsButton.Click += new System.EventHandler(this.m_reportsButton_Click);
			// 
			// m_headerLabelControl
			// 
			resources.ApplyResources(this.m_headerLabelControl, "m_headerLabelControl");
			this.m_headerLabelControl.Name = "m_headerLabelControl";
			this.m_headerLabelControl.TabStop = false;
			// 
			// m_extractionButton
			// 
			resources.ApplyResources(this.m_extractionButton, "m_extractionButton");
			this.m_extractionButton.Name = "m_extractionButton";
			this.m_extractionButton.Click += new System.EventHandler(this.m_extractionButton_Click);
			// 
			// TemplatesControl
			// 
			this.Controls.Add(this.m_extractionButton);
			this.Controls.Add(this.m_headerLabelControl);
			this.Controls.Add(this.m_reportsButton);
			this.Controls.Add(this.m_label);
			this.Controls.Add(this.m_pictureBox);
			this.Name = "TemplatesControl";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.m_pictureBox)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	
		/// <summary>
		/// Event handler for report button click.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void m_reportsButton_Click(object sender, System.EventArgs e)
		{
			// A SoapException with error code "1000" is tolerated and leaves m_reportFolder as it
			// was (null on the first click). Any other code is rethrown to the caller.
			try
			{
				m_reportFolder = Reporting.GetReportTemplateFolder();
			}
			catch (SoapException soapEx)
			{
				string templateFolderPath = Connectivity.Explorer.Document.Utilities.GetExceptionErrorCode(soapEx);

				if (templateFolderPath != "1000")
					throw soapEx;
			}

			// With no known folder, the dialog opens at the root only. Otherwise it is preset to
			// the current folder's path and the default description.
			SelectFolderDialog dialog;

			// check to see if the template folder has been defined
			if (m_reportFolder == null)
				dialog = new SelectFolderDialog(Folders.GetRootFolder());
			else	// folder has been defined so pass the path and the description
				dialog = new SelectFolderDialog(Folders.GetRootFolder(), m_reportFolder.FullName, CompUtilities.ResourceUtil.GetString("defaultReportTemplatesFolderName"));

			// New-folder creation is enabled, which is why the navigation tree may need refreshing
			// below.
			dialog.EnableNewFolder();

			// open the dialog and set the folder if they hit the ok button
			if (dialog.ShowDialog() == DialogResult.OK && !dialog.SelectedFolderPath.Equals(dialog.InitialFolderPath))
			{
				// This runs only on OK with a path different from the initial one, so re-picking
				// the current folder makes no server call.
				m_reportFolder = Connectivity.Explorer.Document.Folders.GetFolderByPath(dialog.SelectedFolderPath);

				// If the path cannot be resolved, the stored setting stays unchanged, but the
				// field is now null.
				if (m_reportFolder != null)	//shouldn't be null since they just selected it
					Reporting.SetReportTemplateFolder(m_reportFolder.Id);
			}

			// The check runs even after Cancel, because a folder may have been created before the
			// user cancelled.
			if (dialog.NewFolderCreated && Connectivity.Explorer.Framework.ExplorerApp.Application.ExplorerForm.NavigationControl != null)
				//refresh the navigation control since a new folder may have been created
				Connectivity.Explorer.Framework.ExplorerApp.Application.ExplorerForm.NavigationControl.Refresh();

			dialog.Dispose();
		}

		/// <summary>
		/// Event handler for extraction button click.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void m_extractionButton_Click(object sender, System.EventArgs e)
		{
			// This mirrors the report handler, except that the tolerated SoapException code here
			// is "1709".
			try
			{
				m_extractionFolder = Components.GetExtractionTemplateFolder();
			}
			catch (SoapException soapEx)
			{
				string templateFolderPath = Connectivity.Explorer.Document.Utilities.GetExceptionErrorCode(soapEx);

				if (templateFolderPath != "1709")
					throw soapEx;
			}

			SelectFolderDialog dialog;

			// check to see if the template folder has been defined
			if (m_extractionFolder == null)
				dialog = new SelectFolderDialog(Folders.GetRootFolder());
			else	// folder has been defined so pass the path and the description
				dialog = new SelectFolderDialog(Folders.GetRootFolder(), m_extractionFolder.FullName, CompUtilities.ResourceUtil.GetString("defaultExtractionTemplatesFolderName"));
			
			dialog.EnableNewFolder();

			// open the dialog and set the folder if they hit the ok button
			if (dialog.ShowDialog() == DialogResult.OK && !dialog.SelectedFolderPath.Equals(dialog.InitialFolderPath))
			{
				// As with reports, the setting is written only when a different folder was chosen
				// with OK.
				m_extractionFolder = Connectivity.Explorer.Document.Folders.GetFolderByPath(dialog.SelectedFolderPath);

				if (m_extractionFolder != null)	//shouldn't be null since they just selected it
					Components.SetExtractionTemplateFolder(m_extractionFolder.Id);
			}

			if (dialog.NewFolderCreated && Connectivity.Explorer.Framework.ExplorerApp.Application.ExplorerForm.NavigationControl != null)
				//refresh the navigation control since a new folder may have been created
				Connectivity.Explorer.Framework.ExplorerApp.Application.ExplorerForm.NavigationControl.Refresh();

			dialog.Dispose();
		}
	}
}
