// Stand-in for DevExpress.XtraGrid.GridControl (data grid hosting views), working over the WinForms DataGridView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid
{
	public class ControlNavigator
	{
		public string Name { get; set; }
	}

	public class ViewRepositoryCollection : List<BaseView>
	{
	}

	/// <summary>
	/// Shows its DataSource (a list of objects) through its MainView: one row per item, one cell
	/// per visible column of the view (the item's property named by the column's FieldName).
	/// A view without columns gets one column per public property of the first item.
	/// </summary>
	public class GridControl : DataGridView
	{
		private BaseView m_mainView;
		private object m_dataSource;
		private int m_updateCount;
		private readonly List<object> m_rowItems = new List<object>();

		public GridControl()
		{
			AllowUserToAddRows = false;
			AllowUserToDeleteRows = false;
			AllowUserToResizeRows = false;
			ReadOnly = true;
			RowHeadersVisible = false;
			SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
			BackgroundColor = SystemColors.Window;
			EmbeddedNavigator = new ControlNavigator();
			ViewCollection = new ViewRepositoryCollection();
		}

		public ControlNavigator EmbeddedNavigator { get; private set; }
		public ViewRepositoryCollection ViewCollection { get; private set; }

		public BaseView MainView
		{
			get { return m_mainView; }
			set
			{
				m_mainView = value;
				if (value != null)
					value.GridControl = this;
				RefreshData();
			}
		}

		public new object DataSource
		{
			get { return m_dataSource; }
			set
			{
				IBindingList old = List(m_dataSource) as IBindingList;
				if (old != null)
					old.ListChanged -= OnListChanged;
				m_dataSource = value;
				// A bound table (a DataTable's view) shows its changes as they come.
				IBindingList list = List(value) as IBindingList;
				if (list != null)
					list.ListChanged += OnListChanged;
				RefreshData();
			}
		}

		private static IList List(object source)
		{
			IList items = source as IList;
			if (items == null && source is IListSource)
				items = ((IListSource)source).GetList();
			return items;
		}

		private bool m_writing;

		private void OnListChanged(object sender, ListChangedEventArgs e)
		{
			if (!m_writing)
				RefreshData();
		}

		/// <summary>An edited cell of an editable list (a table) goes back into its item.</summary>
		protected override void OnCellValueChanged(DataGridViewCellEventArgs e)
		{
			base.OnCellValueChanged(e);
			object item = GetRowItem(e.RowIndex);
			GridColumn column = e.ColumnIndex < 0 ? null : Columns[e.ColumnIndex].Tag as GridColumn;
			if (m_updateCount > 0 || m_writing || item == null || column == null || ReadOnly)
				return;
			PropertyDescriptor property = TypeDescriptor.GetProperties(item).Find(column.FieldName, false);
			if (property == null || property.IsReadOnly)
				return;
			m_writing = true;
			try
			{
				property.SetValue(item, Convert.ChangeType(Rows[e.RowIndex].Cells[e.ColumnIndex].Value, property.PropertyType));
				if (item is IEditableObject)
					((IEditableObject)item).EndEdit();
			}
			finally
			{
				m_writing = false;
			}
		}

		/// <summary>The item shown in a row, or null.</summary>
		public object GetRowItem(int rowHandle)
		{
			if (rowHandle < 0 || rowHandle >= m_rowItems.Count)
				return null;
			return m_rowItems[rowHandle];
		}

		public void BeginUpdate()
		{
			m_updateCount++;
		}

		public void EndUpdate()
		{
			if (m_updateCount > 0 && --m_updateCount == 0)
				RefreshData();
		}

		public void RefreshData()
		{
			if (m_updateCount > 0)
				return;
			GridView view = m_mainView as GridView;
			Rows.Clear();
			Columns.Clear();
			m_rowItems.Clear();
			if (view == null)
				return;

			IList items = List(m_dataSource);
			// A table has its columns before it has rows.
			if (view.Columns.Count == 0 && items != null && (items.Count > 0 || items is ITypedList))
			{
				List<GridColumn> generated = new List<GridColumn>();
				foreach (PropertyDescriptor property in items is ITypedList ? ((ITypedList)items).GetItemProperties(null) : TypeDescriptor.GetProperties(items[0]))
				{
					GridColumn column = new GridColumn();
					column.FieldName = property.Name;
					// A table's column shows its Caption (a DataView's descriptors give only the name).
					DataView table = items as DataView;
					column.Caption = table != null ? table.Table.Columns[property.Name].Caption : property.DisplayName;
					column.Name = "col" + property.Name;
					column.VisibleIndex = generated.Count;
					generated.Add(column);
				}
				m_updateCount++;
				view.Columns.AddRange(generated.ToArray());
				m_updateCount--;
			}

			List<GridColumn> visible = new List<GridColumn>();
			GridColumn sortColumn = null;
			foreach (GridColumn column in view.Columns)
			{
				if (column.Visible)
					visible.Add(column);
				if (column.SortOrder != ColumnSortOrder.None)
					sortColumn = column;
			}
			visible.Sort((a, b) => a.VisibleIndex.CompareTo(b.VisibleIndex));
			foreach (GridColumn column in visible)
			{
				DataGridViewTextBoxColumn gridColumn = new DataGridViewTextBoxColumn();
				gridColumn.Name = column.FieldName;
				gridColumn.HeaderText = column.Caption;
				gridColumn.Tag = column;
				gridColumn.ReadOnly = column.OptionsColumn.ReadOnly || !column.OptionsColumn.AllowEdit;
				Columns.Add(gridColumn);
			}
			if (items == null)
				return;
			IBindingList bound = items as IBindingList;
			// The whole grid is editable only for an IBindingList with AllowEdit; DevExpress also
			// edits plain lists of objects with settable properties.
			ReadOnly = bound == null || !bound.AllowEdit;

			m_updateCount++;
			foreach (object item in items)
				m_rowItems.Add(item);
			// Only one sort column is honoured, the last in collection order with a SortOrder, and
			// values are compared as text ignoring case; DevExpress sorts by typed values and by
			// every sorted column.
			if (sortColumn != null)
			{
				GridColumn by = sortColumn;
				List<object> sorted = new List<object>(m_rowItems);
				sorted.Sort((a, b) => string.Compare(Text(a, by), Text(b, by), StringComparison.CurrentCultureIgnoreCase));
				if (by.SortOrder == ColumnSortOrder.Descending)
					sorted.Reverse();
				m_rowItems.Clear();
				m_rowItems.AddRange(sorted);
			}
			foreach (object item in m_rowItems)
			{
				object[] cells = new object[visible.Count];
				for (int i = 0; i < visible.Count; i++)
					cells[i] = Text(item, visible[i]);
				Rows.Add(cells);
			}
			m_updateCount--;
			MultiSelect = view.OptionsSelection.MultiSelect;
			ClearSelection();
		}

		private static string Text(object item, GridColumn column)
		{
			if (item == null || column.FieldName == null)
				return string.Empty;
			PropertyDescriptor property = TypeDescriptor.GetProperties(item).Find(column.FieldName, false);
			object value = property == null ? null : property.GetValue(item);
			return value == null ? string.Empty : value.ToString();
		}

		protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
		{
			GridView view = m_mainView as GridView;
			if (view != null && e.ColumnIndex >= 0 && e.RowIndex >= 0)
			{
				Font font = view.GetCellFont(e.RowIndex, Columns[e.ColumnIndex].Tag as GridColumn);
				if (font != null)
					e.CellStyle.Font = font;
			}
			base.OnCellFormatting(e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			GridView view = m_mainView as GridView;
			if (view != null && Rows.Count == 0)
			{
				int top = ColumnHeadersVisible ? ColumnHeadersHeight : 0;
				view.DrawEmptyForeground(e.Graphics, new Rectangle(0, top, ClientSize.Width, Math.Max(0, ClientSize.Height - top)));
			}
		}
	}
}
