/*
 * Tree view that lets several nodes be selected with Ctrl-click, Shift-click and Ctrl+A. It keeps
 * them in its own list and paints them with highlight colors. selectedNodes_ is the shared state:
 * SelectNode adds or removes a node and recolors it, UnselectNodes clears the list, and a normal
 * selection resets it to the single chosen node. Escape and losing focus clear the selection. When
 * more than one node is selected, a right-click shows the context menu without passing the click
 * to the native tree, so the selection is kept.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class MultiTreeView : TreeView
	{

		const int WM_RBUTTONDOWN = 0x204;
		const int WM_CONTEXTMENU = 0x7B;

		private ArrayList selectedNodes_ = new ArrayList();
		private System.ComponentModel.Container components;
		private TreeNode highlightedNode_;
		private bool keyHandled_;

		public MultiTreeView(IContainer container)
		{
			container.Add(this);

			//
			// Required for Windows.Forms Class Composition Designer support
			//
			InitializeComponent();
		}

		public MultiTreeView()
		{
			//
			// Required for Windows.Forms Class Composition Designer support
			//
			InitializeComponent();
		}

		[System.Runtime.InteropServices.DllImport("user32.dll")]
		private static extern IntPtr SendMessage (IntPtr handle, int msg, IntPtr wParam, IntPtr lParam);
	
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose (disposing);
		}

		/// <summary>
		/// A single highlight separate from the selection. Setting a new node restores the previous
		/// node's colors; setting the same node does nothing.
		/// </summary>
		public TreeNode HighlightedNode
		{
			get {return highlightedNode_;}
			set 
			{
				if (highlightedNode_ != value)
				{
					if (highlightedNode_ != null)
					{
						HighlightNode(highlightedNode_, false);
					}
					highlightedNode_ = value;
					if (highlightedNode_ != null)
					{
						HighlightNode (highlightedNode_, true);
					}
				}
			}
		}

		public ICollection SelectedNodes
		{
			get 
			{ 
				// Reading this adds the tree's own SelectedNode if it is missing, so the getter
				// can grow the list; it never returns null.
				if (SelectedNode != null && !selectedNodes_.Contains (SelectedNode))
				{
					selectedNodes_.Add (SelectedNode);
				}
				return selectedNodes_;
			}
		}

		private bool IsNodeSelected(TreeNode node)
		{
			return selectedNodes_.Contains(node);
		}
		
		private void UnselectNodes()
		{
			if (SelectedNodes != null && SelectedNodes.Count > 0)
			{
				// Walks backwards because SelectNode(false) removes each entry from the list being
				// walked.
				for (int i = selectedNodes_.Count-1; i >= 0; i--)
				{
					SelectNode((TreeNode)selectedNodes_[i], false);
				}
			}
		}

		private void HighlightNode(TreeNode tn, bool highlight)
		{
			if (highlight)
			{
				tn.BackColor = SystemColors.Highlight;
				tn.ForeColor = SystemColors.HighlightText;
			}
			else
			{
				// Unhighlighting restores the tree's own colors, not any colors the node had
				// before.
				tn.BackColor = this.BackColor;
				tn.ForeColor = this.ForeColor;
			}
		}

		private void SelectNode(TreeNode tn, bool bSelect)
		{
			HighlightNode(tn, bSelect);
			if (bSelect)
			{
				if (!selectedNodes_.Contains(tn))
				{
					selectedNodes_.Add(tn);
				}
			}
			else
			{
				selectedNodes_.Remove(tn);
			}
		}

		protected override void OnAfterSelect(TreeViewEventArgs e)
		{
			// A plain selection replaces the whole multi-selection with just the new node.
			UnselectNodes();
			SelectNode(e.Node, true);

			base.OnAfterSelect (e);
		}

		/// <summary>
		/// Walks through siblings to select any nodes between a and b.  No side effects if a  and b are unrelated.
		/// </summary>
		/// 
		private void SelectBetween(TreeNode a, TreeNode b)
		{
			TreeNode floating = a;
			TreeNode target = b;
			// First tries to reach b by walking visible nodes down from a, then tries a from b.
			// Example: visible A, B, C, D with a=D and b=B; the first pass never reaches B, the
			// second selects B, C and D.
			for(int i =0;i<2;i++)
			{
				for (TreeNode tn = floating; tn != null; tn = tn.NextVisibleNode)
				{
					if (tn == target)
					{
						tn = floating;
						while (tn != target)
						{
							SelectNode(tn, true);
							tn = tn.NextVisibleNode;
						}
						SelectNode(target, true);
						return;
					}
				}
				floating = b;
				target = a;
			}
		}

		protected override void OnBeforeSelect (TreeViewCancelEventArgs e)
		{
			if (e.Action == TreeViewAction.ByMouse)
			{
				bool ctrl = 0 != (Control.ModifierKeys & Keys.Control);
				if (ctrl)
				{
					// Ctrl-click toggles the node and cancels the native selection, so
					// SelectedNode stays the anchor for a later Shift-click.
					e.Cancel = true;
					SelectNode(e.Node, !IsNodeSelected(e.Node));
					return;
				}
				else
				{
					bool shift = 0 != (Control.ModifierKeys & Keys.Shift);
					if (shift)
					{
						// Shift-click also cancels the native selection, clears the list, then
						// selects the range from the current native node.
						e.Cancel = true;
						UnselectNodes();
						SelectBetween(SelectedNode, e.Node);
					}
				}
			}
			
			base.OnBeforeSelect(e);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			// The flag is remembered so that OnKeyPress can also suppress the character produced
			// by Escape or Ctrl+A.
			keyHandled_ = false;
			switch (e.KeyCode)
			{
				case Keys.Escape:
				{
					UnselectNodes();
					keyHandled_ = e.Handled = true;
					break;
				}

				case Keys.A:
				{
					if (e.Control)
					{
						// Ctrl+A selects every visible node, starting from the first root node.
						for (TreeNode tn = Nodes.Count > 0 ? Nodes[0] : null; tn != null; tn = tn.NextVisibleNode)
						{
							SelectNode(tn, true);
						}
						keyHandled_ = e.Handled = true;
					}
					break;
				}
			}
			base.OnKeyDown(e);
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			e.Handled = keyHandled_;
			base.OnKeyPress (e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			UnselectNodes();
			base.OnLostFocus (e);
		}

		protected override bool IsInputKey(Keys keyData)
		{
			if (keyData == Keys.Escape)
			{
				// Escape counts as an input key only while more than one node is selected, so it
				// reaches OnKeyDown; with one node it behaves as usual.
				if (SelectedNodes.Count > 1)
				{
					return true;
				}
			}

			return base.IsInputKey(keyData);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		protected override void WndProc(ref Message m)
		{
			// With more than one node selected, the right-button-down message is not passed to the
			// base, so the native tree does not change the selection.
			if (m.Msg == WM_RBUTTONDOWN && SelectedNodes.Count > 1)
			{
				// lParam packs client x in the low word and y in the high word. WM_CONTEXTMENU
				// takes screen coordinates packed the same way; the menu is shown there directly.
				int x = m.LParam.ToInt32() & 0xffff;
				// Example: lParam 0x00320014 gives x=20 and y=50.
				int y = m.LParam.ToInt32() >> 16;
				Point topLeftScreen = PointToScreen(new Point(x, y));
				// Without a context menu the click is simply swallowed.
				if (ContextMenu != null)
					ContextMenu.Show(this, PointToClient(topLeftScreen));
			}
			else
			{
				base.WndProc (ref m);
			}
		}
	}
}
