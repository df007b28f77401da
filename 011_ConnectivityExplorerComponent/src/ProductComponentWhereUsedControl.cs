/*
 * Shows a read-only, multi-select tree of the products that use a given component, plus counts of
 * its direct and total parents. The explorer calls Activate with the selected object, which loads
 * the component and its parent chain into the tree through a TreeListDriver and fills the two
 * count labels; Deactivate empties the tree again. Init, run from the constructor, must come
 * before either, since it creates the driver both use and links it to the selection container that
 * SelectionSet and SelectionProvider expose.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;

using Connectivity.Common;
using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer.Component
{
    /// <summary>
    /// Summary description for ProductComponentWhereUsedControl.
    /// </summary>
    public class ProductComponentWhereUsedControl : System.Windows.Forms.UserControl, IExplorerControl
    {
        /// <summary>
        /// Passed to the TreeListDriver in Init as its service name.
        /// </summary>
        public const string SERVICE_NAME = "ProductComponentViewWhereUsedTreeList";

        #region Member variables

        private System.Windows.Forms.Label m_directParentsLabel;
        private System.Windows.Forms.Label m_totalParentsLabel;
        private System.Windows.Forms.Label m_directParentsValueLabel;
        private System.Windows.Forms.Label m_totalParentsValueLabel;
        private DevExpress.XtraTreeList.TreeList m_whereUsedTreeList;
        private TreeListDriver m_whereUsedTreeListDriver;
        /// <summary>
        /// One container serves as both SelectionSet and SelectionProvider and is handed to the
        /// driver, so tree selections surface through both properties.
        /// </summary>
        private ExplorerSelectionContainer m_whereUsedItemSelectionSet = new ExplorerSelectionContainer();
        /// <summary>
        /// Set by Activate and cleared by Deactivate; stays null when the activated object is not a
        /// ProductComponent.
        /// </summary>
        private ProductComponent m_component = null;
        private System.ComponentModel.IContainer components = null;

        #endregion

        #region Constructors

        public ProductComponentWhereUsedControl()
        {
            InitializeComponent();
            // DesignMode is not yet set inside a constructor, so the LicenseManager check is what
            // keeps the designer from creating the driver.
            if (DesignMode || LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;
            
            Init();
        }
        #endregion

        #region Methods

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
                if (components != null)
                {
                    components.Dispose();
                }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductComponentWhereUsedControl));
            this.m_directParentsLabel = new System.Windows.Forms.Label();
            this.m_totalParentsLabel = new System.Windows.Forms.Label();
            this.m_directParentsValueLabel = new System.Windows.Forms.Label();
            this.m_totalParentsValueLabel = new System.Windows.Forms.Label();
            this.m_whereUsedTreeList = new DevExpress.XtraTreeList.TreeList();
            ((System.ComponentModel.ISupportInitialize)(this.m_whereUsedTreeList)).BeginInit();
            this.SuspendLayout();
            // 
            // m_directParentsLabel
            // 
            resources.ApplyResources(this.m_directParentsLabel, "m_directParentsLabel");
            this.m_directParentsLabel.Name = "m_directParentsLabel";
            // 
            // m_totalParentsLabel
            // 
            resources.ApplyResources(this.m_totalParentsLabel, "m_totalParentsLabel");
            this.m_totalParentsLabel.Name = "m_totalParentsLabel";
            // 
            // m_directParentsValueLabel
            // 
            resources.ApplyResources(this.m_directParentsValueLabel, "m_directParentsValueLabel");
            this.m_directParentsValueLabel.Name = "m_directParentsValueLabel";
            // 
            // m_totalParentsValueLabel
            // 
            resources.ApplyResources(this.m_totalParentsValueLabel, "m_totalParentsValueLabel");
            this.m_totalParentsValueLabel.Name = "m_totalParentsValueLabel";
            // 
            // m_whereUsedTreeList
            // 
            resources.ApplyResources(this.m_whereUsedTreeList, "m_whereUsedTreeList");
            this.m_whereUsedTreeList.Name = "m_whereUsedTreeList";
            this.m_whereUsedTreeList.OptionsBehavior.Editable = false;
            this.m_whereUsedTreeList.OptionsSelection.EnableAppearanceFocusedCell = false;
            this.m_whereUsedTreeList.OptionsSelection.MultiSelect = true;
            // 
            // ProductComponentWhereUsedControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_whereUsedTreeList);
            this.Controls.Add(this.m_totalParentsValueLabel);
            this.Controls.Add(this.m_directParentsValueLabel);
            this.Controls.Add(this.m_totalParentsLabel);
            this.Controls.Add(this.m_directParentsLabel);
            this.Name = "ProductComponentWhereUsedControl";
            ((System.ComponentModel.ISupportInitialize)(this.m_whereUsedTreeList)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private void Init()
        {
            //////////////////////////////////////////////////////////
            // Configure show listing control for bom reverse lookup.
            this.SystemColorsChanged += new EventHandler(UpdateControlStyles);
            // Restyling on VisibleChanged as well as on colour changes applies the bold font the
            // first time the control is shown.
            this.VisibleChanged += new EventHandler(UpdateControlStyles);

            m_whereUsedTreeListDriver = new TreeListDriver(m_whereUsedTreeList, SERVICE_NAME);

            m_whereUsedTreeListDriver.SelectionSet = this.m_whereUsedItemSelectionSet;
        }

        protected void UpdateControlStyles(object sender, EventArgs e)
        {
            // Hidden controls are skipped; VisibleChanged calls this again once the control is
            // shown.
            if (!Visible)
            {
                return;
            }

            // The labels keep their designer font if no icon title font is available; otherwise
            // the two caption labels get a bold copy of it.
            Font controlFont = Connectivity.Common.SystemFonts.IconTitleFont;
            if (controlFont != null)
            {
                m_directParentsLabel.Font = new Font(controlFont, controlFont.Style | FontStyle.Bold);
                m_totalParentsLabel.Font  = new Font(controlFont, controlFont.Style | FontStyle.Bold);
            }
        }

        // counts all ancestors of a component
        private int CountAllParents(ProductComponent prodComp)
        {
            // A fresh table per call, so no relationships are remembered from one count to the
            // next.
            return CountAllParentsHelper(prodComp, new Hashtable());
        }

        // recursive function that returns the TOTAL number of nodes in the tree;
	    // it includes 1 for the root itself
        private int CountAllParentsHelper(ProductComponent prodComp, Hashtable alreadyAddedRelationships)
        {
            // Starts at 1 for prodComp itself, then adds each parent's own subtree total. Each
            // parent-child pair is followed only once per count, which also stops a cycle in the
            // parent lists from recursing forever. Example: A has parents B and C, and B has
            // parent D; D gives 1, B gives 2, C gives 1, so A returns 4.
            int numParents = 1;
            if (prodComp.ParentList != null)
            {
                foreach(ProductComponent prodCompParent in prodComp.ParentList)
                {
                    ProductDependency newDependency = new ProductDependency(prodCompParent.Id, prodComp.Id);
			        // Whether a pair counts as already seen depends on how ProductDependency
			        // compares as a Hashtable key.
			        if( false == alreadyAddedRelationships.Contains(newDependency) )
			        {
				        alreadyAddedRelationships.Add(newDependency, 0);

				        // Count how many parents prodCompParent has, and add that to our count.
				        numParents += CountAllParentsHelper(prodCompParent, alreadyAddedRelationships);
			        }
                }
            }
            return numParents;
        }

        #endregion
        #region IExplorerControl Members

        public Control Control
        {
            get
            {
                return this;
            }
        }

        public void Activate(IExplorerObject bomTreeNode)
        {
            // Any object that is not a ProductComponent leaves m_component null, so the tree is
            // reset but gets no rows and both counts show 0.
            m_component = bomTreeNode as ProductComponent;

            PropertyProvider propertyProvider = new ProductComponentPropertyProvider(CompUtilities.ResourceUtil.GetString("allComponentFields"), true);
            m_whereUsedTreeListDriver.SetContext(propertyProvider, null, true);
            m_whereUsedTreeListDriver.EmptyGridMessage = CompUtilities.ResourceUtil.GetString("ProductViewEmptyGridMessage");

            if( m_component != null )
            {
                ProductComponentUtils.AddWithParentsToTreeListDriver(m_whereUsedTreeListDriver, m_component);
            }

            // Metadata is reset after the objects are added and before Apply draws the tree.
            m_whereUsedTreeListDriver.Customizer.State.ResetMetaData();

            m_whereUsedTreeListDriver.Apply();


            //////////////////////////////////////////////////////////
            // Update parent counting labels.
            ArrayList parentList = (m_component != null) ? m_component.ParentList : null;
            int directParents = (parentList != null) ? parentList.Count : 0;
            // One is subtracted because the helper counts the component itself; in the example
            // above, A shows 3 total parents.
            int totalParents = (m_component != null) ? CountAllParents(m_component) - 1 : 0;

            m_directParentsValueLabel.Text = directParents.ToString();
            m_totalParentsValueLabel.Text = totalParents.ToString();

        }

        public void Deactivate()
        {
            // Cleared before the tree so the control holds no component even if ClearObjects
            // throws.
            m_component = null;

            try
            {
                m_whereUsedTreeListDriver.ClearObjects();
            }
            catch (Exception)
            {
                // tolerate both cases: 1) during logoff, ClearObects should always throw an exception: they data source is not available
	            //                      2) we may not have gotten an opportunity to activate this control
            }
        }


        public ExplorerSelectionSet SelectionSet
        {
            get
            {
                return m_whereUsedItemSelectionSet;
            }
        }

        public ISelectionProvider SelectionProvider
        {
            get
            {
                return m_whereUsedItemSelectionSet;
            }
        }

        public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public ICustomizer Customizer
        {
            get
            {
                return m_whereUsedTreeListDriver.Customizer;
            }
        }

        public CommandProviderSet CommandProviders
        {
            get
            {
                return m_whereUsedTreeListDriver.DefaultProviderSet;
            }
        }

        #endregion
    }
}
