// Stand-in for DevExpress.XtraTreeList.TreeList (multi-column tree list control), working over the WinForms TreeView.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
	public enum TreeListState
	{
		Regular,
		Editing
	}

	public enum HitInfoType
	{
		None,
		Cell,
		Button
	}

	/// <summary>Filter options of a tree list (named by callers only).</summary>
	public class TreeListFilterOptions
	{
	}

	public class TreeListHitInfo
	{
		public HitInfoType HitInfoType { get; internal set; }
		public TreeListNode Node { get; internal set; }
	}

	public class FocusedNodeChangedEventArgs : EventArgs
	{
		public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node)
		{
			OldNode = oldNode;
			Node = node;
		}

		public TreeListNode OldNode { get; private set; }
		public TreeListNode Node { get; private set; }
	}

	public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);

	public class TreeListOptionsBehavior
	{
		public bool Editable { get; set; } = true;
	}

	public class TreeListOptionsSelection
	{
		public bool MultiSelect { get; set; }
		public bool EnableAppearanceFocusedCell { get; set; } = true;
	}

	/// <summary>
	/// A tree whose nodes carry one value per column. Each node shows the texts of the visible
	/// columns in column order. With MultiSelect, Ctrl+click adds or removes a node from the
	/// selection; a plain click selects the focused node only.
	/// </summary>
	public class TreeList : TreeView, ISupportInitialize
	{
		private readonly TreeListNodes m_nodes;
		private readonly TreeListColumnCollection m_columns = new TreeListColumnCollection();
		private readonly List<TreeListNode> m_selection = new List<TreeListNode>();
		private TreeListNode m_focused;

		public event FocusedNodeChangedEventHandler FocusedNodeChanged;
		public event EventHandler SelectionChanged;

		public TreeList()
		{
			m_nodes = new TreeListNodes(base.Nodes);
			HideSelection = false;
			FullRowSelect = true;
		}

		public new TreeListNodes Nodes
		{
			get { return m_nodes; }
		}

		public TreeListColumnCollection Columns
		{
			get { return m_columns; }
		}

		public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
		public TreeListOptionsSelection OptionsSelection { get; } = new TreeListOptionsSelection();

		/// <summary>
		/// Always Regular here; DevExpress reports Editing while a cell editor is open.
		/// </summary>
		public TreeListState State
		{
			get { return TreeListState.Regular; }
		}

		public TreeListNode FocusedNode
		{
			get { return m_focused; }
			set { SelectedNode = value; }
		}

		public void SetFocusedNode(TreeListNode node)
		{
			FocusedNode = node;
		}

		public void MakeNodeVisible(TreeListNode node)
		{
			if (node != null)
				node.EnsureVisible();
		}

		public TreeListHitInfo CalcHitInfo(Point pt)
		{
			TreeListHitInfo info = new TreeListHitInfo();
			TreeViewHitTestInfo hit = HitTest(pt);
			info.Node = hit.Node as TreeListNode;
			if (info.Node != null)
			{
				if (hit.Location == TreeViewHitTestLocations.PlusMinus)
					info.HitInfoType = HitInfoType.Button;
				else if (hit.Location != TreeViewHitTestLocations.None)
					info.HitInfoType = HitInfoType.Cell;
			}
			return info;
		}

		/// <summary>The selected nodes, the focused one included.</summary>
		public IList<TreeListNode> Selection
		{
			get { return m_selection.AsReadOnly(); }
		}

		public void SelectNodes(IEnumerable<TreeListNode> nodes)
		{
			foreach (TreeListNode node in m_selection)
				Paint(node, false);
			m_selection.Clear();
			foreach (TreeListNode node in nodes)
			{
				if (node == null || m_selection.Contains(node))
					continue;
				if (!OptionsSelection.MultiSelect && m_selection.Count == 1)
					break;
				m_selection.Add(node);
				Paint(node, true);
			}
			OnSelectionChanged();
		}

		/// <summary>Adds a node under parent (a root node when parent is null).</summary>
		public TreeListNode AppendNode(object[] values, TreeListNode parent)
		{
			TreeListNode node = new TreeListNode();
			for (int i = 0; values != null && i < values.Length && i < m_columns.Count; i++)
				node.SetValue(m_columns[i], values[i]);
			if (parent == null)
				base.Nodes.Add(node);
			else
				parent.Nodes.Add(node);
			UpdateNodeText(node);
			return node;
		}

		public void ClearNodes()
		{
			m_selection.Clear();
			m_focused = null;
			base.Nodes.Clear();
		}

		/// <summary>
		/// A node shows its cells as one text joined by bars, and SetValue does not refresh that
		/// text; only this call rebuilds it (AppendNode makes it), while DevExpress redraws cells
		/// itself.
		/// </summary>
		public void UpdateNodeText(TreeListNode node)
		{
			List<TreeListColumn> visible = m_columns.FindAll(c => c.Visible);
			visible.Sort((a, b) => a.VisibleIndex.CompareTo(b.VisibleIndex));
			StringBuilder text = new StringBuilder();
			foreach (TreeListColumn column in visible)
			{
				if (text.Length > 0)
					text.Append("  |  ");
				text.Append(node.GetDisplayText(column));
			}
			node.Text = text.ToString();
		}

		protected override void OnAfterSelect(TreeViewEventArgs e)
		{
			base.OnAfterSelect(e);
			TreeListNode old = m_focused;
			m_focused = e.Node as TreeListNode;
			// Only Ctrl+click extends the selection here; DevExpress also selects ranges with
			// Shift+click.
			bool add = OptionsSelection.MultiSelect && (Control.ModifierKeys & Keys.Control) != 0;
			List<TreeListNode> nodes = new List<TreeListNode>();
			if (add)
				nodes.AddRange(m_selection);
			if (!add || !nodes.Remove(m_focused))
				nodes.Add(m_focused);
			SelectNodes(nodes);
			FocusedNodeChangedEventHandler handler = FocusedNodeChanged;
			if (handler != null && old != m_focused)
				handler(this, new FocusedNodeChangedEventArgs(old, m_focused));
		}

		protected virtual void OnSelectionChanged()
		{
			EventHandler handler = SelectionChanged;
			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		private void Paint(TreeListNode node, bool selected)
		{
			node.BackColor = selected ? SystemColors.Highlight : Color.Empty;
			node.ForeColor = selected ? SystemColors.HighlightText : Color.Empty;
		}

		void ISupportInitialize.BeginInit()
		{
			BeginUpdate();
		}

		void ISupportInitialize.EndInit()
		{
			EndUpdate();
		}
	}
}
