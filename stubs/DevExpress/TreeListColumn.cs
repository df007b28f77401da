// Stand-in for DevExpress.XtraTreeList.Columns.TreeListColumn: a column of a tree list, bound to a field by name.
using System.Collections.Generic;

namespace DevExpress.XtraTreeList.Columns
{
	public class TreeListColumn
	{
		public string Name { get; set; }
		public string FieldName { get; set; }
		public string Caption { get; set; }
		public int VisibleIndex { get; set; }
		public int Width { get; set; }
		/// <summary>
		/// Visible cannot be set here, only derived from VisibleIndex; DevExpress's Visible is
		/// settable.
		/// </summary>
		public bool Visible
		{
			get { return VisibleIndex >= 0; }
		}
	}

	public class TreeListColumnCollection : List<TreeListColumn>
	{
		public TreeListColumn this[string fieldName]
		{
			get { return Find(c => c.FieldName == fieldName); }
		}

		public TreeListColumn AddField(string fieldName)
		{
			TreeListColumn column = new TreeListColumn();
			column.FieldName = fieldName;
			column.Name = fieldName;
			column.Caption = fieldName;
			column.VisibleIndex = Count;
			Add(column);
			return column;
		}
	}
}
