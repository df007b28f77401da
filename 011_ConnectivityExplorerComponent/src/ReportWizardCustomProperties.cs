/*
 * Shows the report template's input properties in an editable two-column grid and writes the
 * edited values back into the wizard data model. The constructor builds a DataTable with name and
 * value columns and calls Populate. Populate turns the model's input properties into Property
 * objects and overlays saved values, taken first from the model's LastTemplate and otherwise from
 * a TemplateCollection loaded from TemplateCollection.xml. It then fills the table from the
 * result. On Next the grid rows are read back, copied onto the model's input properties, stored as
 * LastTemplate and added to or updated in the collection; on Back only LastTemplate is set.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Base;
using System.Data;


using Connectivity.Explorer.Framework;
using Connectivity.Common;
using Connectivity.Application.VaultBase;
using Connectivity.Services.Component;
using Connectivity.Services.Reporting;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Wizard page for editing the input properties of the report template.
	/// </summary>
	public class ReportWizardCustomProperties : System.Windows.Forms.UserControl, WizardDialog.IPage
	{
		/// <summary>
		/// Field names of the two m_dataSource columns, also used to address the grid view's
		/// columns and each row's cells.
		/// </summary>
		private const string	PropertyName_Column			= "propertyNameCaption";
		private const string	PropertyValue_Column		= "propertyValueCaption";

		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private DevExpress.XtraGrid.GridControl m_templatePropertiesGrid;
		private DevExpress.XtraGrid.Views.Grid.GridView m_templatePropertiesGridView;
		/// <summary>
		/// The WizardDialogDialog where this instance will be hosted.
		/// </summary>
		private WizardDialog m_wizard;
		/// <summary>
		/// Cast from the wizard's DataModel with "as", so it is null for any other model type;
		/// Populate and both button handlers dereference it.
		/// </summary>
		private ReportWizardDataModel m_reportWizardDataModel;
		/// <summary>
		/// Set in Populate only when there are input properties; while it is null,
		/// OnNextButtonPressed skips the collection update.
		/// </summary>
		private TemplateCollection m_templateCollection;
		private Property m_property;
		/// <summary>
		/// Working list of Property objects; BuildPropertiesFromDataSource replaces it with the
		/// grid rows before each save.
		/// </summary>
		private ArrayList m_properties;

		/// <summary>
		/// Bound to the grid, so its rows are the editable copy of m_properties.
		/// </summary>
		private DataTable m_dataSource;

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
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportWizardCustomProperties));
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.m_templatePropertiesGrid = new DevExpress.XtraGrid.GridControl();
            this.m_templatePropertiesGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            ((System.ComponentModel.ISupportInitialize)(this.m_templatePropertiesGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_templatePropertiesGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // m_templatePropertiesGrid
            // 
            resources.ApplyResources(this.m_templatePropertiesGrid, "m_templatePropertiesGrid");
            // 
            // m_templatePropertiesGrid.EmbeddedNavigator
            // 
            this.m_templatePropertiesGrid.EmbeddedNavigator.Name = "";
            this.m_templatePropertiesGrid.MainView = this.m_templatePropertiesGridView;
            this.m_templatePropertiesGrid.Name = "m_templatePropertiesGrid";
            this.m_templatePropertiesGrid.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.m_templatePropertiesGridView});
            // 
            // m_templatePropertiesGridView
            // 
            this.m_templatePropertiesGridView.GridControl = this.m_templatePropertiesGrid;
            this.m_templatePropertiesGridView.Name = "m_templatePropertiesGridView";
            this.m_templatePropertiesGridView.OptionsCustomization.AllowFilter = false;
            this.m_templatePropertiesGridView.OptionsCustomization.AllowGroup = false;
            this.m_templatePropertiesGridView.OptionsMenu.EnableColumnMenu = false;
            this.m_templatePropertiesGridView.OptionsMenu.EnableFooterMenu = false;
            this.m_templatePropertiesGridView.OptionsMenu.EnableGroupPanelMenu = false;
            this.m_templatePropertiesGridView.OptionsNavigation.UseTabKey = false;
            this.m_templatePropertiesGridView.OptionsView.ShowGroupedColumns = true;
            this.m_templatePropertiesGridView.OptionsView.ShowGroupPanel = false;
            // 
            // ReportWizardCustomProperties
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_templatePropertiesGrid);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Name = "ReportWizardCustomProperties";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.m_templatePropertiesGrid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_templatePropertiesGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		public ReportWizardCustomProperties( WizardDialog wizard ) : this()
		{
			m_wizard = wizard;
			m_wizard.HelpKeyword		     = "ID_ReportWiz2.htm";
			m_reportWizardDataModel = m_wizard.DataModel as ReportWizardDataModel;
            
			//Handle for no rows to display
			m_templatePropertiesGridView.CustomDrawEmptyForeground += new CustomDrawEventHandler(m_templatePropertiesGridView_CustomDrawEmptyForeground);
		
			#region DataSource
			// The table must exist before Populate runs, because Populate binds it and then
			// addresses the grid view's columns by these field names.
			m_dataSource = new DataTable();

			DataColumn column = new DataColumn( PropertyName_Column, typeof( System.String ) );
			column.Caption = CompUtilities.ResourceUtil.GetString( "reportWizardPropName");
			m_dataSource.Columns.Add( column );

			column = new DataColumn( PropertyValue_Column, typeof( System.String ) );
			column.Caption = CompUtilities.ResourceUtil.GetString( "reportWizardPropValue");
			m_dataSource.Columns.Add( column );

			#endregion

			Populate();
		}

		public ReportWizardCustomProperties()
		{
			InitializeComponent();
		}

		#region Populate
        /// <summary>
        /// Starts true so the empty-grid text is the wait message; Populate clears it only on its
        /// early return for no input properties, which switches the text to the empty message.
        /// </summary>
        bool m_populating = true;

		/// <summary>
		/// Populate the screen with property grid and call for all our subs
		/// </summary>
		private void Populate()
		{
			InputTemplateProperty[] templateProperties = m_reportWizardDataModel.GetInputProperties();
			m_properties = new ArrayList();

			//First bind data
			m_templatePropertiesGrid.DataSource = m_dataSource;
			if ( templateProperties == null || templateProperties.Length == 0)
			{
                m_populating = false;
				return;
			}	

			foreach( InputTemplateProperty prop in templateProperties)
			{
				// Each property starts with the template's own value; saved values below overwrite
				// it by name.
				m_property = new Property( prop.Name, prop.Value );
				m_properties.Add( m_property );
			}

			//Try getting saved state

			String storageRoot      = System.IO.Path.Combine(HistoryDecorator.StorageRoot, "TemplateCollection.xml");

			m_templateCollection   = XmlPersister.Acquire( typeof( TemplateCollection ), storageRoot ) as TemplateCollection;

			Template storedTemplate = null;
			
			//Try to restore selection from last Reson
			if ( m_reportWizardDataModel.LastTemplate != null &&
				m_reportWizardDataModel.TemplateFile.Name == m_reportWizardDataModel.LastTemplate.Name)
			{
				//Reset propeties
				foreach ( Property lProp in m_reportWizardDataModel.LastTemplate.Properties)
				{
					foreach ( Property tempateProp in m_properties)
					{
						if ( lProp.Name == tempateProp.Name && 
							lProp.Value != tempateProp.Value )
						{
							tempateProp.Value = lProp.Value;
						}
					}
				}
			}
			else if ( m_templateCollection != null )
			{
				//Try to restore from templateCollection
				storedTemplate = m_templateCollection.GetTemplateByName( m_reportWizardDataModel.TemplateFile.Name);
				if ( storedTemplate != null )
				{
					//Reset propeties
					foreach ( Property lProp in storedTemplate.Properties)
					{
						foreach ( Property tempateProp in m_properties)
						{
							if ( lProp.Name == tempateProp.Name && 
								lProp.Value != tempateProp.Value )
							{
								tempateProp.Value = lProp.Value;
							}
						}
					}
				}
			}

			// Rows are built only after the saved values have been applied.
			GenerateDataSource();
			//Sort by Name
			m_templatePropertiesGridView.Columns[ PropertyName_Column].OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.True;
			m_templatePropertiesGridView.Columns[ PropertyName_Column].OptionsColumn.ReadOnly = true;
			m_templatePropertiesGridView.Columns[ PropertyName_Column].SortOrder = DevExpress.Data.ColumnSortOrder.Ascending;
		}

		private void GenerateDataSource()
		{
			// With no properties the table keeps whatever rows it already has.
			if ( m_properties == null || m_properties.Count == 0)
			{
				return;
			}

			// Cleared before refilling so that rows are not duplicated.
			m_dataSource.Clear();
			DataRow dataRow = null;
			foreach( Property property in m_properties)
			{
				dataRow = m_dataSource.NewRow();
				dataRow[ PropertyName_Column] = property.Name;
				dataRow[ PropertyValue_Column] = property.Value;

				m_dataSource.Rows.Add( dataRow );
			}
		}

		private void BuildPropertiesFromDataSource()
		{
			// Row order follows the table's rows; an empty cell holds DBNull, which "as string"
			// turns into a null name or value.
			m_properties = new ArrayList();
			foreach( DataRow row in m_dataSource.Rows)
			{
				string name = row[PropertyName_Column] as string;
				string value = row[PropertyValue_Column] as string;

				Property prop = new Property( name, value);
				m_properties.Add( prop );
			}
		}

		#endregion//Populate
		#region Event Handlers
		/// <summary>
		/// Status stuff ... Drawing Empty String
		/// </summary>		
		private void m_templatePropertiesGridView_CustomDrawEmptyForeground(object sender, CustomDrawEventArgs e)
		{
			// Any exception while drawing still marks the event handled, so the grid skips its own
			// empty-area drawing.
			try
			{
				string message = string.Empty;
				if ( m_populating )
				{
					message = CompUtilities.ResourceUtil.GetString( "reportWizardPropWait"); 
                    m_templatePropertiesGrid.Cursor = Cursors.WaitCursor;
				}
				else
				{
					message = CompUtilities.ResourceUtil.GetString( "reportWizardPropEmpty"); 
                    m_templatePropertiesGrid.Cursor = Cursors.Default;
				}
				Font  drawFont  = m_templatePropertiesGrid.Parent.Font;
				Brush drawBrush = new SolidBrush( Color.Black );      
				// Text wraps within the bounds width; one pixel is added before centering.
				// Example: bounds Left 0 and width 400 with text measured at 199 give width 200, x
				// = (400 - 200) / 2 = 100, and y = Top + 5.
				Size  drawSize  = e.Graphics.MeasureString( message, drawFont, e.Bounds.Width).ToSize();
				drawSize.Width += 1;
				
				int x = e.Bounds.Left + (e.Bounds.Width - drawSize.Width) / 2;
				int y = e.Bounds.Top + 5;

				Rectangle drawRect = new Rectangle(new Point(x, y), drawSize );

				e.Graphics.DrawString( message, drawFont, drawBrush, drawRect );
				e.Handled = true;
			}
			catch (Exception)
			{
				e.Handled = true;
			}
		}

		public bool OnNextButtonPressed(WizardDialog	workFlow)
		{
			InputTemplateProperty[] templateProperties = m_reportWizardDataModel.GetInputProperties();

			// With no input properties the page returns true without saving anything, so it never
			// blocks Next.
			if ( templateProperties == null || templateProperties.Length == 0)
			{
				return( true );
			}

			//save for next time
			BuildPropertiesFromDataSource();

			foreach( InputTemplateProperty templateProperty in templateProperties)
			{
				foreach ( Property property in m_properties)
				{
					// Copies the grid values onto the model's input properties, matched by name.
					if ( templateProperty.Name == property.Name && templateProperty.Value != property.Value )
					{
						templateProperty.Value = property.Value;
					}
				}
			}

			workFlow.DataModel = m_reportWizardDataModel;

			// Snapshot of the current values under the template file's name; Populate prefers it
			// when this template is shown again.
			Template	lTemplate		     = new Template();
			lTemplate.Name				     = m_reportWizardDataModel.TemplateFile.Name;
			Property[]	proertyList		     = new Property[ m_properties.Count];
			for ( int i = 0; i <= ( proertyList.Length - 1); i++)
			{
				proertyList[i] = m_properties[i] as Property ;
			}
			lTemplate.Properties		     = proertyList;
			m_reportWizardDataModel.LastTemplate = lTemplate;

			// Replaces a stored template of the same name or adds a new one.
			if ( m_templateCollection != null)
			{
				Template storedTemplate = m_templateCollection.GetTemplateByName( lTemplate.Name);
				if ( storedTemplate != null )
				{
					m_templateCollection.UpdateTemplate( lTemplate);
				}
				else
				{
					m_templateCollection.Add( lTemplate);
				}
			}
			return( true );
		}

		/// <summary>
		/// Unlike Next there is no empty check, so with no input properties LastTemplate gets an
		/// empty property array. The model's input properties and the collection are left
		/// untouched.
		/// </summary>
		public bool OnBackButtonPressed(WizardDialog	workFlow)
		{
			//save for next last saved template
			BuildPropertiesFromDataSource();

			Template	lTemplate		     = new Template();
			lTemplate.Name				     = m_reportWizardDataModel.TemplateFile.Name;
			Property[]	proertyList		     = new Property[ m_properties.Count];
			for ( int i = 0; i <= ( proertyList.Length - 1); i++)
			{
				proertyList[i] = m_properties[i] as Property ;
			}
			lTemplate.Properties		     = proertyList;
			m_reportWizardDataModel.LastTemplate = lTemplate;
			return( true );
		}
		#endregion
	}
}
