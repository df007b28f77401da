/*
 * Shows the definitions of one ProductComponent in a resizable dialog grid and bolds the row whose
 * primary file version equals the component's definition file version. The constructor builds the
 * designer controls, then Init wraps the grid in a GridDriver, hooks row styling, prepares the
 * fonts and calls Populate to fill the rows. The ActiveControlObject members pass on the driver's
 * customizer and command providers, and the print button uses those providers for print preview.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;

using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using Connectivity.Common;

namespace Connectivity.Explorer.Component
{
	public class MultiDefinitionsForm : ExplorerDialog, ActiveControlObject
	{
		/// <summary>
		/// Created in Init; Customizer, CommandProviders, printing and row styling all go through
		/// it.
		/// </summary>
		private Connectivity.Explorer.Framework.GridDriver m_multiDefGridDriver = null;
		private ProductComponent m_component = null;

		/// <summary>
		/// Both fonts stay null if IconTitleFont is null, and then OnRowCellStyle leaves row
		/// appearance unchanged.
		/// </summary>
		private Font m_defaultFont = null;
		private Font m_boldFont = null;

        private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button m_closeButton;
		private DevExpress.XtraGrid.GridControl m_multiDefGridControl;
		private DevExpress.XtraGrid.Views.Grid.GridView m_multiDefGridView;
		private System.Windows.Forms.Label m_promptLabel;
		private System.Windows.Forms.Button m_helpButton;
		private System.Windows.Forms.Button m_printButton;

		public MultiDefinitionsForm(ProductComponent component)
		{
			m_component = component;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Must follow InitializeComponent, because Init uses the grid control and view created
			// there.
			Init();
		}

		private void Init()
		{
			m_multiDefGridDriver = new GridDriver(m_multiDefGridControl, "Multiple Associated Files Grid");
			m_multiDefGridDriver.EmptyGridMessage = CompUtilities.ResourceUtil.GetString("ProductViewEmptyGridMessage");
			m_multiDefGridDriver.EnableExplorerObjectMenus = false;
			m_multiDefGridView.RowCellStyle += new RowCellStyleEventHandler(OnRowCellStyle);

			m_defaultFont = Common.SystemFonts.IconTitleFont;
			if (m_defaultFont != null)
			{
				// Keeps the existing style flags and adds Bold, so an Italic default becomes
				// Italic and Bold.
				m_boldFont = new Font(m_defaultFont, m_defaultFont.Style | FontStyle.Bold);
			}


			Populate();
		}

		private void Populate()
		{
			ComponentDefinitionPropertyProvider provider =
				new ComponentDefinitionPropertyProvider(
				CompUtilities.ResourceUtil.GetString("allComponentFields"));

			provider.Component = m_component;

			// The provider gets its component before becoming the grid context, and the context is
			// set before any rows are added.
			m_multiDefGridDriver.SetContext(provider, null, true);

			// A null component adds no rows, but Apply still runs.
			if (m_component != null)
			{
				foreach (ProductComponent definition in m_component.ComponentDefinitions)
				{
					if (definition != null) 
					{
						m_multiDefGridDriver.AddObject(definition);
					}
				}
			}

			// Applied once, after every definition has been added.
			m_multiDefGridDriver.Apply();

		}

		public Control Control
		{
			get {return this;}
		}

		public ICustomizer Customizer
		{
			get {return m_multiDefGridDriver.Customizer;}
		}

		public CommandProviderSet CommandProviders
		{
			get {return m_multiDefGridDriver.DefaultProviderSet;} 
		}

		public ExplorerSelectionSet SelectionSet
		{
			// No selection is exposed from this dialog.
			get {return null;} 
		}

        private void m_printButton_Click(object sender, EventArgs e)
        {
			ICommandPlugin providerPlugin = null; 

			if (CommandProviders != null)
			{
				providerPlugin = CommandProviders.GetCommandPlugin(CommandProviderSet.ProviderType.PrintProvider);
			}
			IPrintProvider printProvider = providerPlugin as IPrintProvider;
			printProvider.PrintPreview();  
        }

		private void OnRowCellStyle(object sender, RowCellStyleEventArgs e)
		{
			ProductComponent productComponent = m_multiDefGridDriver.GetRowExplorerObject(e.RowHandle) as ProductComponent;
			// Rows not backed by a ProductComponent keep their current style.
			if (productComponent == null)
			{
				return;
			}

			// A match gets the bold font and every other row gets the default, so reused row
			// appearances never stay bold.
			if (productComponent.PrimaryFileVersion == m_component.DefinitionFileVersion)
			{
				if (m_boldFont != null)
				{
					e.Appearance.Font = m_boldFont;
				}
			}
			else
			{
				if (m_defaultFont != null)
				{
					e.Appearance.Font = m_defaultFont;	
				}
			}
		}

		private void m_helpButton_Click(object sender, EventArgs e)
		{
			ShowHelp();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			// Runs on both paths, after the designer components are released.
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MultiDefinitionsForm));
            this.m_closeButton = new System.Windows.Forms.Button();
            this.m_multiDefGridControl = new DevExpress.XtraGrid.GridControl();
            this.m_multiDefGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.m_promptLabel = new System.Windows.Forms.Label();
            this.m_helpButton = new System.Windows.Forms.Button();
            this.m_printButton = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.m_multiDefGridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_multiDefGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // m_closeButton
            // 
            resources.ApplyResources(this.m_closeButton, "m_closeButton");
            this.m_closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.m_closeButton.Name = "m_closeButton";
            this.m_helpProviderDialog.SetShowHelp(this.m_closeButton, ((bool)(resources.GetObject("m_closeButton.ShowHelp"))));
            // 
            // m_multiDefGridControl
            // 
            resources.ApplyResources(this.m_multiDefGridControl, "m_multiDefGridControl");
            this.m_multiDefGridControl.EmbeddedNavigator.Name = "";
            this.m_multiDefGridControl.MainView = this.m_multiDefGridView;
            this.m_multiDefGridControl.Name = "m_multiDefGridControl";
            this.m_multiDefGridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.m_multiDefGridView});
            // 
            // m_multiDefGridView
            // 
            this.m_multiDefGridView.GridControl = this.m_multiDefGridControl;
            this.m_multiDefGridView.Name = "m_multiDefGridView";
            this.m_multiDefGridView.OptionsView.ShowGroupPanel = false;
            // 
            // m_promptLabel
            // 
            resources.ApplyResources(this.m_promptLabel, "m_promptLabel");
            this.m_promptLabel.Name = "m_promptLabel";
            // 
            // m_helpButton
            // 
            resources.ApplyResources(this.m_helpButton, "m_helpButton");
            this.m_helpButton.Name = "m_helpButton";
            this.m_helpProviderDialog.SetShowHelp(this.m_helpButton, ((bool)(resources.GetObject("m_helpButton.ShowHelp"))));
            this.m_helpButton.UseVisualStyleBackColor = true;
            this.m_helpButton.Click += new System.EventHandler(this.m_helpButton_Click);
            // 
            // m_printButton
            // 
            resources.ApplyResources(this.m_printButton, "m_printButton");
            this.m_printButton.Name = "m_printButton";
            this.m_helpProviderDialog.SetShowHelp(this.m_printButton, ((bool)(resources.GetObject("m_printButton.ShowHelp"))));
            this.m_printButton.Click += new System.EventHandler(this.m_printButton_Click);
            // 
            // MultiDefinitionsForm
            // 
            this.AcceptButton = this.m_closeButton;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.m_closeButton;
            this.Controls.Add(this.m_printButton);
            this.Controls.Add(this.m_helpButton);
            this.Controls.Add(this.m_promptLabel);
            this.Controls.Add(this.m_multiDefGridControl);
            this.Controls.Add(this.m_closeButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.HelpKeyword = "ID_Comp_MultiDef.htm";
            this.m_helpProviderDialog.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "MultiDefinitionsForm";
            this.PersistLocation = true;
            this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            ((System.ComponentModel.ISupportInitialize)(this.m_multiDefGridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_multiDefGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

	}
}
