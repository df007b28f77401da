namespace Connectivity.Explorer.Component
{
    partial class ProductComponentBOMControl
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductComponentBOMControl));
            this.m_bomTreeList = new DevExpress.XtraTreeList.TreeList();
            ((System.ComponentModel.ISupportInitialize)(this.m_bomTreeList)).BeginInit();
            this.SuspendLayout();
            // 
            // m_bomTreeList
            // 
            resources.ApplyResources(this.m_bomTreeList, "m_bomTreeList");
            this.m_bomTreeList.Name = "m_bomTreeList";
            this.m_bomTreeList.OptionsBehavior.Editable = false;
            this.m_bomTreeList.OptionsSelection.EnableAppearanceFocusedCell = false;
            this.m_bomTreeList.OptionsSelection.MultiSelect = true;
            // 
            // ProductComponentBOMControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.m_bomTreeList);
            this.Name = "ProductComponentBOMControl";
            ((System.ComponentModel.ISupportInitialize)(this.m_bomTreeList)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private DevExpress.XtraTreeList.TreeList m_bomTreeList;
    }
}
