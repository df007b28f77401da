// Stand-in for DevExpress.XtraGrid.Views (BaseView, GridView with its options, styles and events): the view a GridControl shows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using DevExpress.XtraGrid.Columns;

namespace DevExpress.XtraGrid.Views.Base
{
	public class BaseView : Component, ISupportInitialize
	{
		private GridControl m_gridControl;

		public string Name { get; set; }

		public GridControl GridControl
		{
			get { return m_gridControl; }
			set { m_gridControl = value; }
		}

		void ISupportInitialize.BeginInit()
		{
		}

		void ISupportInitialize.EndInit()
		{
		}
	}

	public class CustomDrawEventArgs : EventArgs
	{
		public CustomDrawEventArgs(Graphics graphics, Rectangle bounds)
		{
			Graphics = graphics;
			Bounds = bounds;
		}

		public Graphics Graphics { get; private set; }
		public Rectangle Bounds { get; private set; }
		public bool Handled { get; set; }
	}

	public delegate void CustomDrawEventHandler(object sender, CustomDrawEventArgs e);
}

namespace DevExpress.XtraGrid.Views.Grid
{
	using DevExpress.XtraGrid.Views.Base;

	public enum DrawFocusRectStyle
	{
		None,
		CellFocus,
		RowFocus
	}

	public class AppearanceObject
	{
		public Font Font { get; set; }
	}

	public class RowCellStyleEventArgs : EventArgs
	{
		public RowCellStyleEventArgs(int rowHandle, GridColumn column)
		{
			RowHandle = rowHandle;
			Column = column;
			Appearance = new AppearanceObject();
		}

		public int RowHandle { get; private set; }
		public GridColumn Column { get; private set; }
		public AppearanceObject Appearance { get; private set; }
	}

	public delegate void RowCellStyleEventHandler(object sender, RowCellStyleEventArgs e);

	/// <summary>
	/// These options are only stored: the grid here has no group panel, menus or filtering, and of
	/// the view's options it reads only OptionsSelection.MultiSelect.
	/// </summary>
	public class GridOptionsView
	{
		public bool ShowGroupPanel { get; set; } = true;
		public bool ShowGroupedColumns { get; set; }
	}

	public class GridOptionsMenu
	{
		public bool EnableColumnMenu { get; set; } = true;
		public bool EnableFooterMenu { get; set; } = true;
		public bool EnableGroupPanelMenu { get; set; } = true;
	}

	public class GridOptionsCustomization
	{
		public bool AllowFilter { get; set; } = true;
		public bool AllowGroup { get; set; } = true;
	}

	public class GridOptionsNavigation
	{
		public bool UseTabKey { get; set; } = true;
	}

	public class GridOptionsSelection
	{
		public bool MultiSelect { get; set; }
		public bool EnableAppearanceFocusedCell { get; set; } = true;
	}

	/// <summary>Named styles of the view; a style may be set to the name of another one.</summary>
	public class ViewStyleCollection
	{
		private readonly Hashtable m_styles = new Hashtable();

		public object this[string name]
		{
			get { return m_styles[name]; }
			set { m_styles[name] = value; }
		}
	}

	/// <summary>
	/// A grid view: its columns, its options and its selection. It lays out its GridControl's
	/// rows: one per item of the control's DataSource, one cell per visible column (the item's
	/// property named by the column's FieldName).
	/// </summary>
	public class GridView : BaseView
	{
		private readonly GridColumnCollection m_columns;

		public event RowCellStyleEventHandler RowCellStyle;
		public event CustomDrawEventHandler CustomDrawEmptyForeground;

		public GridView()
		{
			m_columns = new GridColumnCollection(this);
		}

		public GridColumnCollection Columns
		{
			get { return m_columns; }
		}

		public GridOptionsView OptionsView { get; } = new GridOptionsView();
		public GridOptionsMenu OptionsMenu { get; } = new GridOptionsMenu();
		public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
		public GridOptionsNavigation OptionsNavigation { get; } = new GridOptionsNavigation();
		public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
		public ViewStyleCollection ViewStyles { get; } = new ViewStyleCollection();
		public DrawFocusRectStyle FocusRectStyle { get; set; }

		public int FocusedRowHandle
		{
			get
			{
				// With no grid or no current cell this returns -1; DevExpress returns
				// GridControl.InvalidRowHandle, since -1 is a group row handle there.
				if (GridControl == null || GridControl.CurrentCell == null)
					return -1;
				return GridControl.CurrentCell.RowIndex;
			}
			set
			{
				if (GridControl == null)
					return;
				if (value < 0 || value >= GridControl.Rows.Count)
					GridControl.CurrentCell = null;
				else if (GridControl.Columns.Count > 0)
					GridControl.CurrentCell = GridControl.Rows[value].Cells[0];
			}
		}

		public int SelectedRowsCount
		{
			get { return GridControl == null ? 0 : GridControl.SelectedRows.Count; }
		}

		public int[] GetSelectedRows()
		{
			List<int> rows = new List<int>();
			if (GridControl != null)
			{
				foreach (System.Windows.Forms.DataGridViewRow row in GridControl.SelectedRows)
					rows.Add(row.Index);
			}
			rows.Sort();
			return rows.ToArray();
		}

		public void UnselectRow(int rowHandle)
		{
			if (GridControl != null && rowHandle >= 0 && rowHandle < GridControl.Rows.Count)
				GridControl.Rows[rowHandle].Selected = false;
		}

		/// <summary>
		/// Only the Font a RowCellStyle handler sets is applied; DevExpress applies the whole
		/// appearance, colours included.
		/// </summary>
		internal Font GetCellFont(int rowHandle, GridColumn column)
		{
			RowCellStyleEventHandler handler = RowCellStyle;
			if (handler == null)
				return null;
			RowCellStyleEventArgs e = new RowCellStyleEventArgs(rowHandle, column);
			handler(this, e);
			return e.Appearance.Font;
		}

		internal bool DrawEmptyForeground(Graphics graphics, Rectangle bounds)
		{
			CustomDrawEventHandler handler = CustomDrawEmptyForeground;
			if (handler == null)
				return false;
			CustomDrawEventArgs e = new CustomDrawEventArgs(graphics, bounds);
			handler(this, e);
			return e.Handled;
		}

		internal void ColumnsChanged()
		{
			if (GridControl != null)
				GridControl.RefreshData();
		}
	}
}
