/*
 * Base column style for the filter grid: each cell is edited through one hosted control and
 * painted through a LayerPropertyPainter. Edit takes a snapshot of the cell's value as both
 * CurrentValue and ProposedValue, then shows the editor over the cell. Subclasses change
 * ProposedValue, and Commit writes it back to the row only when it differs from CurrentValue.
 * Editor events go through CommitValue, which marks the cell edited when the value changed and
 * then asks the grid to end the edit. Painting fills the background, then draws strings as text or
 * hands other values to the painter together with the row's layer record.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{
	internal abstract class FilterGridBaseColumn : DataGridColumnStyle
	{
		protected virtual Control Editor
		{
			get {return editor_;}
		}

		private CurrencyManager dataSource_;
		private int currentRow_;
		private object curVal_;
		/// <summary>
		/// DBNull.Value marks an unset value throughout these columns, as Edit and PaintForeground
		/// show.
		/// </summary>
		private object proposedVal_ = System.DBNull.Value;
		/// <summary>
		/// Subclasses set this around their own ColumnStartedEditing calls; ButtonColumn.Edit skips
		/// reloading the editor text while it is set.
		/// </summary>
		private bool editing_;
		private System.Windows.Forms.Control editor_;
		private int myIndex;
		private LayerPropertyPainter painter_;
		private FilterGrid grid_;

		public FilterGridBaseColumn(string headerText, string mappingName, LayerPropertyPainter painter, Control editor)
			: base()
		{
			this.HeaderText = headerText;
			this.MappingName = mappingName;
			painter_ = painter;
			editor_ = editor;
		}

		[System.Runtime.InteropServices.DllImport("user32.dll")]
		private static extern IntPtr PostMessage(IntPtr h, int m, int wParam, int lParam);

		protected FilterGrid DataGrid
		{
			get {return grid_;}
		}

		protected override void Abort(int rowNum)
		{
			// Only hides the editor; nothing is written to the row.
			this.Editor.Hide();
		}

		protected object CurrentValue
		{
			get {return curVal_;}
			set {curVal_ = value;}
		}

		protected object ProposedValue
		{
			get {return proposedVal_;}
			set {proposedVal_ = value;}
		}

		protected bool Editing
		{
			get {return editing_;}
			set {editing_ = value;}
		}

		protected override bool Commit(CurrencyManager dataSource, int rowNum)
		{
			Editor.Hide();
			// The row is written only when the value actually changed, as compared by
			// TriState.Equals. Mono's grid also ends edits on a row the list has not got.
			if (rowNum < dataSource.Count && !TriState.Equals(ProposedValue, CurrentValue))
			{
				this.SetColumnValueAtRow(dataSource, rowNum, this.ProposedValue);
			}

			// Always returns true after repainting, so a failed comparison never keeps the edit
			// open.
			Invalidate();

			return true;
		}

		protected void CommitValue(object val)
		{
			// EndEdit is called whether or not the value changed; when it is unchanged, Commit's
			// own comparison leaves the row alone.
			if (!TriState.Equals(val, CurrentValue))
			{
				ColumnStartedEditing(Editor);
				ProposedValue = val;
			}
			DataGrid.EndEdit(this, DataGrid.CurrentRowIndex, false);
		}

		protected override int GetMinimumHeight()
		{
			// Rows are 16 pixels high and cells prefer a width of 40.
			return 16;
		}

		protected override int GetPreferredHeight(Graphics g, object value)
		{
			return 16;
		}

		protected override Size GetPreferredSize(Graphics g, object value)
		{
			return new Size(40, this.GetPreferredHeight(g, value));
		}

		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
			this.dataSource_ = source;
			this.currentRow_ = rowNum;
			
			this.CurrentValue = GetColumnValueAtRow(source, rowNum);
			this.ProposedValue = this.CurrentValue;

			// When a left click is moving focus into the grid, the values are still taken but the
			// editor is not shown.
			if (Control.MouseButtons == MouseButtons.Left && DataGrid.InSetFocus)
			{
				return;
			}

			// Strings and DBNull give the editor the whole cell; for other values it covers only
			// the text area the painter computes, leaving the rest of the cell to the painter's
			// drawing.
			if (this.CurrentValue is string || System.DBNull.Value == this.CurrentValue)
			{
				this.Editor.Bounds = bounds;
			}
			else
			{
				this.Editor.Bounds = this.Painter.GetTextBounds(bounds, DataGrid.Font);
			}
			this.Editor.Show();
			this.Editor.Select();
		}

		/// <summary>
		/// All three Paint overloads lead to the last one and are sealed, so subclasses change only
		/// PaintForeground. The brushes are made from the grid's colors and disposed after drawing.
		/// </summary>
		protected sealed override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum)
		{
			this.Paint(g, bounds, source, rowNum, false);
		}

		protected sealed override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, bool alignToRight)
		{
			using (SolidBrush backBrush = new SolidBrush(DataGrid.BackgroundColor))
			using (SolidBrush foreBrush = new SolidBrush(DataGrid.ForeColor))
			{
				this.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
			}
		}

		protected sealed override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			g.FillRectangle(backBrush, bounds);
			PaintForeground(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
		}

		protected LayerPropertyPainter Painter
		{
			get {return painter_;}
		}

		protected virtual void PaintForeground(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			object val = GetColumnValueAtRow(source,rowNum);
			// Null and DBNull cells show only the background fill.
			if (val == null || val == System.DBNull.Value)
			{
				return;
			}

			string s = val as string;
			if (s != null)
			{
				Brush b = foreBrush;
				Painter.DrawString(g, s, DataGrid.Font, b, bounds);
				return;
			}

			// Non-string values require the row item to be an AbstractLayerRecord.
			AbstractLayerRecord rec = (AbstractLayerRecord)source.List[rowNum];
			Painter.Paint(rec, val, g, bounds, backBrush, foreBrush, DataGrid.Font, alignToRight);

		}

		protected override void SetDataGridInColumn(DataGrid value)
		{
			base.SetDataGridInColumn(value);
			grid_ = (FilterGrid)value;
			// The editor control is moved from any previous parent into the new grid's Controls,
			// so it can be placed over that grid's cells.
			if (Editor.Parent != null)
			{
				Editor.Parent.Controls.Remove(Editor);
			}
			if (value != null)
			{
				value.Controls.Add(Editor);
			}
			// This column's position is cached here (Mono also calls this with no grid yet).
			if (value != null)
				myIndex = ((BaseGrid)value).TableStyle.GridColumnStyles.IndexOf(this);
		}

		protected override void ConcedeFocus()
		{
			Editor.Hide();
		}

		protected void DeleteEmptyRow(int i)
		{
			DataGrid.DeleteEmptyRow(i);
		}

		public virtual SizeF MeasureItem(CurrencyManager source, int rowNum, Graphics g, Font font)
		{
			// The size comes from the painter, measured for this row's value.
			return Painter.MeasureItem(GetColumnValueAtRow (source, rowNum), g, font);
		}
	}
}
