/*
 * Hosts a read-only, multi-select DevExpress tree list that shows a product component together
 * with its child components. A TreeListDriver set up once at runtime binds the tree to a shared
 * selection container. Activate rebuilds the column context and rows for the given component, and
 * Deactivate empties it. The driver's customizer and command providers are passed straight through
 * to the explorer host.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.Drawing.Design;

using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer.Component
{
    public partial class ProductComponentBOMControl : UserControl, IExplorerControl
    {
        private ExplorerSelectionContainer m_bomSelectionSet = new ExplorerSelectionContainer();
        private TreeListDriver m_bomTreeListDriver;
        private ProductComponent m_component;

        public ProductComponentBOMControl()
        {
            InitializeComponent();
            Init();
        }

        private void Init()
        {
            // DesignMode is still false inside a constructor, so the LicenseManager check also
            // catches designer hosting; in that case the driver stays null.
            if (this.DesignMode || LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            m_bomTreeListDriver = new TreeListDriver(m_bomTreeList, "BOM TreeList");
            m_bomTreeListDriver.SelectionSet = m_bomSelectionSet;
            m_bomTreeListDriver.EmptyGridMessage = CompUtilities.ResourceUtil.GetString("ProductViewEmptyGridMessage");
        }

        #region IExplorerControl Members

        public Control Control
        {
            get { return this; }
        }

        public void Activate(IExplorerObject bomTreeNode)
        {
            // Any object that is not a ProductComponent becomes null here, which leaves the tree
            // with columns but no rows.
            m_component = bomTreeNode as ProductComponent;

            PropertyProvider propertyProvider = new ProductComponentPropertyProvider(CompUtilities.ResourceUtil.GetString("allComponentFields"), true);
            // The context and the customizer metadata are reset before rows are added, so columns
            // from an earlier component do not carry over.
            m_bomTreeListDriver.SetContext(propertyProvider, null, true);
            m_bomTreeListDriver.Customizer.State.ResetMetaData();

            if (m_component != null)
            {
                ProductComponentUtils.AddWithChildrenToTreeListDriver(m_bomTreeListDriver, m_component);
            }

            // Apply runs even when no rows were added, so the empty-grid message can show.
            m_bomTreeListDriver.Apply();
        }

        public void Deactivate()
        {
            m_component = null;
            try
            {
                // Errors while clearing are swallowed, so switching away from this view cannot
                // fail.
                m_bomTreeListDriver.ClearObjects();
            }
            catch (Exception)
            {
            }
        }

        public ExplorerSelectionSet SelectionSet
        {
            get
            {
                // The same container backs both SelectionSet and SelectionProvider, so both report
                // what the tree driver selects.
                return m_bomSelectionSet;
            }
        }

        public ISelectionProvider SelectionProvider
        {
            get
            {
                return m_bomSelectionSet;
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
                return m_bomTreeListDriver.Customizer;
            }
        }

        public CommandProviderSet CommandProviders
        {
            get
            {
                return m_bomTreeListDriver.DefaultProviderSet;
            }
        }

        #endregion
    }
}
