/*
 * Shows a product structure in a tree list supplied from outside, plus a two-column name/value
 * grid of properties for the component focused in that tree. SetControlData must run before Init,
 * because Init attaches the popup menu and mouse and focus handlers to the stored tree list. The
 * Load event then fills the tree through the tree list driver and fills the grid. Each focus
 * change resolves the focused component again and refills the grid with property values fetched
 * from the database. A right-click on a cell shows a single open item, enabled only for a
 * component whose definition path is non-empty and differs from the host path; clicking it stores
 * that path and raises OpenMenuItemClick.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Component;
using Connectivity.Services.Component;
using Connectivity.Common;

using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraTreeList;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Columns;
using System.Windows;
using System.Drawing;



namespace Connectivity.AutoCAD.Forms
{
    public partial class ProductViewControl : UserControl
    {
        #region Consts
        /// <summary>
        /// Passed to the component property provider, the grid driver and the tree list driver, so
        /// all three are created under the same name.
        /// </summary>
        public const string SERVICE_NAME = "Addin Product View TreeList";
        #endregion Consts

        #region Members

        /// <summary>
        /// Given to the tree list driver as its selection set; Populate reads its active selection
        /// and selection list to restore them after a rebuild.
        /// </summary>
        private ExplorerSelectionContainer m_bomItemSelectionSet = new ExplorerSelectionContainer();
        /// <summary>
        /// Holds exactly one item, which ShowTreeListPopupMenu reaches by index 0.
        /// </summary>
        private ContextMenu m_PopMenu;
        PVTreeListDriver m_treeListDriver = null;
        GridDriver m_gridDriver = null;
        private ProductDataModel m_dataModel;
        PVProductComponentPropertyProvider m_productComponentPropertyProvider;
        /// <summary>
        /// Set by Populate and by the focus handler, which may replace it with its
        /// ComponentDefinition; the mouse-down handler, the open click and FillPropertiesGrid all
        /// read it.
        /// </summary>
        private ProductComponent m_focusedComponent;
        /// <summary>
        /// Empty until the open item is clicked; it then holds the focused component's definition
        /// path for GetSelectedFileName.
        /// </summary>
        private string m_selectedFileName = string.Empty;
        /// <summary>
        /// The host path set in SetControlData; a focused component with this same definition path
        /// gets a disabled open item.
        /// </summary>
        private string m_hostDefinitionPath = string.Empty;
        /// <summary>
        /// A cloned snapshot of the selection list, so clearing and rebuilding the tree cannot
        /// change it before OnPopulateCompleted reselects those components.
        /// </summary>
        private ArrayList m_selectedComps;
        private TreeList m_treeList;
        /// <summary>
        /// Static, so every instance shares it; it supplies the open menu text.
        /// </summary>
        private static Connectivity.Common.ResourceUtil m_resourceUtil = new Connectivity.Common.ResourceUtil("Connectivity.AutoCAD.Forms.Resource", System.Reflection.Assembly.GetExecutingAssembly());
        #endregion Members

        #region Constructors

        public ProductViewControl()
        {
            InitializeComponent();
        }

        #endregion Constructors

        #region Methods
        /// <summary>
        /// Needs SetControlData first, since it uses m_treeList. In design mode it stops after
        /// re-adding the grid, so no drivers or handlers are created. Both drivers take
        /// SERVICE_NAME and lose the Delete capability.
        /// </summary>
        public void Init()
        {
            Controls.Add(m_propertyGridControl);
            // Make sure we are not in design mode.
            if (DesignMode | LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            SetTreeListPopupMenu();
            m_treeList.MouseDown += new MouseEventHandler(m_treeList_MouseDown);
            m_treeList.MouseUp += new MouseEventHandler(m_treeList_MouseUp);
            m_treeList.FocusedNodeChanged += m_treeList_FocusedNodeChanged;
 
            // The designer builds both columns but never attaches them to the view; they are
            // attached here.
            m_propertyGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] { m_nameGridColumn, m_valueGridColumn });
            m_propertyGridView.OptionsView.ShowGroupPanel = false;
            // this will disable multiple rows selection highlight, make only single row highlighted to make it cleaner and less comfusing to user.
            m_propertyGridView.ViewStyles["FocusedCell"] = "FocusedRow";

            m_bomItemSelectionSet.DefaultType = typeof(ProductComponent);

            m_treeListDriver = null;
            m_gridDriver = null;

            m_productComponentPropertyProvider = new PVProductComponentPropertyProvider(SERVICE_NAME);

            m_gridDriver = new GridDriver(m_propertyGridControl, SERVICE_NAME);
            m_gridDriver.EmptyGridMessage = CompUtilities.ResourceUtil.GetString("ProductViewEmptyGridMessage");
            m_gridDriver.EnableExplorerObjectMenus = false;
            // Binds the grid driver to the component property provider built just above.
            m_gridDriver.SetContext(m_productComponentPropertyProvider, null, true);
            
            // The AND with the complement clears only the Delete bit and leaves the other default
            // capabilities as they were.
            m_gridDriver.Customizer.DefaultCapabilities &= ~Capability.Delete;

            m_treeListDriver = new PVTreeListDriver(m_treeList, SERVICE_NAME);
            m_treeListDriver.SelectionSet = m_bomItemSelectionSet;

            m_treeListDriver.EnableExplorerObjectMenus = false;
            // remove delete key.
            m_treeListDriver.Customizer.DefaultCapabilities &= ~Capability.Delete;

        }

        /// <summary>
        /// After a plain right-click on a cell in the regular state, the open item is hidden and
        /// disabled again, undoing what the mouse-down handler set.
        /// </summary>
        private void m_treeList_MouseUp(object sender, MouseEventArgs e)
        {
            TreeList tl = sender as TreeList;
            if (e.Button == MouseButtons.Right && Control.ModifierKeys == 0 && tl.State == TreeListState.Regular)
            {
                TreeListHitInfo hitInfo = m_treeList.CalcHitInfo(new System.Drawing.Point(e.X, e.Y));

                switch (hitInfo.HitInfoType)
                {
                    case HitInfoType.Cell:
                        ShowTreeListPopupMenu(false, false);
                        break;
                }
            }
        }
        /// <summary>
        /// Focuses the clicked node first; setting FocusedNode raises FocusedNodeChanged, whose
        /// handler updates m_focusedComponent before it is read below. An empty definition path
        /// gives a visible but disabled item, a path equal to the host path also disables it, and
        /// any other path enables it.
        /// </summary>
        private void m_treeList_MouseDown(object sender, MouseEventArgs e)
        {
            TreeList tl = sender as TreeList;
            if (e.Button == MouseButtons.Right && Control.ModifierKeys == 0 && tl.State == TreeListState.Regular)
            {
                TreeListHitInfo hitInfo = m_treeList.CalcHitInfo(new System.Drawing.Point(e.X, e.Y));

                switch (hitInfo.HitInfoType)
                {
                    case HitInfoType.Cell:
                        tl.FocusedNode = hitInfo.Node;
                        bool bIsAssmTypeInFocus = m_focusedComponent.DefinitionFullPath.Length > 0 ? true : false;
                        if (bIsAssmTypeInFocus)
                        {
                            // string.Compare is case-sensitive here, so two paths that differ only
                            // in letter case count as different and the item is enabled.
                            bIsAssmTypeInFocus = string.Compare(m_focusedComponent.DefinitionFullPath, m_hostDefinitionPath) == 0 ? false : true;
                        }
                        ShowTreeListPopupMenu(true, bIsAssmTypeInFocus);
                        break;
                }
            }
        }

        public TreeList GetProductViewList()
        {
            return m_treeList;
        }

        public GridControl GetPropertyView()
        {
            return m_propertyGridControl;
        }

        public string GetSelectedFileName()
        {
            return m_selectedFileName;
        }
        /// <summary>
        /// Stores references only and fills nothing; Init and the Load handler depend on these
        /// values.
        /// </summary>
        public void SetControlData(DevExpress.XtraTreeList.TreeList treeList, ProductDataModel prodModel, string hostVaultPath)
        {
            m_dataModel = prodModel;
            m_hostDefinitionPath = hostVaultPath;

            m_treeList = treeList;
         
        }

        /// <summary>
        /// The item starts hidden and disabled, and only the mouse-down handler makes it visible.
        /// </summary>
        private void SetTreeListPopupMenu()
        {
            m_PopMenu = new ContextMenu();

            MenuItem item = new MenuItem(m_resourceUtil.GetString("PVOpenMenu"));
            item.Visible = false;
            item.Enabled = false;
            m_PopMenu.MenuItems.Add(item);
            item.Click += new EventHandler(OpenMenu_Click);

            m_treeList.ContextMenu = m_PopMenu;
        }

        /// <summary>
        /// The second argument sets Enabled, so passing true makes the item clickable, despite its
        /// name.
        /// </summary>
        private void ShowTreeListPopupMenu(bool bShow, bool bGrayout)
        {
            m_PopMenu.MenuItems[0].Enabled = bGrayout;
            m_PopMenu.MenuItems[0].Visible = bShow;
        }
        public event EventHandler OpenMenuItemClick;
        /// <summary>
        /// Copies the path before raising the event, so subscribers can read it through
        /// GetSelectedFileName.
        /// </summary>
        public void OpenMenu_Click(object sender, EventArgs e)
        {
            m_selectedFileName = m_focusedComponent.DefinitionFullPath;
            if (OpenMenuItemClick != null)
                OpenMenuItemClick(this, e);
        }

        /// <summary>
        /// Runs once on load: it rebuilds the tree, then fills the grid for whatever component ends
        /// up focused.
        /// </summary>
        private void ProductViewControl_Load(object sender, EventArgs e)
        {
            // Make sure we are not in design mode.
            if (DesignMode | LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            Populate(true);
            FillPropertiesGrid();
        }

        /// <summary>
        /// Takes the focus and selection snapshots before anything is cleared. With refresh false
        /// the tree is not rebuilt, and only Apply and the focus and selection restore run.
        /// </summary>
        private void Populate(bool refresh)
        {

            m_focusedComponent = m_bomItemSelectionSet.ActiveSelection as ProductComponent;
            m_selectedComps = m_bomItemSelectionSet.Selections.Clone() as ArrayList;

            if (refresh)
            {
                PropertyProvider compCtxProvider = new PVProductComponentPropertyProvider(CompUtilities.ResourceUtil.GetString("allComponentFields"));
                m_treeListDriver.SetContext(compCtxProvider, null, true);
                try
                {
                    // Any exception from ClearObjects is caught and ignored, so the rebuild
                    // continues.
                    m_treeListDriver.ClearObjects();
                }
                catch (Exception)
                {
                }
                m_treeListDriver.EmptyGridMessage = CompUtilities.ResourceUtil.GetString("ProductViewEmptyGridMessage");

 
                if (m_dataModel != null)
                {
                    foreach (ProductComponent pc in m_dataModel.RootComponents)
                    {
                        // Adds each root component together with all its descendants.
                        ProductComponentUtils.AddWithChildrenToTreeListDriver(m_treeListDriver, pc);
                    }
                }
            }

            m_treeListDriver.Apply();
            // The focus taken from the driver after Apply replaces the value read from the
            // selection set at the start.
            m_focusedComponent = m_treeListDriver.GetFocusedObject() as ProductComponent;
 
            OnPopulateCompleted();
        }

        /// <summary>
        /// Each key or node lookup that returns null is skipped, so a component missing from the
        /// rebuilt tree is neither focused nor selected. At the end, all nodes are collapsed and
        /// only the first root is expanded.
        /// </summary>
        private void OnPopulateCompleted()
        {
            // select state back

            if (m_focusedComponent != null)
            {
                string focusedKey = m_treeListDriver.GetTreeKeyFromExplorerObject(m_focusedComponent);
                if (focusedKey != null)
                {
                    TreeListNode focusedNode = m_treeListDriver.GetTreeNodeFromKey(focusedKey);
                    if (focusedNode != null)
                    {
                        m_treeListDriver.SetFocus(focusedNode);
                        m_treeListDriver.SetSelection(focusedNode);
                        m_treeList.SetFocusedNode(focusedNode);
                    }
                }
            }

            // update selected component
            if(m_selectedComps != null)
            {
                List<TreeListNode> compNodes = new List<TreeListNode>();
                foreach (ProductComponent comp in m_selectedComps)
                {
                    string key = m_treeListDriver.GetTreeKeyFromExplorerObject(comp);
                    if (key != null)
                    {
                        TreeListNode node = m_treeListDriver.GetTreeNodeFromKey(key);
                        compNodes.Add(node);
                    }
                }
                if (compNodes.Count > 0)
                {
                    m_treeListDriver.SetSelection(compNodes);
                    // Scrolls to the first restored node only; the other selected nodes may stay
                    // out of view.
                    m_treeList.MakeNodeVisible(compNodes[0]);
                }
            }
            m_treeList.CollapseAll();
            if (m_treeList.Nodes.Count > 0)
                m_treeList.Nodes[0].Expanded = true;
            
        }

        /// <summary>
        /// Does nothing when no component is focused. Otherwise it fetches the values the component
        /// needs for all non-user property definitions, attaches them to the component, then builds
        /// one name/value row for every property the component holds.
        /// </summary>
        private void FillPropertiesGrid()
        {
            if (m_focusedComponent == null) return;

            ArrayList gridDict = new ArrayList();

            Hashtable lookup = new Hashtable();
            ArrayList allDefs = new ArrayList();
            foreach (PropertyDefinition def in ProductDataModel.AllPropertyDefinitions.Values)
            {
                if (def.Source != PropertyDefinition.PropertyDefinitionSource.UserProperty)
                {
                    // Keyed by definition Id so fetched items can be matched back; user-property
                    // definitions are left out of both the lookup and the request.
                    lookup.Add(def.Id, def);
                    allDefs.Add(def);
                }
            }

            ArrayList propertyDefIDs = new ArrayList();
            ArrayList propertyIDs = new ArrayList();
            m_focusedComponent.GetNeededProperties(allDefs, null, propertyIDs, propertyDefIDs, true);

            // get the properties from the database and attach them to the component.
            ArrayList items = Connectivity.Explorer.Component.Components.GetProperties((long[])propertyIDs.ToArray(typeof(long)),
                                                        (long[])propertyDefIDs.ToArray(typeof(long)));
            foreach (Connectivity.Services.Component.Component.Property.Item item in items)
            {
                // The Hashtable indexer returns null for an Id that is not in the lookup, so such
                // an item is attached with a null definition.
                PropertyDefinition def = (PropertyDefinition)lookup[item.PropertyDefinitionId];
                this.m_focusedComponent.AddProperty(new PropertyItem(
                    this.m_focusedComponent.Id, def, item.Value));
            }

            foreach (Connectivity.Explorer.Framework.PropertyItem pi in m_focusedComponent.Properties)
            {
                PropertyDefinition dataModelDef = ProductDataModel.AllPropertyDefinitions[pi.PropertyDefinitionID];
                // A property whose definition lookup gives null is listed under the name Unknown.
                gridDict.Add(new PropertyRecord((dataModelDef == null) ? "Unknown" : dataModelDef.DisplayName, pi.Value.ToString()));
            }
            m_propertyGridControl.BeginUpdate();
            m_propertyGridControl.DataSource = gridDict;

            // Binding can leave a row selected; the first selected row is unselected so no row
            // appears highlighted.
            if(m_propertyGridView.SelectedRowsCount > 0)
                m_propertyGridView.UnselectRow(m_propertyGridView.GetSelectedRows()[0]);
            m_propertyGridControl.EndUpdate();
        }

        /// <summary>
        /// A non-assembly component, or an assembly with exactly one definition, is replaced by its
        /// ComponentDefinition; an assembly with two definitions keeps the occurrence itself. The
        /// grid is cleared first, so it stays empty when nothing is focused.
        /// </summary>
        void m_treeList_FocusedNodeChanged(object sender, FocusedNodeChangedEventArgs e)
        {
            m_focusedComponent = m_treeListDriver.GetFocusedObject() as ProductComponent;
            if (m_focusedComponent != null)
            {
                if (m_focusedComponent.Type != Connectivity.Services.Component.Component.ComponentType.Assembly || m_focusedComponent.NumComponentDefinitions == 1)
                {
                    m_focusedComponent = m_focusedComponent.ComponentDefinition;
                }
            }
            // clean up grid
            m_propertyGridControl.DataSource = null;
            m_propertyGridView.FocusedRowHandle = -1;

            FillPropertiesGrid();
        }    
        

        #endregion Methods

        #region PropertyRecord
        /// <summary>
        /// A read-only pair of display strings; FillPropertiesGrid binds a list of these to the
        /// grid, one per row.
        /// </summary>
        internal class PropertyRecord
        {
            #region Constructor
            public PropertyRecord(string name, string value)
            {
                m_name = name;
                m_value = value;
            }
            #endregion Constructor

            #region Properties
            public string Name
            {
                get { return m_name; }
            }
            public string Value
            {
                get { return m_value; }
            }
            #endregion Properties

            #region Members
            private string m_name;
            private string m_value;
            #endregion Members
        }
        #endregion PropertyRecord
    }
}
