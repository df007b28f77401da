// Stand-in for DevExpress.XtraTreeList.Nodes.TreeListNode: a tree node holding one value per tree list column.
using System.Collections;
using System.Windows.Forms;
using DevExpress.XtraTreeList.Columns;

namespace DevExpress.XtraTreeList.Nodes
{
	public class TreeListNode : TreeNode
	{
		private readonly Hashtable m_values = new Hashtable();

		public TreeListNode()
		{
		}

		public bool Expanded
		{
			get { return IsExpanded; }
			set
			{
				if (value)
					Expand();
				else
					Collapse();
			}
		}

		public TreeListNode ParentNode
		{
			get { return Parent as TreeListNode; }
		}

		public object GetValue(TreeListColumn column)
		{
			return column == null ? null : m_values[column.FieldName];
		}

		public void SetValue(TreeListColumn column, object value)
		{
			m_values[column.FieldName] = value;
		}

		/// <summary>The cell's text: its value as a string, "" when it has none.</summary>
		public string GetDisplayText(TreeListColumn column)
		{
			object value = GetValue(column);
			return value == null ? string.Empty : value.ToString();
		}
	}

	/// <summary>The root nodes of a tree list.</summary>
	public class TreeListNodes : IEnumerable
	{
		private readonly TreeNodeCollection m_nodes;

		internal TreeListNodes(TreeNodeCollection nodes)
		{
			m_nodes = nodes;
		}

		public int Count
		{
			get { return m_nodes.Count; }
		}

		public TreeListNode this[int index]
		{
			get { return (TreeListNode)m_nodes[index]; }
		}

		public IEnumerator GetEnumerator()
		{
			return m_nodes.GetEnumerator();
		}
	}
}
