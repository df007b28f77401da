/*
 * Shows a header, picture, label and button, with their layout and text loaded from the control's
 * resources. Clicking the button opens a modal component property management dialog.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.Component.Admin
{
	public class CompPropertiesControl : UserControl
	{
		private Label m_label;
		private Button m_compPropertiesButton;
		private PictureBox m_pictureBox;
		private Connectivity.Common.HeaderLabelControl m_headerLabelControl;

		private Container components = null;

		public CompPropertiesControl()
		{
			InitializeComponent();
		}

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

		#region Component Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CompPropertiesControl));
			this.m_label = new System.Windows.Forms.Label();
			this.m_compPropertiesButton = new System.Windows.Forms.Button();
			this.m_pictureBox = new System.Windows.Forms.PictureBox();
			this.m_headerLabelControl = new Connectivity.Common.HeaderLabelControl();
			((System.ComponentModel.ISupportInitialize)(this.m_pictureBox)).BeginInit();
			this.SuspendLayout();
			// 
			// m_label
			// 
			resources.ApplyResources(this.m_label, "m_label");
			this.m_label.Name = "m_label";
			// 
			// m_compPropertiesButton
			// 
			resources.ApplyResources(this.m_compPropertiesButton, "m_compPropertiesButton");
			this.m_compPropertiesButton.BackColor = System.Drawing.SystemColors.Control;
			this.m_compPropertiesButton.Name = "m_compPropertiesButton";
			this.m_compPropertiesButton.UseVisualStyleBackColor = false;
			this.m_compPropertiesButton.Click += new System.EventHandler(this.m_compPropertiesButton_Click);
			// 
			// m_pictureBox
			// 
			resources.ApplyResources(this.m_pictureBox, "m_pictureBox");
			this.m_pictureBox.Name = "m_pictureBox";
			this.m_pictureBox.TabStop = false;
			// 
			// m_headerLabelControl
			// 
			resources.ApplyResources(this.m_headerLabelControl, "m_headerLabelControl");
			this.m_headerLabelControl.Name = "m_headerLabelControl";
			this.m_headerLabelControl.TabStop = false;
			// 
			// CompPropertiesControl
			// 
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.m_headerLabelControl);
			this.Controls.Add(this.m_pictureBox);
			this.Controls.Add(this.m_compPropertiesButton);
			this.Controls.Add(this.m_label);
			this.Name = "CompPropertiesControl";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.m_pictureBox)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
        }
		#endregion

		/// <summary>
		/// Each click builds a new controller and dialog. ShowDialog blocks until the user closes
		/// the dialog, and the dialog is then disposed because a form shown modally is not disposed
		/// when it closes.
		/// </summary>
		private void m_compPropertiesButton_Click(object sender, System.EventArgs e)
		{
            ComponentPropertyManagementController controller =
                new ComponentPropertyManagementController();
            PropertyManagementForm propertyForm =
                new PropertyManagementForm(controller);
            propertyForm.ShowDialog();
            propertyForm.Dispose();
        }
    }
}
