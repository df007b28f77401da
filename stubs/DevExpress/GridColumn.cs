// Stand-in for DevExpress.XtraGrid.Columns (GridColumn, its options, the view's column collection).
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid.Columns
{
	/// <summary>
	/// Here only ReadOnly and AllowEdit take effect; DevExpress also honours the moving, sizing,
	/// sorting and grouping options.
	/// </summary>
	public class OptionsColumn
	{
		public bool AllowEdit { get; set; } = true;
		public bool AllowFocus { get; set; } = true;
		public bool AllowMove { get; set; } = true;
		public bool AllowSize { get; set; } = true;
		public bool ReadOnly { get; set; }
		public bool ShowInCustomizationForm { get; set; } = true;
		public DefaultBoolean AllowGroup { get; set; } = DefaultBoolean.Default;
		public DefaultBoolean AllowSort { get; set; } = DefaultBoolean.Default;
	}

	/// <summary>A column of a grid view, bound to the row objects' property FieldName.</summary>
	public class GridColumn : Component
	{
		private string m_caption;
		private int m_visibleIndex = -1;
		private ColumnSortOrder m_sortOrder;

		public string Name { get; set; }
		public string FieldName { get; set; }
		public int Width { get; set; } = 75;
		public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
		internal GridView View { get; set; }

		public string Caption
		{
			get { return string.IsNullOrEmpty(m_caption) ? FieldName : m_caption; }
			set { m_caption = value; Changed(); }
		}

		public int VisibleIndex
		{
			get { return m_visibleIndex; }
			set { m_visibleIndex = value; Changed(); }
		}

		/// <summary>
		/// Visible cannot be set here and only reads VisibleIndex; DevExpress's Visible is
		/// settable.
		/// </summary>
		public bool Visible
		{
			get { return m_visibleIndex >= 0; }
		}

		public ColumnSortOrder SortOrder
		{
			get { return m_sortOrder; }
			set { m_sortOrder = value; Changed(); }
		}

		private void Changed()
		{
			if (View != null)
				View.ColumnsChanged();
		}
	}

	public class GridColumnCollection : IEnumerable
	{
		private readonly List<GridColumn> m_columns = new List<GridColumn>();
		private readonly GridView m_view;

		internal GridColumnCollection(GridView view)
		{
			m_view = view;
		}

		public int Count
		{
			get { return m_columns.Count; }
		}

		public GridColumn this[int index]
		{
			get { return m_columns[index]; }
		}

		/// <summary>The column bound to fieldName, or null.</summary>
		public GridColumn this[string fieldName]
		{
			get { return m_columns.Find(c => c.FieldName == fieldName); }
		}

		public void Add(GridColumn column)
		{
			column.View = m_view;
			m_columns.Add(column);
			m_view.ColumnsChanged();
		}

		public void AddRange(GridColumn[] columns)
		{
			foreach (GridColumn column in columns)
			{
				column.View = m_view;
				m_columns.Add(column);
			}
			m_view.ColumnsChanged();
		}

		public void Clear()
		{
			m_columns.Clear();
			m_view.ColumnsChanged();
		}

		public IEnumerator GetEnumerator()
		{
			return m_columns.GetEnumerator();
		}
	}
}
