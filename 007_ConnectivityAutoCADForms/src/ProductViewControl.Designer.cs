namespace Connectivity.AutoCAD.Forms
{
    partial class ProductViewControl
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label m_propertyLabel;
        private DevExpress.XtraGrid.GridControl m_propertyGridControl;
        private DevExpress.XtraGrid.Views.Grid.GridView m_propertyGridView;
        private DevExpress.XtraGrid.Columns.GridColumn m_nameGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn m_valueGridColumn;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductViewControl));
            this.m_propertyLabel = new System.Windows.Forms.Label();
            this.m_propertyGridControl = new DevExpress.XtraGrid.GridControl();
            this.m_propertyGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.m_nameGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.m_valueGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            ((System.ComponentModel.ISupportInitialize)(this.m_propertyGridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_propertyGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // m_propertyLabel
            // 
            resources.ApplyResources(this.m_propertyLabel, "m_propertyLabel");
            this.m_propertyLabel.Name = "m_propertyLabel";
            // 
            // m_propertyGridControl
            // 
            resources.ApplyResources(this.m_propertyGridControl, "m_propertyGridControl");
            this.m_propertyGridControl.EmbeddedNavigator.Name = "";
            this.m_propertyGridControl.MainView = this.m_propertyGridView;
            this.m_propertyGridControl.Name = "m_propertyGridControl";
            // 
            // m_propertyGridView
            // 
            this.m_propertyGridView.GridControl = this.m_propertyGridControl;
            this.m_propertyGridView.Name = "m_propertyGridView";
            this.m_propertyGridView.OptionsMenu.EnableColumnMenu = false;
            this.m_propertyGridView.OptionsMenu.EnableFooterMenu = false;
            this.m_propertyGridView.OptionsMenu.EnableGroupPanelMenu = false;
            // 
            // m_nameGridColumn
            // 
            resources.ApplyResources(this.m_nameGridColumn, "m_nameGridColumn");
            this.m_nameGridColumn.Name = "m_nameGridColumn";
            this.m_nameGridColumn.OptionsColumn.AllowMove = true;
            this.m_nameGridColumn.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.True;
            this.m_nameGridColumn.OptionsColumn.AllowSize = true;
            this.m_nameGridColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.True;
            this.m_nameGridColumn.OptionsColumn.AllowFocus = true;
            this.m_nameGridColumn.OptionsColumn.ShowInCustomizationForm = true;
            this.m_nameGridColumn.OptionsColumn.AllowEdit = false;
            this.m_nameGridColumn.OptionsColumn.ReadOnly = true;
            this.m_nameGridColumn.VisibleIndex = 0;
            // 
            // m_valueGridColumn
            // 
            resources.ApplyResources(this.m_valueGridColumn, "m_valueGridColumn");
            this.m_valueGridColumn.Name = "m_valueGridColumn";
            this.m_valueGridColumn.OptionsColumn.AllowMove = true;
            this.m_valueGridColumn.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.True;
            this.m_valueGridColumn.OptionsColumn.AllowSize = true;
            this.m_valueGridColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.True;
            this.m_valueGridColumn.OptionsColumn.AllowFocus = true;
            this.m_valueGridColumn.OptionsColumn.ShowInCustomizationForm = true;
            this.m_valueGridColumn.OptionsColumn.AllowEdit = false;
            this.m_valueGridColumn.OptionsColumn.ReadOnly = true;
            this.m_valueGridColumn.VisibleIndex = 1;
            // 
            // ProductViewControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.Controls.Add(this.m_propertyLabel);
            this.Controls.Add(this.m_propertyGridControl);
            this.Name = "ProductViewControl";
            resources.ApplyResources(this, "$this");
            this.Load += new System.EventHandler(this.ProductViewControl_Load);
            ((System.ComponentModel.ISupportInitialize)(this.m_propertyGridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_propertyGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
