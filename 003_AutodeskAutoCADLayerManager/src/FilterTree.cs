/*
 * Shows the manager's layer filter hierarchy as a tree and keeps the two in step in both
 * directions. WireEvents must run before InitializeTree, which builds the tree from the root
 * filter proxy and selects the current filter. After that, the manager's add, remove and
 * current-filter events update the nodes, and selecting a node sets the manager's current filter.
 * Each node's Tag holds its LayerFilterProxy, and the proxy links back to its node. Renames, layer
 * lists dropped onto group nodes and the Delete key are also handled here.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class FilterTree : MultiTreeView
	{
		/// <summary>
		/// Win32 paint message; WndProc uses it to apply a deferred node text update.
		/// </summary>
		private const int WM_PAINT = 0x0F;

		private LayerViewManager mgr_ = null;
		/// <summary>
		/// Set only while Remove runs, so the selection change caused by a removal is not pushed to
		/// the manager as a new current filter.
		/// </summary>
		private bool removingChild_ = false;
		/// <summary>
		/// True from an accepted label edit start until its commit; while set, ProcessDialogKey
		/// leaves the Delete key to the edit box.
		/// </summary>
		private bool inLabelEdit_ = false;
		/// <summary>
		/// Node whose text is reloaded from its proxy's name at the next paint after a rename
		/// commits.
		/// </summary>
		private TreeNode nodeToBeUpdated_ = null;

		internal FilterTree()
		{
		}

		internal System.Windows.Forms.Form ParentForm
		{
			get
			{
				// The grandparent control is cast to Form, so this throws InvalidCastException if
				// the control sits anywhere else.
				return (System.Windows.Forms.Form)Parent.Parent;
			}
		}

		internal void WireEvents(LayerViewManager mgr, ImageList imageList)
		{
			mgr_ = mgr;

			this.ImageList = imageList;
	
			mgr_.FilterAdded += new LayerViewManager.AddFilterEventHandler(this.OnFilterAdded);
			mgr_.FilterRemoved += new LayerViewManager.RemoveFilterEventHandler(this.OnFilterRemoved);
			mgr_.CurrentFilterChanged += new LayerViewManager.CurrentFilterChangedEventHandler(this.OnCurrentFilterChanged);
		}

		internal void InitializeTree()
		{
			// A null parent together with the root proxy makes AddSubtree clear the tree and
			// rebuild it from the root down.
			this.AddSubtree(null, mgr_.RootFilterProxy, null);
			this.SelectedNode = FindNode(null, mgr_.CurrentFilterProxy);
		}

		/// <summary>
		/// Depth-first pre-order search for the node whose Tag is f. A null node means every
		/// top-level node is searched, and null comes back when nothing matches.
		/// </summary>
		private TreeNode FindNode(TreeNode node, LayerFilterProxy f)
		{
			TreeNode n = null;

			if (node == null)
			{
				foreach (TreeNode n2 in this.Nodes)
				{
					if ((n = FindNode(n2, f)) != null)
					{
						return n;
					}
				}
			}
			else
			{
				if ((LayerFilterProxy)node.Tag == f)
				{
					return node;
				}

				foreach (TreeNode n3 in node.Nodes)
				{
					if ((n = FindNode(n3, f)) != null)
					{
						return n;
					}
				}
			}

			return n;
		}

		private TreeNode AddNode(TreeNodeCollection nodes, LayerFilterProxy child)
		{
			// Returning null also makes AddSubtree skip every filter nested under this one.
			if (child.RealFilter.IsProxy)
			{
				// We will not show proxy filters in the Filters tab.
				return null;
			}

			int index, selectedIndex;
            mgr_.GetImages(child.RealFilter, this.ImageList, out index, out selectedIndex);
			
			TreeNode newNode = new TreeNode((string)child.Name, index, selectedIndex);
			newNode.Tag = child;
			
			// The back-link lets the proxy's Name setter update this node's text directly.
			child.TreeNode = newNode;

			nodes.Add(newNode);
			return newNode;
		}

		/// <summary>
		/// parentHint lets recursive calls pass the node just created instead of searching the
		/// whole tree for it; a null hint falls back to FindNode on parent.
		/// </summary>
		private TreeNode AddSubtree(LayerFilterProxy parent, LayerFilterProxy child, TreeNode parentHint)
		{
			TreeNode p = parentHint;
			if (p == null)
			{
				p = FindNode(null, parent);
			}

			TreeNode n;

			if (p == null)
			{
				if (child == mgr_.RootFilterProxy)
				{
					this.Nodes.Clear();
					n = AddNode(this.Nodes, child);
					n.Expand();
				}
				else
				{
					// This shouldn't happen.
					throw new System.ArgumentException();
				}
			}
			else
			{
				n = AddNode(p.Nodes, child);
			}
			
			if (n != null)
			{
				// The returned node n can be null in the case that
				// the real filter is a proxy filter.
				foreach(LayerFilter f in child.RealFilter.NestedFilters)
				{
					// Recurses with n as the hint. For nested filters A and B, where A holds C,
					// the nodes are added in the order A, C, then B.
					AddSubtree(child, mgr_.MapFilterToProxy(f), n);
				}
			}

			return n;
		}

		private void OnFilterAdded(object sender, LayerViewManager.FilterOperationEventArgs e)
		{
			TreeNode n = AddSubtree(e.Parent, e.Child, null);

			// Expanding the parent makes the new node visible; a top-level node has no parent, so
			// it is expanded itself.
			if (n.Parent != null)
			{
				n.Parent.Expand();
			}
			else
			{
				n.Expand();
			}
		}

		private void OnFilterRemoved(object sender, LayerViewManager.FilterOperationEventArgs e)
		{
			TreeNode n = FindNode(null, e.Child);
			TreeNode p = n.Parent;

			if (p == null)
			{
				// Removing an immediate child of the root node.
				this.Remove(this.Nodes, n);
			}
			else
			{
				this.Remove(n.Parent.Nodes, n);
			}
		}

		internal void Remove(TreeNodeCollection nodes, TreeNode node)
		{
			try
			{
				this.removingChild_ = true;
				nodes.Remove(node);
			}
			finally
			{
				this.removingChild_ = false;
			}
		}

		private void OnCurrentFilterChanged(object sender, LayerViewManager.CurrentFilterChangedEventArgs e)
		{
			this.SelectedNode = FindNode(null, e.Current);
		}

		protected override void OnAfterSelect(TreeViewEventArgs e)
		{
			// Skipped during Remove, because removing the selected node moves the selection
			// without the user picking a filter.
			if (!this.removingChild_)
			{
				mgr_.CurrentFilterProxy = (LayerFilterProxy)e.Node.Tag;
			}

			base.OnAfterSelect (e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			if ((e.Button & System.Windows.Forms.MouseButtons.Middle) == System.Windows.Forms.MouseButtons.Middle
				|| (e.Button & System.Windows.Forms.MouseButtons.Right) == System.Windows.Forms.MouseButtons.Right)
			{
				TreeNode node = this.GetNodeAt(e.X, e.Y);
			
				// A middle or right click moves the selection only when exactly one node is
				// selected, so a multi-selection survives for the context menu.
				if (node != null && this.SelectedNode != node && this.SelectedNodes.Count == 1)
				{
					this.SelectedNode = node;
				}
			}

			base.OnMouseDown (e);
		}

		protected override void OnBeforeLabelEdit(NodeLabelEditEventArgs e)
		{
			LayerFilterProxy filter = (LayerFilterProxy)e.Node.Tag;
			if (!filter.RealFilter.AllowRename)
				e.CancelEdit = true;

			// Base handlers run after the rename check and may cancel as well, so inLabelEdit_ is
			// set only if the edit still goes ahead.
			base.OnBeforeLabelEdit (e);

			if (!e.CancelEdit)
				inLabelEdit_ = true;
		}

		protected override void OnAfterLabelEdit(NodeLabelEditEventArgs e)
		{
			base.OnAfterLabelEdit (e);
			
			if (!e.CancelEdit)
			{
				// Label is null when the user leaves the text unchanged, so there is no name to
				// store.
				if (e.Label != null)
				{
					LayerFilterProxy filter = (LayerFilterProxy)e.Node.Tag;

					// A rejected name cancels the edit, and the node keeps its old text.
					if (!filter.ValidateName(e.Label))
					{
						e.CancelEdit = true;
						return;
					}

					// We don't want to update the name here as this could fail due to the fact
					// that the filter may now be sorted into a different position in the tree
					// and th new handle of this node object will be different.
					//
					filter.Name = e.Label;
					// WndProc rewrites this node's text from the stored name at the next WM_PAINT.
					nodeToBeUpdated_ = e.Node;
				}

				inLabelEdit_ = false;
			}
		}

		protected override void WndProc(ref System.Windows.Forms.Message m)
		{
			if (m.Msg == WM_PAINT && nodeToBeUpdated_ != null)
			{
				TreeNode n = nodeToBeUpdated_;
				// The field is cleared before Text is set, so a paint raised by that change does
				// not update the node again.
				nodeToBeUpdated_ = null;
				
				n.Text = (string)((LayerFilterProxy)n.Tag).Name;
			}

			base.WndProc (ref m);
		}

		protected override void OnDragOver(DragEventArgs drgevent)
		{
			base.OnDragOver (drgevent);

			// The X, Y in drgevent are in screen coordinates.
			//
			Point clientPoint = this.PointToClient(new Point(drgevent.X, drgevent.Y));
			TreeNode node = this.GetNodeAt(clientPoint);

			// Only nodes that wrap a LayerGroup accept drops; they are highlighted and get Move,
			// and any other target gets None.
			if (node != null && ((LayerFilterProxy)node.Tag).RealFilter as LayerGroup != null)
			{
				this.HighlightedNode = node;
				drgevent.Effect = DragDropEffects.Move;
			}
			else
			{
				this.HighlightedNode = null;
				drgevent.Effect = DragDropEffects.None;
			}
		}

		protected override void OnDragLeave(EventArgs e)
		{
			this.HighlightedNode = null;

			base.OnDragLeave (e);
		}

		protected override void OnDragDrop(DragEventArgs drgevent)
		{
			base.OnDragDrop (drgevent);
			this.HighlightedNode = null;

			Cursor cursorBackup = Cursor.Current;
			try
			{
				Cursor.Current = Cursors.WaitCursor;

				Point clientPoint = this.PointToClient(new Point(drgevent.X, drgevent.Y));
				TreeNode node = this.GetNodeAt(clientPoint);

				if (node != null)
				{
					LayerFilterProxy filter = (LayerFilterProxy)node.Tag;
					LayerGroup group = filter.RealFilter as LayerGroup;
					if (group != null)
					{
						// The drag data is read as an ArrayList. A missing list ends the loop at
						// once, and items that are not LayerRecord are skipped.
						ArrayList layers = (ArrayList)drgevent.Data.GetData(typeof(ArrayList));
						for (int i = 0; layers != null && i < layers.Count; i++)
						{
							LayerRecord lr = layers[i] as LayerRecord;
							if (lr != null)
							{
								group.LayerIds.Add (lr.RealLayer.ObjectId);
								// Invalidating after each added layer makes the proxy remerge its
								// shared property values when next read.
								filter.Invalidate();
							}
						}
					}
				}
			}
			finally
			{
				Cursor.Current = cursorBackup;
			}
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyData == Keys.F2 && this.SelectedNode != null)
			{
				this.SelectedNode.BeginEdit();
			}

			base.OnKeyDown(e);
		}

		/// <summary>
		/// Depth-first search through every level below nodes, comparing nodes by reference.
		/// </summary>
		private bool Contains(TreeNodeCollection nodes, TreeNode node)
		{
			foreach (TreeNode n in nodes)
			{
				if (n == node)
				{
					return true;
				}
				
				if (Contains(n.Nodes, node))
				{
					return true;
				}
			}

			return false;
		}

		public bool Contains(TreeNode node)
		{
			return Contains(this.Nodes, node);
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			// Masking with KeyCode drops modifier keys, so Shift+Delete is caught too. The key is
			// consumed even when the delete menu item is disabled.
			if ((keyData & Keys.KeyCode) ==  Keys.Delete && !this.inLabelEdit_)
			{
				// Intercept the Delete key press
				MainForm form = (MainForm)this.FindForm();
				if (form.ID_MENUITEM_TREECTX_DELETE.Enabled)
				{
					form.ID_MENUITEM_TREECTX_DELETE.PerformClick();
				}
				return true;
			}

			return base.ProcessDialogKey (keyData);
		}
	}
}
