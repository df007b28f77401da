/*
 * Hosts the grid of layer-filter rows: it builds the columns, then manages the name column's text
 * box so that typing updates the filter as it goes and clearing a blank row removes that row. Each
 * name edit is written into the current FilterComponent, and the owning FilterEditor form is asked
 * to update, with item-change notifications suppressed while this happens. KeyDown records whether
 * the last key was Delete or Backspace. TextChanged and ColumnStartedEditing read that flag to
 * decide whether an emptied row should end its edit and be deleted. Editing is often restarted
 * through AsyncRestartEditing, which posts RestartEditing to the message queue so it runs after
 * the current event has finished.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class FilterGrid : BaseGrid
	{
		internal FilterGrid() : base()
		{
		}

		/// <summary>
		/// Columns are added in display order: status, name, on, freeze, lock, color, linetype,
		/// lineweight, plot style and plot. The two per-viewport freeze columns are appended after
		/// plot only when tileMode is false.
		/// </summary>
		internal void InitializeColumns(ITypedList dataSource, ImageList imageList, bool tileMode, bool plotStyleMode, LinetypeCache ltypeCache)
		{
			// Figure out the column widths
			DataGridTextBoxColumn nameColumn = new DataGridTextBoxColumn();
			nameColumn.HeaderText = LocalResources.GetString("Name");
			nameColumn.MappingName = "Name";
			nameColumn.NullText = "";
			// KeyDown sets the Delete/Backspace flag, Enter seeds a wildcard into an empty name,
			// and TextChanged pushes each keystroke into the filter.
			nameColumn.TextBox.TextChanged += new EventHandler(this.TextBox_TextChanged);
			nameColumn.TextBox.Enter += new EventHandler(this.TextBox_Enter);
			nameColumn.TextBox.KeyDown += new KeyEventHandler(this.TextBox_KeyDown);
			nameColumn.TextBox.AcceptsReturn = true;

			TableStyle.GridColumnStyles.AddRange(new DataGridColumnStyle[]
				{
					new FilterGridIconColumn(imageList, "IsUsed", LocalResources.GetString("Status"), new IconPropertyPainter(imageList, 15, 25, 23, true)),
					nameColumn,
					new FilterGridIconColumn(imageList, "IsOn", LocalResources.GetString("On"), new IconPropertyPainter(imageList, 9, 2, 18, true)),
					new FilterGridIconColumn(imageList, "IsFrozen", LocalResources.GetString("FreezeInAllVP"), new IconPropertyPainter(imageList, 0, 6, 22, true)),
					new FilterGridIconColumn(imageList, "IsLocked", LocalResources.GetString("Lock"), new IconPropertyPainter(imageList, 5, 8, 19, true)),
					new FilterGridButtonColumn(typeof(Autodesk.AutoCAD.Colors.Color), "Color", LocalResources.GetString("Color"), new ColorPropertyPainter(imageList, 39), new ColorPropertyEditor()),
					new FilterGridButtonColumn(typeof(string), "LinetypeName", LocalResources.GetString("Linetype"), new TextPropertyPainter(false), new LinetypePropertyEditor(ltypeCache)),
					new FilterGridButtonColumn(typeof(LineWeight), "LineWeight", LocalResources.GetString("Lineweight"), new LineWeightPropertyPainter(), new LineWeightPropertyEditor()),
					new FilterGridPlotStyleColumn(typeof(string), "PlotStyleName", LocalResources.GetString("PlotStyle"), new TextPropertyPainter(false), new PlotStylePropertyEditor(), plotStyleMode),
					new FilterGridIconColumn(imageList, "IsPlottable", LocalResources.GetString("Plot"), new IconPropertyPainter(imageList, 35, 36, 37, true)),
				});

			if (!tileMode)
			{
				TableStyle.GridColumnStyles.AddRange(new DataGridColumnStyle[]
					{
						new FilterGridIconColumn(imageList, "ViewportVisibilityCurrent", LocalResources.GetString("CurrentVPFreeze"), new IconPropertyPainter(imageList, 12, 13, 21, true)),
		new FilterGridIconColumn(imageList, "ViewportVisibilityDefault", LocalResources.GetString("NewVPFreeze"), new IconPropertyPainter(imageList, 12, 13, 21, true))
					});
			}
			// Runs only after every column style has been added to TableStyle.
			InitializeColumns(dataSource);
			TableStyle.AllowSorting = false;
			TableStyle.RowHeadersVisible = true;
			TableStyle.ColumnHeadersVisible = true;
			TableStyle.GridLineStyle = System.Windows.Forms.DataGridLineStyle.Solid;
		}

		/// <summary>
		/// Removes every row whose filter is empty, not just the row at the given index. It scans
		/// from the last row down so that RemoveAt does not shift rows still waiting to be checked.
		/// Example: with rows 0–3 and rows 1 and 3 empty, row 3 is removed first, then row 1.
		/// </summary>
		internal void DeleteEmptyRow(int index)
		{
			for (int i = ListManager.List.Count-1; i >= 0; i--)
			{
				if (IsRowEmpty(i))
				{
					this.ListManager.List.RemoveAt(i);
				}
			}
			this.Invalidate();
		}

		internal bool IsRowEmpty(int i)
		{
			// The list must hold FilterComponent items, and i must be a valid row index.
			return ((FilterComponent)ListManager.List[i]).IsEmpty;
		}

		/// <summary>
		/// Set by KeyDown for Delete/Backspace, cleared by any other key and on Enter; read by
		/// TextChanged and ColumnStartedEditing.
		/// </summary>
		bool lastKeyWasDelOrBackSpace_ = false;

		private void TextBox_TextChanged(object sender, EventArgs e)
		{
			TextBox textBox = (TextBox)sender;
			FilterView filters = (FilterView)ListManager.List;

			try
			{
				// Item-change notifications stay off while the name is written and the filter is
				// refreshed; the finally block turns them back on even if UpdateFilter throws.
				filters.SuppressItemChanged = true;
				((FilterComponent)ListManager.Current).Name = textBox.Text;
				((FilterEditor)FindForm()).UpdateFilter();
			}
			finally
			{
				filters.SuppressItemChanged = false;
			}

			// Acts only when the user erased the text with Delete/Backspace and the whole row is
			// now empty. The restart is queued first, so it runs after the edit has ended without
			// aborting and after the delete. The pending new row is kept.
			if (lastKeyWasDelOrBackSpace_ && textBox.Text.Length == 0 && IsRowEmpty(CurrentRowIndex))
			{
				AsyncRestartEditing();
				EndEdit(TableStyle.GridColumnStyles["Name"], CurrentRowIndex, false);
				if (filters.PendingItem != filters[CurrentRowIndex])
				{
					DeleteEmptyRow(CurrentRowIndex);
				}
			}
		}

		private void TextBox_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back)
			{
				lastKeyWasDelOrBackSpace_ = true;
				return;
			}

			lastKeyWasDelOrBackSpace_ = false;
		}

		private void TextBox_Enter(object sender, EventArgs e)
		{
			lastKeyWasDelOrBackSpace_ = false;
			// With an empty name, SendStar is queued so that the wildcard is typed once the text
			// box exists.
			if (((TextBox)sender).Text.Length == 0)
			{	// This delayed edit is needed because the TextBox has not
				//  been created at the time this event handler is called.
				BeginInvoke(new MethodInvoker(SendStar));
			}
		}

		/// <summary>
		/// Moves focus to the name box and pumps messages so the focus change settles. If the box
		/// is still empty and focused, it sends Backspace, an asterisk and Left, leaving "*" with
		/// the caret before it. Typing "A" then gives "A*".
		/// </summary>
		private void SendStar()
		{
			TextBox nameDataBox = ((DataGridTextBoxColumn)TableStyle.GridColumnStyles["Name"]).TextBox;

			nameDataBox.Focus();
			Application.DoEvents();
			if (nameDataBox.Text.Length == 0 && nameDataBox.Focused)
			{	// Substitute our own text for wild cards
				//
				SendKeys.SendWait("{BS}*{LEFT}");
			}
		}

		protected override void ColumnStartedEditing(Rectangle bounds)
		{
			Control focused = GetFocusedControl();

			TextBox nameDataBox = ((DataGridTextBoxColumn)TableStyle.GridColumnStyles["Name"]).TextBox;

			// When the name box was just cleared with Delete/Backspace, the grid is not told that
			// editing began; TextChanged ends and restarts the edit itself.
			if ((object)focused == (object)nameDataBox && lastKeyWasDelOrBackSpace_ && nameDataBox.Text.Length == 0)
			{	// Editing will end for now, but we will re-edit (for user convenience)
				//  in a separate call.
			}
			else
			{
				base.ColumnStartedEditing(bounds);
			}
		}

		/// <summary>
		/// Uses GetFocus below. Returns null when nothing has focus or the handle does not belong
		/// to a .NET control.
		/// </summary>
		internal static Control GetFocusedControl()
		{
			Control control = null;

			IntPtr activeHandle = FilterGrid.GetFocus();
			if (activeHandle != IntPtr.Zero)
			{
				control = Control.FromHandle(activeHandle);
			}

			return control;
		}


		internal delegate void RestartEditingHandler(Control focused);

		/// <summary>
		/// Re-enters edit mode on the current cell's column and row, then gives focus back to the
		/// control that held it when the restart was queued.
		/// </summary>
		private void RestartEditing(Control focused)
		{
			int index = CurrentCell.ColumnNumber;
			BeginEdit(TableStyle.GridColumnStyles[index], CurrentRowIndex);
			if (focused != null)
			{	// Restore focus to the object that had it before starting edit
				//
				focused.Select();
				focused.Focus();
			}
		}

		internal void AsyncRestartEditing()
		{	// Async restart editing is kind of a funky workaround for proper behavior of the
			//  filter grid.  Apparently, a few things cause this grid to just not start up
			//  properly with BeginEdit..
			//
			RestartEditingHandler handler = new RestartEditingHandler(RestartEditing);
			// The focused control is captured now, at queue time, not when RestartEditing later
			// runs.
			this.BeginInvoke(handler, new object[] {GetFocusedControl()});
		}

		#region Grid specific mouse management.
		protected override void OnMouseDown(MouseEventArgs e)
		{
			//   Ignore clicks on the row resize area
			HitTestInfo hi = HitTest(e.X, e.Y);

			// Returning before the base call means a row-height drag can never start.
			if (hi.Type == HitTestType.RowResize)
			{
				return;
			}

			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			//   Ignore moves over the row resize area
			HitTestInfo hi = HitTest(e.X, e.Y);

			// Moves over the row border skip the base handler, so the grid's row-resize handling
			// never sees them.
			if (hi.Type == HitTestType.RowResize)
			{
				return;
			}

			base.OnMouseMove(e);
		}
		#endregion

		[System.Runtime.InteropServices.DllImport("user32.dll")]
		private static extern IntPtr PostMessage(IntPtr h, int m, int wParam, int lParam);

		private static IntPtr GetFocus()
		{
			// user32's GetFocus is not on Mono: the innermost active control of the active form.
			Control c = Form.ActiveForm;
			while (c is ContainerControl && ((ContainerControl)c).ActiveControl != null)
				c = ((ContainerControl)c).ActiveControl;
			return c != null && c.Focused ? c.Handle : IntPtr.Zero;
		}
	}
}
