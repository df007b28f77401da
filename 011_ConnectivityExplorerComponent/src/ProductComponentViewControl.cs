/*
 * A user control that shows one product component across four tab pages, each holding a single
 * child IExplorerControl, and passes the IExplorerControl members through to the child on the
 * selected tab. Activate fills the title bar with one view per component definition, keyed by a
 * path relative to the folder selected in navigation, and chooses which definition the tabs get. A
 * tab's child is activated lazily, on first display after each Activate or view change, and
 * per-tab flags record which children already hold the current definition. Init must run after
 * InitializeComponent, because it reads the child control from each tab page.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Component;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.Component
{
    public class ProductComponentViewControl : UserControl, IExplorerControl
    {
        /// <summary>
        /// Values must match the order in which InitializeComponent adds the tab pages, because the
        /// tab control's SelectedIndex is cast directly to this enum and also indexes
        /// m_controlPopulated.
        /// </summary>
        private enum TabPageDescriptions
        {
            General = 0,
            Bom = 1,
            WhereUsed = 2,
            Viewer = 3
        };

        /// <summary>
        /// Maps each TabPageDescriptions value to the child control on that page. Init fills it
        /// outside design mode.
        /// </summary>
        private Hashtable m_hashTabDescriptionToControl = new Hashtable();

        /// <summary>
        /// The component passed to the tab children. After Activate this is usually a component
        /// definition rather than the activated object itself.
        /// </summary>
        private ProductComponent m_activeProductComp;
        private ProductComponent m_activatedObject;

        private TabPageDescriptions m_activePage = TabPageDescriptions.General;

        /// <summary>
        /// One flag per tab, indexed by the enum value. A flag is true once that tab's child has
        /// been activated with the current m_activeProductComp.
        /// </summary>
        private bool[] m_controlPopulated;

        /// <summary>
        /// Maps a title bar view name (a relative path) to its component definition. It is only
        /// filled when there are two or more definitions.
        /// </summary>
        private Hashtable m_componentDefList = new Hashtable();

        private SelectedItemBar m_titleBar;
        private System.Windows.Forms.Panel m_panelBottom;

        /// <summary>
        /// Base folder for the relative paths shown as view names. It is null when the navigation
        /// selection is not a single Folder.
        /// </summary>
        private Folder m_activeFolder;

        private System.Windows.Forms.TabControl m_tabControl;
        private System.Windows.Forms.TabPage m_generalTabPage;
        private Connectivity.Explorer.Component.ProductComponentGeneralControl m_productComponentGeneralControl;
        private System.Windows.Forms.TabPage m_bomTabPage;
        private Connectivity.Explorer.Component.ProductComponentBOMControl m_productComponentBOMControl;
        private System.Windows.Forms.TabPage m_whereUsedTabPage;
        private Connectivity.Explorer.Component.ProductComponentWhereUsedControl m_productComponentWhereUsedControl;
        private System.Windows.Forms.TabPage m_viewTabPage;
        private Connectivity.Explorer.Component.ProductComponentViewerControl m_productComponentViewerControl;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public ProductComponentViewControl()
        {
            // InitializeComponent must come first, since Init reads Controls[0] from tab pages it
            // creates.
            InitializeComponent();
            Init();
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
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductComponentViewControl));
            this.m_titleBar = new Connectivity.Explorer.Framework.SelectedItemBar();
            this.m_panelBottom = new System.Windows.Forms.Panel();
            this.m_viewTabPage = new System.Windows.Forms.TabPage();
            this.m_productComponentViewerControl = new Connectivity.Explorer.Component.ProductComponentViewerControl();
            this.m_whereUsedTabPage = new System.Windows.Forms.TabPage();
            this.m_productComponentWhereUsedControl = new Connectivity.Explorer.Component.ProductComponentWhereUsedControl();
            this.m_bomTabPage = new System.Windows.Forms.TabPage();
            this.m_productComponentBOMControl = new Connectivity.Explorer.Component.ProductComponentBOMControl();
            this.m_generalTabPage = new System.Windows.Forms.TabPage();
            this.m_productComponentGeneralControl = new Connectivity.Explorer.Component.ProductComponentGeneralControl();
            this.m_tabControl = new System.Windows.Forms.TabControl();
            this.m_panelBottom.SuspendLayout();
            this.m_viewTabPage.SuspendLayout();
            this.m_whereUsedTabPage.SuspendLayout();
            this.m_bomTabPage.SuspendLayout();
            this.m_generalTabPage.SuspendLayout();
            this.m_tabControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_titleBar
            // 
            resources.ApplyResources(this.m_titleBar, "m_titleBar");
            this.m_titleBar.Image = null;
            this.m_titleBar.Image2 = null;
            this.m_titleBar.Label = "";
            this.m_titleBar.Label2 = "";
            this.m_titleBar.Name = "m_titleBar";
            this.m_titleBar.ShowSingleViewName = false;
            this.m_titleBar.SupplementaryImage = null;
            this.m_titleBar.SupplementaryImageToolTip = "";
            this.m_titleBar.ToolTip = "";
            this.m_titleBar.ToolTip2 = "";
            // 
            // m_panelBottom
            // 
            this.m_panelBottom.Controls.Add(this.m_tabControl);
            resources.ApplyResources(this.m_panelBottom, "m_panelBottom");
            this.m_panelBottom.Name = "m_panelBottom";
            // 
            // m_viewTabPage
            // 
            this.m_viewTabPage.Controls.Add(this.m_productComponentViewerControl);
            resources.ApplyResources(this.m_viewTabPage, "m_viewTabPage");
            this.m_viewTabPage.Name = "m_viewTabPage";
            this.m_viewTabPage.UseVisualStyleBackColor = true;
            // 
            // m_productComponentViewerControl
            // 
            resources.ApplyResources(this.m_productComponentViewerControl, "m_productComponentViewerControl");
            this.m_productComponentViewerControl.Name = "m_productComponentViewerControl";
            // 
            // m_whereUsedTabPage
            // 
            this.m_whereUsedTabPage.Controls.Add(this.m_productComponentWhereUsedControl);
            resources.ApplyResources(this.m_whereUsedTabPage, "m_whereUsedTabPage");
            this.m_whereUsedTabPage.Name = "m_whereUsedTabPage";
            this.m_whereUsedTabPage.UseVisualStyleBackColor = true;
            // 
            // m_productComponentWhereUsedControl
            // 
            resources.ApplyResources(this.m_productComponentWhereUsedControl, "m_productComponentWhereUsedControl");
            this.m_productComponentWhereUsedControl.Name = "m_productComponentWhereUsedControl";
            // 
            // m_bomTabPage
            // 
            this.m_bomTabPage.Controls.Add(this.m_productComponentBOMControl);
            resources.ApplyResources(this.m_bomTabPage, "m_bomTabPage");
            this.m_bomTabPage.Name = "m_bomTabPage";
            this.m_bomTabPage.UseVisualStyleBackColor = true;
            // 
            // m_productComponentBOMControl
            // 
            resources.ApplyResources(this.m_productComponentBOMControl, "m_productComponentBOMControl");
            this.m_productComponentBOMControl.Name = "m_productComponentBOMControl";
            // 
            // m_generalTabPage
            // 
            this.m_generalTabPage.Controls.Add(this.m_productComponentGeneralControl);
            resources.ApplyResources(this.m_generalTabPage, "m_generalTabPage");
            this.m_generalTabPage.Name = "m_generalTabPage";
            this.m_generalTabPage.UseVisualStyleBackColor = true;
            // 
            // m_productComponentGeneralControl
            // 
            resources.ApplyResources(this.m_productComponentGeneralControl, "m_productComponentGeneralControl");
            this.m_productComponentGeneralControl.MinimumSize = new System.Drawing.Size(300, 344);
            this.m_productComponentGeneralControl.Name = "m_productComponentGeneralControl";
            // 
            // m_tabControl
            // 
            this.m_tabControl.Controls.Add(this.m_generalTabPage);
            this.m_tabControl.Controls.Add(this.m_bomTabPage);
            this.m_tabControl.Controls.Add(this.m_whereUsedTabPage);
            this.m_tabControl.Controls.Add(this.m_viewTabPage);
            resources.ApplyResources(this.m_tabControl, "m_tabControl");
            this.m_tabControl.Name = "m_tabControl";
            this.m_tabControl.SelectedIndex = 0;
            this.m_tabControl.SelectedIndexChanged += new System.EventHandler(this.m_tabControl_SelectedIndexChanged);
            // 
            // ProductComponentViewControl
            // 
            this.Controls.Add(this.m_panelBottom);
            this.Controls.Add(this.m_titleBar);
            this.Name = "ProductComponentViewControl";
            resources.ApplyResources(this, "$this");
            this.m_panelBottom.ResumeLayout(false);
            this.m_viewTabPage.ResumeLayout(false);
            this.m_whereUsedTabPage.ResumeLayout(false);
            this.m_bomTabPage.ResumeLayout(false);
            this.m_generalTabPage.ResumeLayout(false);
            this.m_tabControl.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #region IExplorerControl Members

        public IExplorerControl ActiveTabControl
        {
            get
            {
                // In design mode Init leaves the map empty, so this returns null.
                return m_hashTabDescriptionToControl[ m_activePage ] as IExplorerControl;
            }
        }

        public ExplorerSelectionSet SelectionSet
        {
            get
            {
                return ActiveTabControl.SelectionSet;
            }
        }

        public Control Control
        {
            get
            {
                return this;
            }
        }

        public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
        {
            ActiveTabControl.SetSelection(selection, callback);
        }

        /// <summary>
        /// The populated flags are left as they are here, because the next Activate clears them
        /// before any tab is activated.
        /// </summary>
        public void Deactivate()
        {
            m_activeProductComp = null;
            m_activeFolder = null;

            foreach (IExplorerControl control in m_hashTabDescriptionToControl.Values)
            {
                control.Deactivate();
            }
            ExplorerApp.Application.DataChange -= new EventHandler<DataChangeEventArgs>(OnDataChange);
        }

        public ISelectionProvider SelectionProvider
        {
            get
            {
                return ActiveTabControl.SelectionProvider;
            }
        }

        /// <summary>
        /// Clears old views and definitions, then decides which component the tabs show before
        /// activating the visible tab.
        /// </summary>
        public void Activate(IExplorerObject activatedObject)
        {
            m_activatedObject = activatedObject as ProductComponent;
            m_activeFolder = ExplorerApp.Application.ExplorerForm.NavigationControl.SelectionSet.GetSingleSelection() as Folder;

            m_titleBar.RemoveAllViews();
            m_componentDefList.Clear();
            
            ProductComponent productComp = activatedObject as ProductComponent;
            // For a non-ProductComponent input, the title bar is left empty and the method returns
            // without touching the tabs or subscribing to DataChange.
            if (productComp == null)
            {
                return;
            }
            m_activeProductComp = productComp;

            ProductComponent componentDefinition = productComp.ComponentDefinition;
            ImageList iml = ExplorerApp.ImageManager.GetImageList("stock16x16");

            // The label prefers the definition's name. The image comes from the activated
            // component in both branches.
            if (componentDefinition != null)
            {
                m_titleBar.Label = productComp.ComponentDefinition.Name;
                m_titleBar.Image = iml.Images[((IExplorerObject)productComp).GetImageIndex(ImageType.Small)];
            }
            else
            {
                m_titleBar.Label = productComp.Name;
                m_titleBar.Image = iml.Images[activatedObject.GetImageIndex(ImageType.Small)];
            }
            // Add the views if its a fab/weldment/assembly.
            if (m_activeProductComp.NumComponentDefinitions >= 2)
            {
                // With two or more definitions, each one adds a view and a map entry, and the
                // first one listed is displayed. For example, three definitions give three views,
                // and m_activeProductComp becomes the first of them.
                ProductComponent displayedComponentDefinition = null;

                foreach (ProductComponent componentDef in m_activeProductComp.ComponentDefinitions)
                {
                    string relativePath = FolderUtils.GetRelativePath(m_activeFolder, componentDef.DefinitionFileVersion.File);
                    m_titleBar.AddView(relativePath);
                    if (displayedComponentDefinition == null)
                    {
                        displayedComponentDefinition = componentDef;
                    }
                    m_componentDefList[relativePath] = componentDef;
                }

                if (displayedComponentDefinition != null)
                {
                    m_activeProductComp = displayedComponentDefinition;
                }
            }
            else if (m_activeProductComp.Type != ProductComponent.ComponentType.Part || m_activeProductComp.NumComponentDefinitions == 1)
            {
                // Single-view case: any non-part, or a part with exactly one definition, shows its
                // own file path and displays its ComponentDefinition. A part with zero definitions
                // skips both branches, and the component itself is displayed.
                string relativePath = FolderUtils.GetRelativePath(m_activeFolder, productComp.DefinitionFileVersion.File);
                m_titleBar.AddView(relativePath);
                m_activeProductComp = m_activeProductComp.ComponentDefinition;
            }

            // Clearing every flag makes each tab re-activate with the new component the first time
            // it is shown.
            for (int i = 0; i < m_controlPopulated.Length; i++)
            {
                m_controlPopulated[i] = false;
            }

            // Only the visible tab is populated now; the others wait until they are selected.
            ActivateTabControl();
            ExplorerApp.Application.DataChange += new EventHandler<DataChangeEventArgs>(OnDataChange);
        }

        public ICustomizer Customizer
        {
            get
            {
                return ActiveTabControl.Customizer;
            }
        }

        public CommandProviderSet CommandProviders
        {
            get
            {
                return ActiveTabControl.CommandProviders;
            }
        }

        #endregion

        private void Init()
        {
            // Under the designer the mapping is skipped, so the tabs stay unmapped and no flags
            // array is created.
            if (this.DesignMode || (LicenseManager.UsageMode == LicenseUsageMode.Designtime))
                return;
            // Each tab page holds exactly the one control added in InitializeComponent, so index 0
            // is its child.
            m_hashTabDescriptionToControl[TabPageDescriptions.General] = m_generalTabPage.Controls[0];
            m_hashTabDescriptionToControl[TabPageDescriptions.Bom] = m_bomTabPage.Controls[0];
            m_hashTabDescriptionToControl[TabPageDescriptions.WhereUsed] = m_whereUsedTabPage.Controls[0];
            m_hashTabDescriptionToControl[TabPageDescriptions.Viewer] = m_viewTabPage.Controls[0];

            this.m_titleBar.SelectedViewChanged += new EventHandler<SelectedViewChangedEventArgs>(this.m_titleBar_SelectedViewChanged);
            m_titleBar.ShowSingleViewName = true;

            // Four entries, one per tab, matching the enum range 0 to 3.
            m_controlPopulated = new Boolean[m_hashTabDescriptionToControl.Values.Count];
        }

        private bool IsTabPagePopulated(TabPageDescriptions tabPage)
        {
            return m_controlPopulated[(int)tabPage];
        }

        private void ActivateTabControl()
        {
            // Activates the child only if it does not already hold the current component, so
            // switching back and forth between tabs does not reload it.
            if (!IsTabPagePopulated(m_activePage))
            {
                ActiveTabControl.Activate(m_activeProductComp);
                m_controlPopulated[(int)m_activePage] = true;
            }
        }

        private void m_tabControl_SelectedIndexChanged(object sender, EventArgs e)
        {
            // This cast works only while the tab order matches the enum values.
            m_activePage = (TabPageDescriptions)m_tabControl.SelectedIndex;
            ActivateTabControl();
        }

        private void m_titleBar_SelectedViewChanged(object sender, SelectedViewChangedEventArgs e)
        {
            // A name missing from the map yields null, so nothing changes. This happens in the
            // single-view case, where the map is empty. Reselecting the displayed definition is
            // ignored as well.
            ProductComponent newCompDef = (ProductComponent)m_componentDefList[e.Name];
            if (newCompDef != null && m_activeProductComp != newCompDef)
            {
                // Every child is deactivated and unflagged, not just the visible one, so hidden
                // tabs cannot keep showing the previous definition when they are next selected.
                m_activeProductComp = newCompDef;
                // Reset our populated tab array
                for (int i = 0; i < m_controlPopulated.Length; i++)
                {
                    (m_hashTabDescriptionToControl[(TabPageDescriptions)i] as IExplorerControl).Deactivate();
                    m_controlPopulated[i] = false;
                }
                ActivateTabControl();
            }
        }

        private void OnDataChange(object sender, DataChangeEventArgs args)
        {
        }
    }
}
