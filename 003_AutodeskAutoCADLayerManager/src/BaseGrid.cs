using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using SwDrawing = System.Drawing;			// Explicit this so we don't get confused with acdbmgd.dll

namespace Autodesk.AutoCAD.LayerManager
{
	/// <summary>
	/// DataGrid that keeps its last column filling the client width, shows tooltips for cut-off
	/// layer text, and raises ContextMenuPopping before a context menu opens.
	/// </summary>
	internal class BaseGrid : DataGrid
	{
		private DataGridTableStyle tableStyle_;

		public event EventHandler ColumnWidthChanged;

		internal BaseGrid()
		{
			tableStyle_ = new DataGridTableStyle();
		}

		/// <summary>
		/// Called during property browser initialization, this hooks up the TableStyle
		/// used by the grid.
		/// </summary>
		/// <param name="dataSource">The ITypedList source to provide meta-data information.</param>
		internal void InitializeColumns(ITypedList dataSource)
		{
			SuspendLayout();
			try
			{
				PropertyDescriptorCollection props = dataSource.GetItemProperties(null);

				// Wire up the editors and set up the column names.

				// Wire up the standard editors
				DataGridColumnStyle col;
				GridColumnStylesCollection cols = TableStyle.GridColumnStyles;
				// Each column style needs a property in the source with the same MappingName; a
				// missing one leaves prop null and fails on IsReadOnly.
				for (int i = 0; i < cols.Count; i++)
				{
					col = cols[i];
					col.WidthChanged += new EventHandler(column_WidthChanged);
					PropertyDescriptor prop = props[col.MappingName];
					col.PropertyDescriptor = prop;
					col.ReadOnly = prop.IsReadOnly;
				}

				TableStyle.AllowSorting = true;
				TableStyle.RowHeadersVisible = false;
				TableStyle.ColumnHeadersVisible = true;
				TableStyle.GridLineStyle = DataGridLineStyle.None;			// Turn off DividerLines
				TableStyle.MappingName = dataSource.GetListName(null);

				TableStyles.Add(TableStyle);

				// The source is bound only after the table style is added, so the grid finds a
				// matching style by list name when it binds.
				DataSource = dataSource;
			}
			finally
			{
				ResumeLayout();
			}
		}

		/// <summary>
		/// Accessor for the grid's TableStyle.
		/// </summary>
		internal DataGridTableStyle TableStyle
		{
			get { return tableStyle_; }
		}

		/// <summary>
		/// Wrapper for the DataGrid's internal horizontal scrollbar, so
		/// we can inform the scrollbar through our interface as to when
		/// it should respond to arrows keys, etc.
		/// </summary>
		internal ScrollBar HorizontalScrollBar
		{
			get { return HorizScrollBar; }
		}

		private void column_WidthChanged(object sender, EventArgs e)
		{
			EnsureFullWidth();
			if (ColumnWidthChanged != null) 
				ColumnWidthChanged(this, e);
		}

		/// <summary>
		/// If the style has only one column, expands its width to cover the entire grid.
		/// </summary>
		public bool EnsureFullWidth()
		{
			DataGridTableStyle tab = this.TableStyle;
			DataGrid tabCtrl = this;
			if (tab != null)
			{
				GridColumnStylesCollection cols = tab.GridColumnStyles;
				if (cols.Count > 0)
				{
					// Example: columns of 100 and 150 in a 300-wide client less a 17-wide
					// scrollbar give 250 < 283, so the last column grows by 283-250-5 = 28.
					int totalwidth =  (tab.RowHeadersVisible ? tabCtrl.RowHeaderWidth : 0);
					foreach (DataGridColumnStyle col in cols)
					{
						totalwidth += col.Width;
					}
					DataGridColumnStyle last = cols[cols.Count -1];
					// The column widths + mouse pad is smaller than the standard size, increase the last column's width
					int ctrlwidth = tabCtrl.ClientRectangle.Width - VertScrollBar.Size.Width;
					if ( totalwidth < ctrlwidth )
					{
						last.Width += ctrlwidth - totalwidth - 5;
						return false;
					}
					// When the other columns plus 60 still fit, the last column is set to 55; true
					// means no width was changed.
					int minimum = 60;
					int minwidth = totalwidth - last.Width;
					if ( minwidth + minimum <= ctrlwidth )
					{
						last.Width = minimum - 5;
						return false;
					}
				}
			}
			return true;
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			EnsureFullWidth();
		}

		/// <summary>
		/// Helper function for invoking the OnScroll event from
		/// another page.
		/// </summary>
		public void InvokeScroll(object sender, ScrollEventArgs e)
		{
			// When a scroll occurs in our custom scrollbar, it needs to be applied to all grids.
			// In order to do this, we need to enable our grid, as we cannot update a 
			// disabled grid.
			Enabled = true;
			GridHScrolled (sender, e);
			Enabled = false;
		}

		public CurrencyManager ListManager
		{
			get { return base.ListManager; }
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			base.OnLayout (levent);
			EnsureFullWidth();
		}

		private bool inSetFocus = false;

		public bool InSetFocus
		{
			get { return inSetFocus; }
		}

		public class ContextMenuPoppingEventArgs : EventArgs
		{
			public ContextMenuPoppingEventArgs(ContextMenu menu, HitTestInfo info, System.Drawing.Point pt)
			{
				menu_ = menu;
				hitTestInfo_ = info;
				pt_ = pt;
			}

			private HitTestInfo hitTestInfo_;
			public HitTestInfo HitTestInfo
			{
				get { return hitTestInfo_; }
			}

			private ContextMenu menu_;
			public ContextMenu Menu
			{
				get { return menu_; }
				set { menu_ = value; }
			}

			private System.Drawing.Point pt_;
			public System.Drawing.Point Location
			{
				get { return pt_; }
			}
		};

		public delegate void ContextMenuPoppingHandler(object sender, ContextMenuPoppingEventArgs e);
		public event ContextMenuPoppingHandler ContextMenuPopping;

		private const int WM_CONTEXTMENU = 0x7B;

		private System.Drawing.Point lastContextMenuPos_;

		public System.Drawing.Point LastContextMenuPos
		{
			get { return lastContextMenuPos_; }
		}

		private const int WM_SETFOCUS = 0x0007;

		protected const int WM_USER = 0x0400;

		protected override void WndProc(ref Message m)
		{
			if ( m.Msg == BaseGrid.WM_SETFOCUS )
			{
				// InSetFocus is true only while the base handler processes WM_SETFOCUS; the
				// finally clears it even if handling throws.
				inSetFocus = true;
			}
		
			try
			{
				if ( m.Msg == BaseGrid.WM_CONTEXTMENU )
				{
					// Low and high 16 bits of LParam carry signed screen x and y, so the short
					// cast keeps negative positions on multi-monitor setups.
					int x = unchecked( (int)(short)(int)m.LParam );
					int y = ((int)m.LParam) >> 16;

					// The keyboard messages we support provide -1 for both x and y;
					// Trying to use PointToClient with -1,-1 makes -1,-1 appear as an "invalid" HitTestInfo value.
					if (m.LParam.ToInt32() != -1)
					{
						lastContextMenuPos_ = PointToClient(new System.Drawing.Point(x, y));

						// before the context menu pops up, raise the 'ContextMenuPopping' event
						if ( ContextMenuPopping != null )
						{
							ContextMenuPoppingEventArgs ev = new ContextMenuPoppingEventArgs((ContextMenu)ContextMenu, HitTest(lastContextMenuPos_), lastContextMenuPos_);
							ContextMenuPopping(this, ev);
							// Handlers may swap or clear the menu through ev.Menu; the result
							// becomes the grid's menu before the base handler shows it.
							ContextMenu = (System.Windows.Forms.ContextMenu)ev.Menu;
						}
					}
				}
				base.WndProc (ref m);
			}
			finally
			{
				if ( m.Msg == BaseGrid.WM_SETFOCUS )
				{
					inSetFocus = false;
				}
			}
		}

		// Resizes column to fit contents
		public void MaximizeColumnWidth(DataGridColumnStyle col)
		{
			using (SwDrawing.Graphics g = CreateGraphics())
			{
				float maxWidth = 0;
				System.ComponentModel.PropertyDescriptor prop = col.PropertyDescriptor;
				SwDrawing.Font font = Font;
				// Columns are sized only when rows exist; an empty list leaves widths untouched.
				if (ListManager.Count > 0)
				{
					for (int i = 0; i < ListManager.Count; i++)
					{
						SwDrawing.SizeF sz = new SwDrawing.SizeF();

						if (col is LayerGridBaseColumn)
							sz = ((LayerGridBaseColumn)col).MeasureItem(ListManager, i, g, font);
						else if (col is FilterGridBaseColumn)
							sz = ((FilterGridBaseColumn)col).MeasureItem(ListManager, i, g, font);
						else
						{
					        string val = prop.GetValue(ListManager.List[i]) as string;
							if (val is string)
								sz = g.MeasureString(val, font);
							// Plain columns get 8 pixels of padding; a non-string value still
							// yields width 8.
							sz.Width += 8;
						}

						if (sz.Width > maxWidth)
							maxWidth = sz.Width;
					}
					col.Width = (int)maxWidth;
				}
			}
		}

		public void MaximizeColumnWidths()
		{
			GridColumnStylesCollection cols = TableStyle.GridColumnStyles;
			foreach (DataGridColumnStyle col in cols)
			{
				MaximizeColumnWidth(col);
			}
		}

		ToolTip tt_;

		ToolTip ToolTip
		{
			get
			{
				if (tt_ == null)
				{
					// All delays are zero so the tip shows and updates immediately as the mouse
					// crosses cells.
					tt_ = new ToolTip();
					tt_.ReshowDelay = 0;
					tt_.AutomaticDelay = 0;
					tt_.AutoPopDelay = 0;
					tt_.InitialDelay = 0;
				}

				return tt_;
			}
		}

        protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs e)
		{
			base.OnMouseMove (e);

			HitTestInfo hti = HitTest(e.X, e.Y);

			LayerGridBaseColumn lgbc = null;
			string tip = null;
			int cellWidth = 0;

			if (hti.Column >= 0)
			{
				lgbc = TableStyle.GridColumnStyles[hti.Column] as LayerGridBaseColumn;
				if (lgbc == null)
					return; // Only support tool tips for Layer Grid columns
			}

			if (hti.Type == HitTestType.Cell && hti.Row < ListManager.List.Count)
			{
				SwDrawing.Rectangle cellBounds = GetCellBounds
					(new DataGridCell(hti.Row, hti.Column));
				tip = lgbc.GetToolTipText(ListManager, hti.Row, ref cellBounds);
				cellWidth = cellBounds.Width;
			}
			else if (hti.Type == HitTestType.ColumnHeader)
			{
				tip = lgbc.HeaderText;
				// When a column is sorted, need to factor it into width too..
				cellWidth = lgbc.Width;
				if(((IBindingList)ListManager.List).SortProperty == lgbc.PropertyDescriptor)
				{
					// A sorted column's header loses room to the sort glyph, approximated by the
					// header font height.
					cellWidth -= HeaderFont.Height;
				}
			}

			if (tip != null)
			{
				using (SwDrawing.Graphics gr = CreateGraphics())
				{
					// The tip is set only when the text is wider than the cell, so fully visible
					// text gets no tooltip.
					if (gr.MeasureString(tip, HeaderFont).Width > cellWidth)
					{
						ToolTip.SetToolTip(this, tip);
					}
					else
					{
						ToolTip.SetToolTip(this, null);
					}
				}
			}
			else
			{
				ToolTip.SetToolTip(this, null);
			}
		}

		bool ignoreEndEdit_;

		public bool IgnoreEndEdit
		{
			get { return ignoreEndEdit_; }
			set { ignoreEndEdit_ = value; }
		}

        protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
		{
			HitTestInfo hti = HitTest(e.X, e.Y);

			// A double click on a column divider fits that column to its contents instead of
			// passing the click to the grid.
			if (hti.Type == HitTestType.ColumnResize && e.Clicks > 1)
			{
				MaximizeColumnWidth(TableStyle.GridColumnStyles[hti.Column]);
			}
			else
				base.OnMouseDown (e);
		}
	}
}
