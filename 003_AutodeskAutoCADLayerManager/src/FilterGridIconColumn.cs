/*
 * Column for tri-state flags such as on, frozen, locked and plottable, edited through an
 * owner-drawn drop-down list that holds DBNull, true and false in that order. The true and false
 * items are drawn by the column's painter and the DBNull item is left blank. Choosing an item
 * commits it at once and removes rows left empty.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class FilterGridIconColumn : FilterGridBaseColumn
	{
		/// <summary>
		/// Sets the bounds of the control that owns the handle; the return value is always true.
		/// </summary>
		private static bool MoveWindow(IntPtr h, int x, int y, int width, int height, bool repaint)
		{
			Control.FromHandle(h).SetBounds(x, y, width, height);
			return true;
		}

		protected GridComboBox Editor
		{
			get {return (GridComboBox)base.Editor;}
		}

		public FilterGridIconColumn(ImageList icons, string mappingName, string headerText, LayerPropertyPainter view)
			: base(headerText, mappingName, view, new GridComboBox())
		{
			Editor.Visible = false;
			Editor.DropDownStyle = ComboBoxStyle.DropDownList;
			Editor.DrawMode = DrawMode.OwnerDrawVariable;
			Editor.ItemHeight = 12;
			Editor.Items.Add(System.DBNull.Value);
			Editor.Items.Add(true);
			Editor.Items.Add(false);

			Editor.MeasureItem += new MeasureItemEventHandler(Editor_MeasureItem);
			Editor.DrawItem += new DrawItemEventHandler(Editor_DrawItem);
			Editor.SelectionChangeCommitted += new EventHandler(Editor_SelectionChangeCommitted);
		}

		protected override void Edit (CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
			// Grows the cell by one pixel on each side: a 100x16 cell at (10,20) becomes 102x18 at
			// (9,19), and the combo is then given a height of 108.
			bounds.Inflate (1, 1);
			base.Edit (source, rowNum, bounds, readOnly, instantText, cellIsVisible);
			if (Editor.Visible)
			{
				MoveWindow(Editor.Handle, bounds.X, bounds.Y, bounds.Width, bounds.Height * 6, true);
				Editor.SelectedItem=(CurrentValue);
				// A left click inside the cell opens the list at once, so one click is enough to
				// choose.
				if (Control.MouseButtons == MouseButtons.Left &&
					bounds.Contains(DataGrid.PointToClient(Control.MousePosition)))
				{
					Editor.DroppedDown = true;
				}
			}
		}

		private void Editor_DrawItem(object sender, DrawItemEventArgs e)
		{
			Rectangle rect = e.Bounds;
			if ((e.State & DrawItemState.ComboBoxEdit) > 0)
			{
				return;
			}

			// GridComboBox repaints its face with the Checked state, so the background is not
			// erased in that case.
			if (0 == (e.State & DrawItemState.Checked))
			{
				e.DrawBackground();
			}

			switch (e.Index)
			{
				case 0:
					break;
				case 1:
					Painter.Paint(null, true, e.Graphics, rect, null, null, e.Font, true);
					break;
				case 2:
					Painter.Paint(null, false, e.Graphics, rect, null, null, e.Font, true);
					break;
			}
		}

		private void Editor_SelectionChangeCommitted(object sender, EventArgs e)
		{
			// The restart is queued first, then the value is committed, then any empty rows are
			// dropped.
			DataGrid.AsyncRestartEditing();
			CommitValue(Editor.SelectedItem);
			this.DeleteEmptyRow(DataGrid.CurrentRowIndex);
		}

		private void Editor_MeasureItem(object sender, MeasureItemEventArgs e)
		{
			// Matches the 16-pixel row height used by the grid columns.
			e.ItemHeight = 16;
		}
	}
}
