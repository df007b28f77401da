using System;
using System.Windows.Forms;
using System.ComponentModel;

namespace Connectivity.AutoCAD.Forms
{
	partial class HierarchyTreeView
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private ToolTip m_toolTip;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && ( components != null ) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.m_treeView = new System.Windows.Forms.TreeView();
			this.m_toolTip = new System.Windows.Forms.ToolTip( this.components );
			this.SuspendLayout();
			// 
			// m_treeView
			// 
			this.m_treeView.CheckBoxes = true;
			this.m_treeView.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_treeView.ImageIndex = -1;
			this.m_treeView.Location = new System.Drawing.Point( 0, 0 );
			this.m_treeView.Name = "m_treeView";
			this.m_treeView.SelectedImageIndex = -1;
			this.m_treeView.Size = new System.Drawing.Size( 208, 192 );
			this.m_treeView.TabIndex = 0;
			this.m_treeView.AfterCheck += new System.Windows.Forms.TreeViewEventHandler( this.OnTreeViewAfterCheck );
			this.m_treeView.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler( this.m_treeView_BeforeSelect );
			this.m_treeView.BeforeCheck += new System.Windows.Forms.TreeViewCancelEventHandler( this.m_treeView_BeforeCheck );
			// 
			// HierarchyTreeView
			// 
			this.Controls.Add( this.m_treeView );
			this.Name = "HierarchyTreeView";
			this.Size = new System.Drawing.Size( 208, 192 );
			this.Load += new EventHandler(HierarchyTreeView_Load);
			this.ResumeLayout( false );
		}
	}
}
