/*
 * A user control that shows one product component: its thumbnail, a read-only name/value grid of
 * its properties, and a grid of its associated files. Activate stores the component and fills the
 * properties grid. It then fills the files grid and thumbnail unless the component is a
 * ContentCenter type with no component definitions. Deactivate clears the component and all three
 * views. The files grid is run by a GridDriver that Init builds at run time only. The driver is
 * given m_fileSelection, the same container that the SelectionSet and SelectionProvider properties
 * return, and Customizer and CommandProviders are taken from the driver.
 */
namespace Connectivity.Explorer.Component
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Connectivity.Explorer.Framework;
    using Connectivity.Services.Component;
    using DevExpress.XtraGrid.Columns;
    using DevExpress.XtraGrid.Views.Base;
    using DevExpress.XtraGrid.Views.Grid;
    using File = Connectivity.Services.Document.File;

    /// <summary>
    /// Summary description for ProductComponentGeneralControl.
    /// </summary>
    public class ProductComponentGeneralControl : UserControl, IExplorerControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.Windows.Forms.PictureBox m_pictureBox;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private DevExpress.XtraGrid.GridControl m_propertiesGridControl;
        private DevExpress.XtraGrid.GridControl m_assocFilesGridControl;
        private GridColumn m_nameGridColumn;
        private GridColumn m_valueGridColumn;
        private GridView m_propertiesGridView;
        private GridView m_assocFilesGridView;
        private System.Windows.Forms.Label label3;
        private GridColumn m_filenameGridColumn;
        /// <summary>
        /// Null until Init runs at run time. Customizer, CommandProviders, Deactivate and
        /// FillAssociatedFileGrid all go through it.
        /// </summary>
        private GridDriver m_assocFilesGridDriver;

        // These objects are never really cleaned up!!
        private ExplorerSelectionContainer m_fileSelection = new ExplorerSelectionContainer();

        /// <summary>
        /// Set by Activate and cleared by Deactivate. The three Fill methods read it.
        /// </summary>
        private ProductComponent m_activeComponent;
        /// <summary>
        /// Created once in Init. Only its Component is reassigned on each fill of the files grid.
        /// </summary>
        private AssociatedFilePropertyProvider m_propertyProvider;
        private System.ComponentModel.Container components = null;

        #region Overridables
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Constructors and Cleanup
        public ProductComponentGeneralControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // Must follow InitializeComponent, because Init wraps m_assocFilesGridControl, which
            // InitializeComponent creates.
            Init();
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductComponentGeneralControl));
            this.m_pictureBox = new System.Windows.Forms.PictureBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.m_propertiesGridControl = new DevExpress.XtraGrid.GridControl();
            this.m_propertiesGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.m_nameGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.m_valueGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.m_assocFilesGridControl = new DevExpress.XtraGrid.GridControl();
            this.m_assocFilesGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.m_filenameGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.label3 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_pictureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_propertiesGridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_propertiesGridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_assocFilesGridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_assocFilesGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // m_pictureBox
            // 
            this.m_pictureBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.m_pictureBox, "m_pictureBox");
            this.m_pictureBox.Name = "m_pictureBox";
            this.m_pictureBox.TabStop = false;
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
            // m_propertiesGridControl
            // 
            resources.ApplyResources(this.m_propertiesGridControl, "m_propertiesGridControl");
            // 
            // m_propertiesGridControl.EmbeddedNavigator
            // 
            this.m_propertiesGridControl.EmbeddedNavigator.Name = "";
            this.m_propertiesGridControl.MainView = this.m_propertiesGridView;
            this.m_propertiesGridControl.Name = "m_propertiesGridControl";
            this.m_propertiesGridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.m_propertiesGridView});
            // 
            // m_propertiesGridView
            // 
            this.m_propertiesGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.m_nameGridColumn,
            this.m_valueGridColumn});
            this.m_propertiesGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus;
            this.m_propertiesGridView.GridControl = this.m_propertiesGridControl;
            resources.ApplyResources(this.m_propertiesGridView, "m_propertiesGridView");
            this.m_propertiesGridView.Name = "m_propertiesGridView";
            this.m_propertiesGridView.OptionsSelection.EnableAppearanceFocusedCell = false;
            this.m_propertiesGridView.OptionsView.ShowGroupPanel = false;
            // 
            // m_nameGridColumn
            // 
            resources.ApplyResources(this.m_nameGridColumn, "m_nameGridColumn");
            this.m_nameGridColumn.FieldName = "Name";
            this.m_nameGridColumn.Name = "m_nameGridColumn";
            this.m_nameGridColumn.OptionsColumn.AllowEdit = false;
            // 
            // m_valueGridColumn
            // 
            resources.ApplyResources(this.m_valueGridColumn, "m_valueGridColumn");
            this.m_valueGridColumn.FieldName = "Value";
            this.m_valueGridColumn.Name = "m_valueGridColumn";
            this.m_valueGridColumn.OptionsColumn.AllowEdit = false;
            // 
            // m_assocFilesGridControl
            // 
            resources.ApplyResources(this.m_assocFilesGridControl, "m_assocFilesGridControl");
            // 
            // m_assocFilesGridControl.EmbeddedNavigator
            // 
            this.m_assocFilesGridControl.EmbeddedNavigator.Name = "";
            this.m_assocFilesGridControl.MainView = this.m_assocFilesGridView;
            this.m_assocFilesGridControl.Name = "m_assocFilesGridControl";
            this.m_assocFilesGridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.m_assocFilesGridView});
            // 
            // m_assocFilesGridView
            // 
            this.m_assocFilesGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.m_filenameGridColumn});
            this.m_assocFilesGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus;
            this.m_assocFilesGridView.GridControl = this.m_assocFilesGridControl;
            resources.ApplyResources(this.m_assocFilesGridView, "m_assocFilesGridView");
            this.m_assocFilesGridView.Name = "m_assocFilesGridView";
            this.m_assocFilesGridView.OptionsSelection.EnableAppearanceFocusedCell = false;
            this.m_assocFilesGridView.OptionsSelection.MultiSelect = true;
            this.m_assocFilesGridView.OptionsView.ShowGroupPanel = false;
            // 
            // m_filenameGridColumn
            // 
            resources.ApplyResources(this.m_filenameGridColumn, "m_filenameGridColumn");
            this.m_filenameGridColumn.FieldName = "Filename";
            this.m_filenameGridColumn.Name = "m_filenameGridColumn";
            this.m_filenameGridColumn.OptionsColumn.AllowEdit = false;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // ProductComponentGeneralControl
            // 
            this.Controls.Add(this.m_assocFilesGridControl);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.m_propertiesGridControl);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.m_pictureBox);
            this.MinimumSize = new System.Drawing.Size(300, 344);
            this.Name = "ProductComponentGeneralControl";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.m_pictureBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_propertiesGridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_propertiesGridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_assocFilesGridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_assocFilesGridView)).EndInit();
            this.ResumeLayout(false);

        }

        private void Init()
        {
            // In the designer this returns early, leaving the grid driver and the property
            // provider null.
            if (DesignMode || LicenseManager.UsageMode == LicenseUsageMode.Designtime)
            {
                return;
            }

            // Selection management
            m_fileSelection.DefaultType = typeof(File);

            m_assocFilesGridDriver = new GridDriver(m_assocFilesGridControl, "ProductViewAssociatedFileGrid");
            // The driver gets the same container that the SelectionSet properties return, so the
            // grid and those properties share one selection.
            m_assocFilesGridDriver.SelectionSet = m_fileSelection;
            m_assocFilesGridDriver.EmptyGridMessage = CompUtilities.ResourceUtil.GetString("emptyAssociatedFilesGridMessage");
            // The field list comes from a resource string. The component is supplied later, in
            // FillAssociatedFileGrid.
            m_propertyProvider = new AssociatedFilePropertyProvider(CompUtilities.ResourceUtil.GetString("AllAssociatedFileFields"));
            m_assocFilesGridDriver.SetContext(m_propertyProvider, null, true);
        }

        /// <summary>
        /// Retrieves all the file names
        /// </summary>
        private void FillAssociatedFileGrid()
        {
            // With no active component the old objects are not cleared, but Apply still runs.
            if (m_activeComponent != null)
            {
                m_propertyProvider.Component = m_activeComponent;

                // add the object to the cache
                m_assocFilesGridDriver.ClearObjects();
                // Objects and metadata are reset before re-adding, so files from a previous
                // component are not mixed in.
                m_assocFilesGridDriver.Customizer.State.ResetMetaData();
                foreach (File associatedFile in m_activeComponent.AssociatedFiles)
                {
                    m_assocFilesGridDriver.AddObject(associatedFile);
                }
            }

            m_assocFilesGridDriver.Apply();
        }

        /// <summary>
        /// Retrieves all the property definitions from Component Services and its corresponding value from the activeComponent
        /// and stores in the grid.
        /// </summary>
        private void FillPropertiesGrid()
        {
            // rows feeds the grid, nativeProperties maps definition Id to definition for looking
            // up results, and propertysToGet is the request list.
            ArrayList rows                      = new ArrayList();
            Hashtable nativeProperties          = new Hashtable();
            ArrayList propertysToGet            = new ArrayList();

            // Cache off the native local properties
            PropertyDefinitions availablePropertyDefs = ProductDataModel.AllPropertyDefinitions;

            foreach (PropertyDefinition pd in availablePropertyDefs.Values)
            {
                // Only non-VDF definitions are requested and indexed. A VDF definition is neither
                // fetched here nor found in nativeProperties.
                if (pd.Source != PropertyDefinition.PropertyDefinitionSource.VDF)
                {
                    nativeProperties.Add(pd.Id, pd);
                    propertysToGet.Add(pd);
                }
            }

            // Rebuild the vdf properties and cache them
            ArrayList propertyDefinitionIds = new ArrayList();
            ArrayList propertyValueIds = new ArrayList();
            // Fills two parallel id lists. Both are converted to long arrays for a single
            // Components.GetProperties call.
            m_activeComponent.GetNeededProperties(propertysToGet, null, propertyDefinitionIds, propertyValueIds, true);

            // Get vauled from CS
            ArrayList properties = Connectivity.Explorer.Component.Components.GetProperties((long[])propertyDefinitionIds.ToArray(typeof(long)),
                                                                                            (long[])propertyValueIds.ToArray(typeof(long)));
            // Each returned item's definition is found through its PropertyDefinitionId and added
            // to the component as a PropertyItem.
            foreach (Connectivity.Services.Component.Component.Property.Item propEntry in properties)
            {
                PropertyDefinition propDef = nativeProperties[propEntry.PropertyDefinitionId] as PropertyDefinition;
                m_activeComponent.AddProperty(new PropertyItem(m_activeComponent.Id, propDef, propEntry.Value));
            }

            // First, get all the local properties from the active component
            foreach (PropertyItem propertyItem in m_activeComponent.Properties)
            {
                // Walks every property on the component, including the ones just added. A
                // definition id that is not found shows the "unknownProperty" resource text as its
                // name.
                PropertyDefinition propDef = ProductDataModel.AllPropertyDefinitions[propertyItem.PropertyDefinitionID];
                rows.Add(new PropertyRecord(((propDef == null) ? CompUtilities.ResourceUtil.GetString("unknownProperty") : propDef.DisplayName), propertyItem.Value.ToString()));
            }

            // BeginUpdate and EndUpdate wrap the rebind and the unselect so the grid redraws once.
            m_propertiesGridControl.BeginUpdate();
            m_propertiesGridControl.DataSource = rows;
            // unhighlight the selected row - default select the first row
            if (m_propertiesGridView.SelectedRowsCount > 0)
            {
                // Clears the first-row selection the grid applies by default after binding.
                m_propertiesGridView.UnselectRow(m_propertiesGridView.GetSelectedRows()[0]);
            }
            m_propertiesGridControl.EndUpdate();
        }

        /// <summary>
        /// Retrieves the thumbnail image for the selected component
        /// </summary>
        private void FillPreviewImage()
        {
            if (m_activeComponent != null)
            {
                // Refresh repaints the box right away with the new image.
                m_pictureBox.Image = m_activeComponent.Thumbnail;
                m_pictureBox.Refresh();
            }
        }
        #endregion

        #region Internal Types

        /// <summary>
        /// Row type for the properties grid. Name and Value match the FieldName of m_nameGridColumn
        /// and m_valueGridColumn.
        /// </summary>
        internal class PropertyRecord
        {
            /// <summary>
            /// Local Member Variables
            /// </summary>
            private String m_name;
            private String m_value;

            /// <summary>
            /// User Interface Methods/Accessors
            /// </summary>

            public String Name
            {
                get
                {
                    return m_name;
                }
            }

            public String Value
            {
                get
                {
                    return m_value;
                }
            }

            /// <summary>
            /// Constructor
            /// </summary>
            public PropertyRecord(String name, String value)
            {
                m_name = name;
                m_value = value;
            }
        }

        /// <summary>
        /// Internal class that serves as the container for record data needed
        /// to populate the grid control.
        /// </summary>
        internal class AssocFileRecord
        {
            /// <summary>
            /// Filename matches the FieldName of m_filenameGridColumn.
            /// </summary>
            private String m_filename;

            public AssocFileRecord(String filename)
            {
                m_filename = filename;
            }

            public String Filename
            {
                get
                {
                    return m_filename;
                }
            }
        }
        #endregion

        public Control Control
        {
            get
            {
                // The host embeds this control itself.
                return this;
            }
        }

        public void Activate(IExplorerObject activatedObject)
        {
            // Uses as, so any other object type gives null. The rest of Activate reads from this
            // field.
            m_activeComponent = activatedObject as ProductComponent;

            // Runs before the ContentCenter check, so a ContentCenter component with zero
            // definitions still gets its properties. Its files grid and thumbnail keep whatever
            // was shown before.
            FillPropertiesGrid();

            // CR 2453: If the selected component is a iPart/iAssembly definition, ignore it.
            if (m_activeComponent.Type == Connectivity.Services.Component.Component.ComponentType.ContentCenter &&
                                    m_activeComponent.NumComponentDefinitions == 0)
            {
                return;
            }

            FillAssociatedFileGrid();
            FillPreviewImage();
        }

        public void Deactivate()
        {
            // Resets all three views. A later fill of the files grid with no active component
            // would only call Apply.
            m_activeComponent = null;

            m_assocFilesGridDriver.ClearObjects();
            m_propertiesGridControl.DataSource = null;
            m_pictureBox.Image = null;
        }

        public ExplorerSelectionContainer SelectionSet
        {
            get
            {
                return m_fileSelection;
            }
        }

        /// <summary>
        /// Explicit interface form of SelectionSet that returns the same container typed as
        /// ExplorerSelectionSet.
        /// </summary>
        ExplorerSelectionSet IExplorerControl.SelectionSet
        {
            get
            {
                return m_fileSelection;
            }
        }

        public ISelectionProvider SelectionProvider
        {
            get
            {
                return m_fileSelection;
            }
        }

        /// <summary>
        /// Not used do not cover
        /// </summary>
        public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public ICustomizer Customizer
        {
            get
            {
                // Taken from the grid driver, so it depends on Init having run outside the
                // designer.
                return m_assocFilesGridDriver.Customizer;
            }
        }

        public CommandProviderSet CommandProviders
        {
            get
            {
                // The command providers are the grid driver's default set, so the same
                // run-time-only rule holds.
                return m_assocFilesGridDriver.DefaultProviderSet;
            }
        }
    }
}
