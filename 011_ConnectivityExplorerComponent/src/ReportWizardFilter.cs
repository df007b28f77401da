/*
 * Lets the user build filter conditions for the report with an AdvancedConditionBuilder and stores
 * them in the wizard data model. On Load the builder is reset, given a product-component property
 * provider and refilled with any conditions already in the model, so earlier filters reappear.
 * Next copies the builder's criteria into FilterSearchConditions as a SearchCondition array; Back
 * saves nothing.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Common;
using Connectivity.Application.VaultBase;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Wizard page for the report filter conditions.
	/// </summary>
	public class ReportWizardFilter : System.Windows.Forms.UserControl, WizardDialog.IPage
	{
		#region Wizard

		private ReportWizardDataModel	m_dataModel;
		private WizardDialog	m_wizard;
		public ReportWizardFilter( WizardDialog wizard ) : this()
		{
			m_wizard = wizard;
			m_wizard.HelpKeyword		         = "ID_ReportWiz3.htm";
			// Cast with "as", so it is null for any other model type; Load and OnNextButtonPressed
			// dereference it.
			m_dataModel = m_wizard.DataModel as ReportWizardDataModel;
		}
		
		public bool OnNextButtonPressed(WizardDialog	workFlow)
		{
			//Save Filter condition
			m_dataModel.FilterSearchConditions = (SearchCondition[]) m_advancedConditionBuilder.AdvancedSearchCriteria.ToArray( typeof( SearchCondition ) );
			return true;
		}

		public bool OnBackButtonPressed(WizardDialog	workFlow)
		{
			// FilterSearchConditions is left unchanged, so edits made on this page reach the model
			// only through Next.
			return true;
		}
		#endregion

		public ReportWizardFilter()
		{
			InitializeComponent();
		}

		private void ReportWizardFilter_Load(object sender, System.EventArgs e)
		{
			m_advancedConditionBuilder.SearchForLabel = string.Empty;
			m_advancedConditionBuilder.CriteriaPrompt = CompUtilities.ResourceUtil.GetString( "reportWizardCriteriaPrompt" );

			// Clears the builder before the provider and saved conditions are applied.
			m_advancedConditionBuilder.ResetCriteria();

			ProductComponentObjectType componentType = (ProductComponentObjectType) ExplorerApp.Application.ExplorerTypeManager[typeof(ProductComponent)];
			// Also stored in m_provider, so the Provider getter returns the same object the
			// builder uses.
			m_provider = new ProductComponentPropertyProvider( string.Empty );
			m_advancedConditionBuilder.Provider = m_provider;

			// Null means no filter was saved earlier.
			if ( m_dataModel.FilterSearchConditions != null )
				m_advancedConditionBuilder.AddCriteria( m_dataModel.FilterSearchConditions );
		}
		#region Public properties
		/// <summary>
		/// The property provider.
		/// </summary>
		public Connectivity.Explorer.Framework.PropertyProvider Provider
		{
			get
			{
				return(m_provider);
			}
			set
			{
				// Keeps the builder and the field pointing at the same provider.
				m_advancedConditionBuilder.Provider = value;
				m_provider = value;
			}
		}
		#endregion//Public properties

		private Connectivity.Explorer.Framework.PropertyProvider				m_provider;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportWizardFilter));
            this.m_advancedConditionBuilder = new Connectivity.Explorer.Framework.AdvancedConditionBuilder();
            this.m_filterTitleLabel = new System.Windows.Forms.Label();
            this.m_pageNoteLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // m_advancedConditionBuilder
            // 
            resources.ApplyResources(this.m_advancedConditionBuilder, "m_advancedConditionBuilder");
            this.m_advancedConditionBuilder.Caption = null;
            this.m_advancedConditionBuilder.Name = "m_advancedConditionBuilder";
            this.m_advancedConditionBuilder.Provider = null;
            // 
            // m_filterTitleLabel
            // 
            resources.ApplyResources(this.m_filterTitleLabel, "m_filterTitleLabel");
            this.m_filterTitleLabel.Name = "m_filterTitleLabel";
            // 
            // m_pageNoteLabel
            // 
            resources.ApplyResources(this.m_pageNoteLabel, "m_pageNoteLabel");
            this.m_pageNoteLabel.Name = "m_pageNoteLabel";
            // 
            // ReportWizardFilter
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_pageNoteLabel);
            this.Controls.Add(this.m_filterTitleLabel);
            this.Controls.Add(this.m_advancedConditionBuilder);
            this.Name = "ReportWizardFilter";
            resources.ApplyResources(this, "$this");
            this.Load += new System.EventHandler(this.ReportWizardFilter_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
        private Connectivity.Explorer.Framework.AdvancedConditionBuilder m_advancedConditionBuilder;
        private System.Windows.Forms.Label m_filterTitleLabel;
        private System.Windows.Forms.Label m_pageNoteLabel;
    }
}
