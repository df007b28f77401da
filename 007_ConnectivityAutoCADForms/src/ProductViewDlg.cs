/*
 * Dialog that shows a tree list and a product view control side by side in a split container. It
 * hands the tree, the product data model and the vault path to the control, then initializes the
 * control. The Close button and the control's open-menu event both close the dialog through one
 * handler. GetSelectedFile reads the chosen file name back from the control.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;

using TreeList = DevExpress.XtraTreeList.TreeList;
using Connectivity.Common;//for CommonDialog


namespace Connectivity.AutoCAD.Forms
{
    public partial class ProductViewDlg : Connectivity.Common.CommonDialog
    {
        private TreeList productViewList;
        private DevExpress.XtraGrid.GridControl propertyGridControl;

        public ProductViewDlg(Explorer.Component.ProductDataModel prodModel, string hostVaultPath)
        {
            Util.FixFPU();
            InitializeComponent();

            m_splitContainer.Panel1.Controls.Add(this.m_treeList);
            m_splitContainer.Panel2.Controls.Add(m_productViewControl);
            // Brings each control to the front of its panel's z-order.
            this.m_treeList.BringToFront();
            this.m_productViewControl.BringToFront();

            // The tree, model and path are set first, so the control already has its data when
            // Init runs.
            this.m_productViewControl.SetControlData(this.m_treeList, prodModel, hostVaultPath);
            this.m_productViewControl.Init();

            this.productViewList = this.m_productViewControl.GetProductViewList();
            this.propertyGridControl = this.m_productViewControl.GetPropertyView();


            // Choosing open in the product view closes the dialog the same way the Close button
            // does.
            this.m_productViewControl.OpenMenuItemClick += new EventHandler(m_productViewControl_OpenMenuItemClick);

            Util.SetFlatStyleSystem(this);
            this.HelpKeyword = "ID_ProductView.htm";
        }

        private void m_productViewControl_OpenMenuItemClick(object sender, EventArgs e)
        {
            this.m_Close_Click(sender, e);
        }

        private void m_Close_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        public string GetSelectedFile()
        {
            return this.m_productViewControl.GetSelectedFileName();
        }

        private void m_splitContainer_MouseUp(object sender, MouseEventArgs e)
        {
            SplitContainer cont = sender as SplitContainer;

            // Capture is true when this mouse-up ends a drag held by the container. Only then does
            // keyboard focus move to the second panel.
            if (cont.Capture)
            {
                cont.Panel2.Focus();
            }
        }
    }
}
