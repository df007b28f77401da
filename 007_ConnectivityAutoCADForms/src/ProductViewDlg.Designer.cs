namespace Connectivity.AutoCAD.Forms
{
    partial class ProductViewDlg
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductViewDlg));
            this.m_splitContainer = new System.Windows.Forms.SplitContainer();
            this.m_treeList = new DevExpress.XtraTreeList.TreeList();
            this.m_productViewControl = new ProductViewControl();
            this.m_Close = new System.Windows.Forms.Button();
            this.m_splitContainer.Panel1.SuspendLayout();
            this.m_splitContainer.Panel2.SuspendLayout();
            this.m_splitContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_treeList)).BeginInit();
            this.SuspendLayout();
            // 
            // m_splitContainer
            // 
            resources.ApplyResources(this.m_splitContainer, "m_splitContainer");
            this.m_splitContainer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.m_splitContainer.Name = "m_splitContainer";
            // 
            // m_splitContainer.Panel1
            // 
            this.m_splitContainer.Panel1.Controls.Add(this.m_treeList);
            this.m_helpProviderDialog.SetShowHelp(this.m_splitContainer.Panel1, ((bool)(resources.GetObject("m_splitContainer.Panel1.ShowHelp"))));
            // 
            // m_splitContainer.Panel2
            // 
            this.m_splitContainer.Panel2.Controls.Add(this.m_productViewControl);
            this.m_helpProviderDialog.SetShowHelp(this.m_splitContainer.Panel2, ((bool)(resources.GetObject("m_splitContainer.Panel2.ShowHelp"))));
            this.m_helpProviderDialog.SetShowHelp(this.m_splitContainer, ((bool)(resources.GetObject("m_splitContainer.ShowHelp"))));
            this.m_splitContainer.MouseUp += new System.Windows.Forms.MouseEventHandler(this.m_splitContainer_MouseUp);
            // 
            // m_treeList
            // 
            resources.ApplyResources(this.m_treeList, "m_treeList");
            this.m_treeList.Name = "m_treeList";
            this.m_helpProviderDialog.SetShowHelp(this.m_treeList, ((bool)(resources.GetObject("m_treeList.ShowHelp"))));
            // 
            // m_productViewControl
            // 
            resources.ApplyResources(this.m_productViewControl, "m_productViewControl");
            this.m_productViewControl.Name = "m_productViewControl";
            this.m_helpProviderDialog.SetShowHelp(this.m_productViewControl, ((bool)(resources.GetObject("m_productViewControl.ShowHelp"))));
            // 
            // m_Close
            // 
            resources.ApplyResources(this.m_Close, "m_Close");
            this.m_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.m_Close.Name = "m_Close";
            this.m_helpProviderDialog.SetShowHelp(this.m_Close, ((bool)(resources.GetObject("m_Close.ShowHelp"))));
            this.m_Close.UseVisualStyleBackColor = true;
            this.m_Close.Click += new System.EventHandler(this.m_Close_Click);
            // 
            // ProductViewDlg
            // 
            this.AcceptButton = this.m_Close;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.CancelButton = this.m_Close;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.m_Close);
            this.Controls.Add(this.m_splitContainer);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.m_helpProviderDialog.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "ProductViewDlg";
            this.PersistLocation = true;
            this.m_helpProviderDialog.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.m_splitContainer.Panel1.ResumeLayout(false);
            this.m_splitContainer.Panel2.ResumeLayout(false);
            this.m_splitContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_treeList)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer m_splitContainer;
        public ProductViewControl m_productViewControl;
        private DevExpress.XtraTreeList.TreeList m_treeList;
        private System.Windows.Forms.Button m_Close;
    }
}
