/*
 * Dialog for check-in settings that holds dependency relation and recursion choices in an embedded
 * relations settings control, and DWF and BOM extraction choices in a product auto-settings
 * control. The public properties keep no state of their own: each reads or writes straight through
 * to one of those two controls. A caller builds the form with the starting relations, shows it,
 * and reads the properties back afterwards. OK and Cancel each end the modal dialog with their
 * matching result.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Connectivity.Application.VaultBase;
using Connectivity.Common;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Summary description for CheckinFilesSettingsForm.
	/// </summary>
	public class CheckinFilesSettingsForm : Connectivity.Explorer.Framework.ExplorerDialog
	{
		private System.ComponentModel.IContainer components;
		private Connectivity.Explorer.Document.RelationsSettingsControl m_relationsSettingsControl;

		private ProductAutoSettings m_productAutoSettings;
		private System.Windows.Forms.Button m_okButton;
		private System.Windows.Forms.Button m_cancelButton;
		private System.Windows.Forms.Button m_helpButton;
		
		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CheckinFilesSettingsForm));
			this.m_relationsSettingsControl = new Connectivity.Explorer.Document.RelationsSettingsControl();
			this.m_productAutoSettings = new ProductAutoSettings();
			this.m_okButton = new System.Windows.Forms.Button();
			this.m_cancelButton = new System.Windows.Forms.Button();
			this.m_helpButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// m_relationsSettingsControl
			// 
			resources.ApplyResources(this.m_relationsSettingsControl, "m_relationsSettingsControl");
			this.m_relationsSettingsControl.Name = "m_relationsSettingsControl";
			this.m_relationsSettingsControl.ParentSelectionEnabled = false;
			this.m_relationsSettingsControl.RecurseParents = true;
			this.m_relationsSettingsControl.Relations = unchecked((Connectivity.Services.Document.FileVersion.DependencyRelationEnum)(-1));
			// 
			// m_productAutoSettings
			// 
			resources.ApplyResources(this.m_productAutoSettings, "m_productAutoSettings");
			this.m_productAutoSettings.ExtractBomAndTitleBlock = false;
			this.m_productAutoSettings.GenerateDwfAttachment = false;
			this.m_productAutoSettings.GenerateDwfForAll = false;
			this.m_productAutoSettings.Name = "m_productAutoSettings";
			// 
			// m_okButton
			// 
			resources.ApplyResources(this.m_okButton, "m_okButton");
			this.m_okButton.Name = "m_okButton";
			this.m_okButton.UseVisualStyleBackColor = true;
			this.m_okButton.Click += new System.EventHandler(this.m_okButton_Click);
			// 
			// m_cancelButton
			// 
			resources.ApplyResources(this.m_cancelButton, "m_cancelButton");
			this.m_cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.m_cancelButton.Name = "m_cancelButton";
			this.m_cancelButton.UseVisualStyleBackColor = true;
			// 
			// m_helpButton
			// 
			resources.ApplyResources(this.m_helpButton, "m_helpButton");
			this.m_helpButton.Name = "m_helpButton";
			this.m_helpButton.UseVisualStyleBackColor = true;
			this.m_helpButton.Click += new System.EventHandler(this.m_helpButton_Click);
			// 
			// CheckinFilesSettingsForm
			// 
			this.AcceptButton = this.m_okButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.m_cancelButton;
			this.Controls.Add(this.m_helpButton);
			this.Controls.Add(this.m_cancelButton);
			this.Controls.Add(this.m_okButton);
			this.Controls.Add(this.m_productAutoSettings);
			this.Controls.Add(this.m_relationsSettingsControl);
			this.HelpKeyword = "ID_ext_settings_check_in.htm";
			this.m_helpProviderDialog.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "CheckinFilesSettingsForm";
			this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.ResumeLayout(false);

		}
		#endregion
		public CheckinFilesSettingsForm(Connectivity.Services.Document.FileVersion.DependencyRelationEnum relations, bool recurseParents)
		{
			// InitializeComponent must run first because it creates the child controls and applies
			// the designer defaults, which the next two lines then replace with the caller's
			// values.
			InitializeComponent();
			m_relationsSettingsControl.Relations = relations;
			m_relationsSettingsControl.RecurseParents = recurseParents;
		}

        /// <summary>
        /// Read-only: child recursion is reported from the relations control but never set by this
        /// form.
        /// </summary>
        public bool RecurseChildren 
		{ 
			get {return m_relationsSettingsControl.RecurseChildren;}
		}
		public bool RecurseParents
		{ 
			get {return m_relationsSettingsControl.RecurseParents;}
			set {m_relationsSettingsControl.RecurseParents = value;}
		}
		public Connectivity.Services.Document.FileVersion.DependencyRelationEnum Relations
		{ 
			get {return m_relationsSettingsControl.Relations;}
			set {m_relationsSettingsControl.Relations = value;}
		}
	
		public bool GenerateDwfs { get { return m_productAutoSettings.GenerateDwfAttachment; }
			set { m_productAutoSettings.GenerateDwfAttachment = value; } }
		
		public bool ApplyToAllFiles { get { return m_productAutoSettings.GenerateDwfForAll; }
			set { m_productAutoSettings.GenerateDwfForAll = value; } }

		public bool DisableApplyToAllFiles { get { return m_productAutoSettings.DisableGenerateDwfForAll; }
			set { m_productAutoSettings.DisableGenerateDwfForAll = value; } }
	
		public bool ExtractBom { get { return m_productAutoSettings.ExtractBomAndTitleBlock; }
			set { m_productAutoSettings.ExtractBomAndTitleBlock = value; } }

		/// <summary>
		/// Write-only; the name is forwarded to the product settings control, which is also where
		/// BomTemplate is read from.
		/// </summary>
		public string DefaultBomTemplateName { set { m_productAutoSettings.DefaultBomTemplateName = value; } }

        public BOM.BOMInterfaces.IExtractionTemplate BomTemplate
        {
            get { return m_productAutoSettings.Template; }
        }

		private void m_okButton_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult on a modal form closes it and makes ShowDialog return OK; the
			// Cancel button gets the same effect through the DialogResult set on it in the
			// designer.
			DialogResult = DialogResult.OK;
		}

		private void m_helpButton_Click(object sender, System.EventArgs e)
		{
			ShowHelp();
		}

    }
}
