/*
 * Extends a data grid to list layer records with one column style per layer property, and adds
 * multi-row selection by ctrl or shift click, rubber-band selection by dragging a box, drag-drop
 * of selected layers, and type-ahead search by name. InitializeColumns must run before anything
 * else: it stores the manager, builds the columns, binds the list, hooks the sort events and makes
 * the current layer's row current. Selection is carried across a sort by layer name: BeforeSort
 * saves the names and clears the selection, and the next OnPaint selects the same names at their
 * new rows. A mouse-up on an already chosen cell, or Space or F2, goes to EditValue, which lets
 * the column edit the row and then copies the accepted value to every other selected row. Each
 * column gets the first chance at mouse-down, mouse-up and key-down before the grid applies its
 * own selection handling.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing;
using System.Collections.Specialized;
using acad = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.LayerManager
{
  internal class LayerGrid : BaseGrid
  {
    /// <summary>
    /// Anchor row for a shift-click range, or -1 when there is none. The first shift-click sets it
    /// from the current row, and any click without shift clears it.
    /// </summary>
    private int lastRowSelected_;
    /// <summary>
    /// Gives the item's position in the bound list, or -1 when it is absent, following
    /// IList.IndexOf.
    /// </summary>
    public int FindItem(object item)
    {
      return ListManager.List.IndexOf(item);
    }
    /// <summary>
    /// Start corner of a rubber-band box in client coordinates. An X of -1 means no box is in
    /// progress; a left press sets it, and a press on a column resize border, a non-left press or a
    /// loss of focus clears it.
    /// </summary>
    private Point selectBox0_ = new Point(-1, -1);
    private LayerViewManager mgr_;
    /// <summary>
    /// Runs after typing stops and clears the type-ahead prefix, so the next key starts a new
    /// search.
    /// </summary>
    private System.Windows.Forms.Timer charTimer_ = new System.Windows.Forms.Timer();
    /// <summary>
    /// Lowercase prefix built from the keys typed so far; ProcessDialogChar matches it against
    /// layer names.
    /// </summary>
    private string findString_ = "";

    //selection box and stuff
    bool preview_;
    /// <summary>
    /// Small rectangle around a mouse-down point in the first two columns. Moving outside it with
    /// the left button held starts a drag-drop; Rectangle.Empty turns dragging off.
    /// </summary>
    private Rectangle dragBox_;
    /// <summary>
    /// Moving corner of the rubber-band box, taken from the latest mouse-move.
    /// </summary>
    private Point selectBox1_;

    /// <summary>
    /// Ends a type-ahead run: empties the prefix and stops the timer until the next key restarts
    /// it.
    /// </summary>
    private void charTimer__Tick(object sender, EventArgs e)
    {
      findString_ = "";
      charTimer_.Enabled = false;
    }

    /// <summary>
    /// No anchor row exists until a shift-click sets one.
    /// </summary>
    internal LayerGrid()
    {
      lastRowSelected_ = -1;
    }

    /// <summary>
    /// Assumes the grid sits two containers deep inside a Form; the cast throws
    /// InvalidCastException if it does not.
    /// </summary>
    internal Form ParentForm
    {
      get
      {
        return (Form)this.Parent.Parent;
      }
    }

    /// <summary>
    /// Adds ten fixed columns, two viewport-freeze columns when the drawing is not in tile mode,
    /// and a description column unless this is a preview. A non-preview grid in tile mode has 11
    /// columns; a preview grid outside tile mode has 12. Status is always column 0 and Name column
    /// 1, and the mouse and double-click handlers rely on that through their "h.Column &lt; 2"
    /// tests.
    /// </summary>
    internal void InitializeColumns(LayerViewManager mgr, ITypedList dataSource, ImageList imageList, bool preview)
    {
      mgr_ = mgr;
      preview_ = preview;

      GridColumnStylesCollection columnStyles = TableStyle.GridColumnStyles;

      columnStyles.AddRange(
          new DataGridColumnStyle[] {
                                         new LayerGridUsedColumn(
                                             mgr_,
                                             "IsUsed",
                                             LocalResources.GetString("Status"),
                                             new StatusIconPropertyPainter(imageList, 15, 25, 23, 24, 26),
                                             imageList),
                                         new LayerGridNameColumn(
                                             mgr_,
                                             "Name",
                                             LocalResources.GetString("Name"),
                                             new TextPropertyPainter(false)),
                                         new LayerGridBaseColumn(
                                             "IsOn",
                                             LocalResources.GetString("On"),
                                             new IconPropertyPainter(imageList, 9, 2, 18),
                                             new TriStatePropertyEditor()),
                                         new LayerGridBaseColumn(
                                             "IsFrozen",
                                             LocalResources.GetString("FreezeInAllVP"),
                                             new IconPropertyPainter(imageList, 0, 6, 22),
                                             new TriStatePropertyEditor()),
                                         new LayerGridBaseColumn(
                                             "IsLocked",
                                             LocalResources.GetString("Lock"),
                                             new IconPropertyPainter(imageList, 5, 8, 19),
                                             new TriStatePropertyEditor()),
                                         new LayerGridBaseColumn(
                                             "Color",
                                             LocalResources.GetString("Color"),
                                             new ColorPropertyPainter(imageList, 39),
                                             new ColorPropertyEditor()),
                                         new LayerGridBaseColumn(
                                             "LinetypeName",
                                             LocalResources.GetString("Linetype"),
                                             new TextPropertyPainter(false),
                                             new LinetypePropertyEditor(mgr_.LinetypeCache)),
                                         new LayerGridBaseColumn(
                                             "LineWeight",
                                             LocalResources.GetString("Lineweight"),
                                             new LineWeightPropertyPainter(),
                                             new LineWeightPropertyEditor()),
                                         new LayerGridBaseColumn(
                                             "PlotStyleName",
                                             LocalResources.GetString("PlotStyle"),
                                             new TextPropertyPainter(mgr_.CurrentDatabase.PlotStyleMode),
                                             new PlotStylePropertyEditor()),
                                         new LayerGridBaseColumn(
                                             "IsPlottable",
                                             LocalResources.GetString("Plot"),
                                             new PlottablePropertyPainter(imageList, 35, 36, 37, 38),
                                             new TriStatePropertyEditor())
                                     });
      // TileMode false means a layout is active, so the per-viewport freeze columns are added
      // after the ten fixed ones.
      if (!mgr.CurrentDatabase.TileMode)
      {
        columnStyles.AddRange(
            new DataGridColumnStyle[] {
                                           new LayerGridBaseColumn(
                                               "ViewportVisibilityCurrent",
                                               LocalResources.GetString("CurrentVPFreeze"),
                                               new IconPropertyPainter(imageList, 12, 13, 21),
                                               new TriStatePropertyEditor()),
                                           new LayerGridBaseColumn(
                                               "ViewportVisibilityDefault",
                                               LocalResources.GetString("NewVPFreeze"),
                                               new IconPropertyPainter(
                                               imageList,
                                               12, 13,
                                               21),
                                               new TriStatePropertyEditor())
                                       });
      }
      // A preview grid leaves out the description column.
      if (!preview)
      {
        TableStyle.GridColumnStyles.Add(new LayerGridTextColumn(
            "Description",
            LocalResources.GetString("Description"),
            new TextPropertyPainter(false)));
      }

      // Mono's grid moves to the first row of an empty list that a reset fills again before it
      // rebuilds its rows, fails there and takes no current cell after; bound anew, it has them.
      ((IBindingList)dataSource).ListChanged += delegate(object sender, ListChangedEventArgs e)
      {
        // A reset that leaves no current position while the list still has rows is the state the
        // comment above describes; binding to null and back rebuilds the rows.
        if (e.ListChangedType == ListChangedType.Reset && ListManager != null && ListManager.Position < 0 && ListManager.Count > 0)
        {
          DataSource = null;
          DataSource = dataSource;
        }
      };
      // Binds the list after all column styles are in place.
      InitializeColumns(dataSource);
      // The sort hooks and the initial current-row setup need the concrete LayerView; any other
      // list skips them.
      LayerView lv = ListManager.List as LayerView;
      if (lv != null)
      {
        lv.BeforeSort += new EventHandler(layerView_BeforeSort);
        lv.AfterSort += new EventHandler(layerView_AfterSort);

        // With no saved sort property, the list is sorted by layer name, ascending.
        if (Commands.Current.SortProperty == null)
          lv.ApplySort(
              TableStyle.GridColumnStyles["Name"].PropertyDescriptor, ListSortDirection.Ascending);

        //find current layer and make it current in the grid too
        if (!preview)
        {
          // Mono's grid takes a current cell only once its window exists.
          if (!IsHandleCreated)
            CreateHandle();
          // Matches by reference against the manager's current layer and puts the current cell on
          // column 1, Name. If no row matches, the current cell stays where it was.
          for (int i = 0; i < lv.Count; i++)
          {
            if ((object)lv[i] == (object)mgr.CurrentLayer)
              CurrentCell = new DataGridCell(i, 1);

          }
        }
      }

    }

    /// <summary>
    /// Exposes the base currency manager publicly; every row loop in this class walks its Count and
    /// List.
    /// </summary>
    new public CurrencyManager ListManager
    {
      get
      {
        return base.ListManager;
      }
    }

    /// <summary>
    /// Stops counting at the second selected row. With rows 0 and 3 selected, the loop ends at
    /// index 3 with cnt 2 and returns true; with only row 3 selected, it scans every row and
    /// returns false.
    /// </summary>
    public bool MultipleSelection
    {
      get
      {
        int cnt = 0;

        for (int idx = 0; idx < ListManager.Count && cnt < 2; idx++)
          if (IsSelected(idx))
            cnt++;

        return cnt > 1;
      }
    }

    /// <summary>
    /// The cast throws if a column style is not a LayerGridBaseColumn.
    /// </summary>
    private LayerGridBaseColumn GetColumnAt(int i)
    {
      return (LayerGridBaseColumn)TableStyle.GridColumnStyles[i];
    }

    /// <summary>
    /// Records the left press for OnMouseUp, prepares the drag and rubber-band state, and then
    /// applies ctrl, shift or plain-click selection to the clicked cell.
    /// </summary>
    protected override void OnMouseDown(MouseEventArgs e)
    {
      if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
        leftButtonDown_ = true;

      HitTestInfo h = HitTest(e.X, e.Y);
      // A rubber band starts only on a plain left press that is not on a column resize border; any
      // other press marks the box inactive.
      if (h.Type != DataGrid.HitTestType.ColumnResize && e.Button == MouseButtons.Left)
        selectBox0_ = new Point(e.X, e.Y);
      else
        selectBox0_.X = -1;

      if (h.Type == DataGrid.HitTestType.Cell)
      {
        // Dragging layers out of the grid starts only from the Status or Name column.
        if (h.Column < 2)  //only for name and first column
        {
          Size dragSize = SystemInformation.DragSize;
          dragBox_ = new Rectangle(
              new Point(e.X - dragSize.Width / 2, e.Y - dragSize.Height / 2), dragSize);
        }
        else
          dragBox_ = Rectangle.Empty;

        int iRow = h.Row;

        bool ctrl = (Control.ModifierKeys & Keys.Control) == Keys.Control;
        bool shift = (Control.ModifierKeys & Keys.Shift) == Keys.Shift;

        // The first shift-click anchors on the row that is current before this click; later
        // shift-clicks keep that anchor.
        if (shift)
        {
          if (lastRowSelected_ < 0)
            lastRowSelected_ = CurrentRowIndex;
        }
        else
          lastRowSelected_ = -1;

        // A ctrl-click toggles one row and returns without base handling. Unselecting the current
        // row moves the current cell to another selected row, because the current row cannot
        // simply be dropped.
        if (ctrl)
        {
          if (IsSelected(iRow))
          {
            if (CurrentRowIndex == iRow)
              MoveSelectionAwayFromCurrent(h.Column);
            else
              UnSelect(iRow);
          }
          else
            CurrentCell = new DataGridCell(iRow, h.Column);
          return;
        }
        // If column knows it needs to do something more than our multiselecting - let it OnMouseDown
        if (GetColumnAt(h.Column).OnMouseDown(e, ListManager, h.Row))
          return;

        // When a plain click lands on a row that is already in a multiple selection, base handling
        // is skipped so the selection survives and OnMouseUp can edit all selected rows.
        if (shift || !MultipleSelection || !IsSelected(iRow))
        {
          // If it was single select or not already selected but shift was down, result in select of clicked
          base.OnMouseDown(e);
        }

        // Selects the whole range between the anchor and the new current row, in either direction.
        // With anchor 2 and a click on row 5, base handling makes row 5 current and the loop
        // selects rows 2 to 5.
        if (shift && lastRowSelected_ >= 0)
        {
          //shift-select all rows between (including them)
          for (int idx = Math.Min(lastRowSelected_, CurrentRowIndex);
              idx <= Math.Max(lastRowSelected_, CurrentRowIndex);
              idx++)
          {
            Select(idx);
          }
        }
        return;
      }
      else if (h.Type == DataGrid.HitTestType.None)
      {
        // A click below the rows or outside any cell clears the whole selection.
        UnSelectAll();
      }

      // Clicks on headers or empty space never start a drag.
      dragBox_ = Rectangle.Empty;
      base.OnMouseDown(e);
    }

    private Rectangle selectRect_;

    /// <summary>
    /// The setter repaints both the old and the new box one pixel wider and taller, because
    /// DrawRectangle covers Width + 1 by Height + 1 pixels.
    /// </summary>
    private Rectangle SelectRectangle
    {
      get
      {
        return selectRect_;
      }
      set
      {
        if (!selectRect_.IsEmpty)
        {
          Rectangle r = selectRect_;
          r.Height += 1;
          r.Width += 1;
          this.Invalidate(r);
        }
        if (!value.IsEmpty)
        {
          Rectangle r = value;
          r.Height += 1;
          r.Width += 1;
          this.Invalidate(r);
        }
        selectRect_ = value;
      }
    }

    /// <summary>
    /// Set by a left press in this grid and consumed by the next mouse-up, so a release that began
    /// elsewhere never starts an edit.
    /// </summary>
    bool leftButtonDown_;

    /// <summary>
    /// Ends any drag or rubber band. A plain left click without a box can then collapse a multiple
    /// selection, or start an edit of the clicked cell.
    /// </summary>
    protected override void OnMouseUp(MouseEventArgs e)
    {
      bool wasDown = leftButtonDown_;
      leftButtonDown_ = false;

      dragBox_ = Rectangle.Empty;
      bool hadRectangle = !SelectRectangle.IsEmpty;
      // Setting Empty also repaints the area the box covered, which erases it.
      SelectRectangle = Rectangle.Empty;

      base.OnMouseUp(e);

      // A release that finishes a rubber-band box only changes the selection and never edits.
      if (
          (e.Button & MouseButtons.Left) == MouseButtons.Left
          && !hadRectangle)
      {
        if (wasDown)
        {
          //we want to turn off multiselect if it is on when the user
          // clicks on a field that means change vs. meaning multiselect
          HitTestInfo h = HitTest(e.X, e.Y);
          if (h.Type == DataGrid.HitTestType.Cell)
          {
            bool ctrl = (Control.ModifierKeys & Keys.Control) == Keys.Control;
            bool shift = (Control.ModifierKeys & Keys.Shift) == Keys.Shift;
            bool multiple = MultipleSelection;

            // A plain click on Status or Name while several rows are selected collapses the
            // selection to the clicked cell.
            if (!shift && !ctrl && multiple && h.Column < 2)  //only for name and first column
            {
              UnSelectAll();
              CurrentCell = new DataGridCell(h.Row, h.Column);
            }
            else if (!ctrl && !shift)
            {
              // Edits only when the click lands on a row of a multiple selection or on the cell
              // that was already current. The first click on a cell makes it current, and a second
              // click on the same cell opens its editor.
              if (multiple && IsSelected(h.Row)
                  || (h.Row == CurrentRowIndex && h.Column == CurrentCell.ColumnNumber))
              {
                DataGridColumnStyle col = TableStyle.GridColumnStyles[h.Column];

                // If column knows it needs to do something more than our multiselecting - let it OnMouseUp
                if (GetColumnAt(h.Column).OnMouseUp(e, ListManager, h.Row))
                  return;

                // The edit applies to every selected row when more than one is selected.
                EditValue(col, h.Row, multiple, true);
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Moves the current cell to the lowest-index selected row other than the current one, and
    /// unselects the old current row. If no other row is selected, nothing changes.
    /// </summary>
    public void MoveSelectionAwayFromCurrent(int column)
    {
      int row = -1;

      for (int idx = 0; idx < ListManager.Count; idx++)
        if (IsSelected(idx) && idx != CurrentRowIndex)
        {
          row = idx;
          break;
        }

      if (row >= 0)
      {
        UnSelect(CurrentRowIndex);
        CurrentCell = new DataGridCell(row, column);
      }
    }

    /// <summary>
    /// Selects every row; the current row does not change.
    /// </summary>
    public void SelectAll()
    {
      for (int idx = 0; idx < ListManager.Count; idx++)
        Select(idx);
    }

    /// <summary>
    /// Unselects every row; the current row does not change.
    /// </summary>
    public void UnSelectAll()
    {
      for (int idx = 0; idx < ListManager.Count; idx++)
        UnSelect(idx);
    }

    /// <summary>
    /// After the flip the current row may be unselected, so the current cell moves to a remaining
    /// selected row when one exists.
    /// </summary>
    public void InvertSelection()
    {
      for (int idx = 0; idx < ListManager.Count; idx++)
      {
        if (IsSelected(idx))
          UnSelect(idx);
        else
          Select(idx);
      }
      if (!IsSelected(CurrentRowIndex))
        MoveSelectionAwayFromCurrent(CurrentCell.ColumnNumber);
    }

    /// <summary>
    /// Names of the selected rows other than the current one, saved before a sort; null means no
    /// restore is pending.
    /// </summary>
    private StringCollection selectedItems_;
    /// <summary>
    /// Name of the current row at save time, or null.
    /// </summary>
    private string currentItem_;

    /// <summary>
    /// Called on every paint, but acts on saved names only once, because both fields are cleared
    /// afterwards. Rows are matched by layer name with a case-sensitive compare, so they are found
    /// again after reordering. Afterwards the current row is selected if it is not already.
    /// </summary>
    public void RestoreSelection()
    {
      if (!preview_ && ListManager.Position >= 0)
      {
        if (selectedItems_ != null || currentItem_ != null)
        {
          for (int idx = 0; idx < ListManager.Count; idx++)
          {
            // Stops scanning once every saved name has been placed.
            if (selectedItems_.Count == 0 && currentItem_ == null)
              break;

            string name = (string)((AbstractLayerRecord)ListManager.List[idx]).Name;

            if (currentItem_ != null && String.Compare(currentItem_, name) == 0)
            {
              // The saved current layer becomes current again at its new row.
              CurrentRowIndex = idx;
              Select(CurrentRowIndex);
              currentItem_ = null;
            }

            int iFnd = selectedItems_.IndexOf(name);
            if (iFnd >= 0)
            {
              Select(idx);
              // Removing each found name lets the loop above stop early.
              selectedItems_.RemoveAt(iFnd);
            }
          }
          selectedItems_ = null;
          currentItem_ = null;
        }
        if (!IsSelected(CurrentRowIndex))
        {
          // IgnoreEndEdit makes a column's Commit return at once, so this select leaves a running
          // edit open.
          try
          {
            IgnoreEndEdit = true;
            Select(CurrentRowIndex);
          }
          finally
          {
            IgnoreEndEdit = false;
          }
        }
      }
    }

    /// <summary>
    /// Does nothing while a save is already pending, so a second sort before the next paint cannot
    /// overwrite the names with the already cleared selection. With clear set, each saved row is
    /// also unselected.
    /// </summary>
    public void SaveSelection(bool clear)
    {
      if (this.selectedItems_ != null)
        return;

      this.selectedItems_ = new StringCollection();

      for (int idx = 0; idx < ListManager.Count; idx++)
      {
        if (IsSelected(idx))
        {
          if (idx == CurrentRowIndex)
            currentItem_ = (string)((AbstractLayerRecord)ListManager.List[idx]).Name;
          else
            selectedItems_.Add((string)((AbstractLayerRecord)ListManager.List[idx]).Name);

          if (clear)
            UnSelect(idx);
        }
      }
    }

    /// <summary>
    /// Rows change positions during a sort, so the selection is saved by name and cleared here;
    /// OnPaint restores it.
    /// </summary>
    private void layerView_BeforeSort(object sender, EventArgs e)
    {
      SaveSelection(true);
    }

    private void layerView_AfterSort(object sender, EventArgs e)
    {
    }

    /// <summary>
    /// Errors are cleared both before and after the key is handled. Return ends the current edit,
    /// and on the Name column it also triggers the new-layer menu item. Delete with any modifiers
    /// triggers the delete-layer menu item. Both keys are consumed even when the menu item is
    /// disabled.
    /// </summary>
    protected override bool ProcessDialogKey(Keys keyData)
    {
      try
      {
        LayerViewManager.ClearErrors();

        DataGridColumnStyle col = TableStyle.GridColumnStyles[
            CurrentCell.ColumnNumber];

        if (keyData == Keys.Return)
        {
          EndEdit(col, CurrentRowIndex, false);
          if (col != null && col.MappingName == "Name")
          {
            // FindForm must give the MainForm that owns the context menu items; the cast throws
            // otherwise.
            MainForm parentForm = (MainForm)this.FindForm();
            if (parentForm.ID_MENUITEM_LISTCTX_NEWLAYER.Enabled)
              parentForm.ID_MENUITEM_LISTCTX_NEWLAYER.PerformClick();

            return true;
          }
        }
        else if ((keyData & Keys.KeyCode) == Keys.Delete)
        {
          MainForm parentForm = (MainForm)this.FindForm();

          if (parentForm.ID_MENUITEM_LISTCTX_DELETELAYER.Enabled)
            parentForm.ID_MENUITEM_LISTCTX_DELETELAYER.PerformClick();

          return true;
        }

        bool handled = base.ProcessDialogKey(keyData);

        if (!handled && (keyData == Keys.Space) || (keyData == Keys.F2))
          EditValue(col, CurrentRowIndex, MultipleSelection, false);

        return handled;
      }
      finally
      {
        LayerViewManager.ClearErrors();
      }
    }

    /// <summary>
    /// Sets the row as the list position, then asks the column to edit it. A true result, or an
    /// InvalidPropertyValueException carrying a proposed value, counts as an accepted edit. With
    /// multiple set, the accepted value is then written to every other selected row.
    /// </summary>
    protected void EditValue(DataGridColumnStyle col, int row, bool multiple, bool mouseUp)
    {
      try
      {
        LayerViewManager.ClearErrors();

        if (col is IEditingEvents)
        {
          object newValue = null;
          bool stillEdit = false;
          try
          {
            // Positioning first makes ListManager.Current the edited row, which the value copy
            // below reads from.
            ListManager.Position = row;
            stillEdit = ((IEditingEvents)col).EditValue(ListManager, row, mouseUp);
          }
          catch (InvalidPropertyValueException ex)
          {
            LayerViewManager.ReportError(ex);
            // After a rejected value, the rejected proposal is still copied to the other selected
            // rows, each of which can reject it on its own.
            newValue = ex.ProposedValue;
            stillEdit = true;
          }

          if (stillEdit)
          {
            if (multiple)
            {
              if (newValue == null)
                newValue = col.PropertyDescriptor.GetValue(ListManager.Current);

              // A DBNull value is replaced by true before it is copied.
              if (DBNull.Value == newValue)
                newValue = true;

              for (int i = 0; i < ListManager.Count; i++)
              {
                if (IsSelected(i) && i != row)
                {
                  object list = ListManager.List[i];
                  try
                  {
                    // A failure on one row is reported and the loop goes on with the rest.
                    col.PropertyDescriptor.SetValue(list, newValue);
                  }
                  catch (InvalidPropertyValueException ex)
                  {
                    LayerViewManager.ReportError(ex);
                  }
                }
              }
            }
          }
        }
      }
      finally
      {
        LayerViewManager.ClearErrors();
      }
    }

    #region Mouse Events
    /// <summary>
    /// Losing focus cancels any rubber-band box that has not been drawn yet.
    /// </summary>
    protected override void OnLostFocus(EventArgs e)
    {
      selectBox0_.X = -1;
      base.OnLostFocus(e);
    }

    /// <summary>
    /// With the left button held, leaving the drag rectangle starts a drag-drop, which takes
    /// precedence. Otherwise, a pending press point turns the mouse move into a rubber-band
    /// selection.
    /// </summary>
    protected override void OnMouseMove(MouseEventArgs e)
    {
      if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
      {
        if (!dragBox_.IsEmpty && !dragBox_.Contains(e.X, e.Y))
        {
          //make into a drag drop?
          ArrayList selectedItems = new ArrayList();

          for (int idx = 0; idx < ListManager.Count; idx++)
            if (IsSelected(idx))
            {
              // Only LayerRecord items are dragged; other selected record types are skipped.
              LayerRecord r = ListManager.List[idx] as LayerRecord;
              if (r != null)
                selectedItems.Add(ListManager.List[idx]);
            }
          if (selectedItems.Count > 0)
            DoDragDrop(selectedItems, DragDropEffects.Move);
        }
        else if (selectBox0_.X >= 0 &&  //on this control
            selectBox0_.Y >= 0)
        {
          selectBox1_ = new Point(e.X, e.Y);

          // Builds the box from the smaller and larger X and Y of the two corners, so dragging in
          // any direction gives a positive size.
          int t = selectBox0_.X;
          if (t > selectBox1_.X)
            t = selectBox1_.X;
          int l = selectBox0_.Y;
          if (l > selectBox1_.Y)
            l = selectBox1_.Y;
          int r = selectBox1_.X;
          if (r < selectBox0_.X)
            r = selectBox0_.X;
          int b = selectBox1_.Y;
          if (b < selectBox0_.Y)
            b = selectBox0_.Y;

          Rectangle rect = Rectangle.FromLTRB(t, l, r, b);

          // The box starts only after it grows past 5 pixels in either direction. A press at
          // (10,40) moved to (8,100) gives a 2 by 60 box, which qualifies.
          if (rect.Width > 5 || rect.Height > 5)
          {
            if (rect != SelectRectangle)
              SelectRectangle = rect;

            int y1;
            // The top corner maps to its row, a top edge in the column header maps to row 0, and
            // any other spot aborts the selection.
            HitTestInfo h = HitTest(rect.Location);
            switch (h.Type)
            {
              case DataGrid.HitTestType.Cell: y1 = h.Row; break;
              case DataGrid.HitTestType.ColumnHeader: y1 = 0; break;
              default: y1 = -1; break;
            }
            if (y1 >= 0)
            {
              int y2;
              h = HitTest(rect.Right, rect.Bottom);
              switch (h.Type)
              {
                case DataGrid.HitTestType.Cell: y2 = h.Row; break;
                // A bottom corner below the last row extends the selection to the last row.
                case DataGrid.HitTestType.None: y2 = ListManager.List.Count - 1; break;
                default: y2 = -1; break;
              }
              if (y2 >= 0)
              {
                // Rows above the box are unselected, the box rows are selected with the first one
                // current, and rows below are unselected. With y1 = 2 and y2 = 4 in a list of 7
                // rows, rows 0 and 1 are cleared, row 2 becomes current, rows 2 to 4 are selected,
                // and rows 5 and 6 are cleared.
                int i;
                for (i = 0; i < y1; i++)
                  UnSelect(i);

                if (i <= y2)
                {
                  CurrentRowIndex = i;
                  for (; i <= y2; i++)
                    Select(i);
                }
                for (; i < ListManager.List.Count; i++)
                  UnSelect(i);
              }
            }
          }
        }
      }

      base.OnMouseMove(e);
    }
    #endregion

    #region Utilities
    /// <summary>
    /// Makes the single current row's layer the drawing's current layer. It refuses when several
    /// rows are selected, and for layers that are frozen, erased or dependent. An off layer can be
    /// turned on first, and it becomes current whether or not the user agrees.
    /// </summary>
    internal void SetCurrentLayer()
    {
      if (MultipleSelection)
      {
        LayerViewManager.ShowMessage(
            LocalResources.GetString("IDS_NOM_LAYER_CURRENT_MULTIPLE"));
        return;
      }

      LayerRecord r = mgr_.CurrentView[CurrentRowIndex] as LayerRecord;
      if (r != null)
      {
        if ((object)mgr_.CurrentLayer != (object)r)
        {
          LayerTableRecord real = r.RealLayer;
          if (real.IsFrozen || real.IsErased || real.IsDependent)
            LayerViewManager.ShowMessage(
                LocalResources.GetString("IDS_NOM_LAYER_CURRENT_INVALID"));
          else
          {
            if (real.IsOff)
            {
              if (DialogResult.Yes == LayerViewManager.ShowMessage(
                  LocalResources.GetString("InfoCurrentLayerTurnedOff"),
                  MessageBoxButtons.YesNo))
                r.IsOn = true;
            }
            mgr_.CurrentLayer = r;
          }
        }
      }
    }

    /// <summary>
    /// Uses the live mouse position. A double-click on Status or Name sets the current layer
    /// instead of running the base handling.
    /// </summary>
    protected override void OnDoubleClick(EventArgs e)
    {
      HitTestInfo h = HitTest(this.PointToClient(Control.MousePosition));

      if (h.Type == DataGrid.HitTestType.Cell)
      {
        if (h.Column < 2)  //only for name and first column
        {
          SetCurrentLayer();
          return;
        }
      }

      base.OnDoubleClick(e);
    }

    private LayerGridBaseColumn CurrentColumn
    {
      get
      {
        return (LayerGridBaseColumn)TableStyle.GridColumnStyles[CurrentCell.ColumnNumber];
      }
    }

    /// <summary>
    /// The current column handles the key first. The base column consumes F2, so the base grid
    /// skips it.
    /// </summary>
    protected override void OnKeyDown(KeyEventArgs ke)
    {
      // If column knows it needs to do something more than our multiselecting - let it
      if (CurrentColumn.OnKeyDown(ke, ListManager, CurrentRowIndex))
        return;

      base.OnKeyDown(ke);
    }

    /// <summary>
    /// Restores a selection saved before a sort once the reordered rows are painted, then draws the
    /// rubber-band box on top.
    /// </summary>
    protected override void OnPaint(PaintEventArgs pe)
    {
      base.OnPaint(pe);
      RestoreSelection();
      if (!SelectRectangle.IsEmpty)
      {
        pe.Graphics.DrawRectangle(Pens.Black, SelectRectangle);
      }
    }

    /// <summary>
    /// Repaints the current cell on entry, because columns draw the current-cell frame only while
    /// the grid has focus.
    /// </summary>
    protected override void OnEnter(EventArgs e)
    {
      base.OnEnter(e);
      if (ListManager.Position >= 0)
        Invalidate(GetCurrentCellBounds());
    }

    /// <summary>
    /// Type-ahead works on unmodified keys only. Pressing the same single letter again keeps the
    /// prefix one character long and moves to the next name starting with it. A longer prefix
    /// searches from the current row, so the current row stays when it still matches. The search
    /// runs from begin to the end, then wraps to search from 0 up to begin.
    /// </summary>
    protected override bool ProcessDialogChar(char charCode)
    {
      if (Control.ModifierKeys == Keys.None)
      {
        charTimer_.Stop();
        charTimer_.Start();
        charTimer_.Interval = 1000;
        charTimer_.Tick += new EventHandler(charTimer__Tick);

        IList rows = ListManager.List;
        int begin = CurrentRowIndex;
        int end = rows.Count;

        charCode = char.ToLower(charCode);

        // With rows Alpha, Beta and Axis and row 0 current, pressing "a" searches rows 1 to 2 and
        // finds Axis. Pressing "a" again leaves the prefix as "a", finds nothing in row 3, wraps
        // and finds Alpha.
        if (findString_.Length != 1 || findString_[0] != charCode)
          findString_ += charCode; //accumulate

        if (findString_.Length == 1) //start with next row
          begin = CurrentRowIndex + 1;

        for (int i = 0; i < 2; i++)
        {
          for (int row = begin; row < end; row++)
          {
            // Compares only the first findString_.Length characters and ignores case.
            if (String.Compare(
                (string)((AbstractLayerRecord)rows[row]).Name, 0,
                findString_, 0, findString_.Length, true) == 0)
            {
              if (CurrentRowIndex != row)
              {
                UnSelectAll();
                CurrentCell = new DataGridCell(row, CurrentCell.ColumnNumber);
              }
              return true;
            }
          }
          end = begin;
          begin = 0;
        }
      }
      // If no row matches, the character goes to the base grid.
      return base.ProcessDialogChar(charCode);
    }
    #endregion


  }
}
