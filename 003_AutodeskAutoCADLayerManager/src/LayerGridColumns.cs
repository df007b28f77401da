/*
 * Provides the base column style for the layer grid: every cell is painted through a property
 * painter and edited through a property editor, with no edit control of its own. Edit records the
 * row and its original value, EditValue runs the editor on the held value, Commit writes it back
 * only when it changed, and Abort discards it. Selected rows are painted with the highlight color,
 * and the focused current cell gets a one-pixel frame. The mouse and key hooks default to near
 * no-ops for derived columns to extend.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Autodesk.AutoCAD.DatabaseServices;


namespace Autodesk.AutoCAD.LayerManager
{
  #region LayerGridColumns
  internal class LayerGridBaseColumn : DataGridColumnStyle, IEditingEvents
  {
    /// <summary>
    /// Null values are not allowed by default. The highlight brush is created once, from the system
    /// highlight color.
    /// </summary>
    public LayerGridBaseColumn(string mappingName,
        string headerText,
        LayerPropertyPainter painter,
        LayerPropertyEditor editor)
    {
      MappingName = mappingName;
      HeaderText = headerText;
      painter_ = painter;
      AllowNull = false;

      curVal_ = null;
      oldVal_ = null;

      myIndex_ = -1;
      rowBeingEdited_ = -1;
      editor_ = editor;
      backBrush_ = new System.Drawing.SolidBrush(System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Highlight));
    }

    protected object ValueBeingEdited
    {
      get
      {
        return curVal_;
      }

      set
      {
        curVal_ = value;
      }
    }

    public bool AllowNull
    {
      get
      {
        return allowNull_;
      }

      set
      {
        allowNull_ = value;
      }
    }

    protected LayerGrid DataGrid
    {
      get
      {
        return grid_;
      }
    }

    /// <summary>
    /// A rowBeingEdited_ of -1 means no edit is open.
    /// </summary>
    public bool IsEditing
    {
      get
      {
        return !(rowBeingEdited_ == -1);
      }
    }

    public int RowBeingEdited
    {
      get
      {
        return rowBeingEdited_;
      }
    }

    /// <summary>
    /// A press on the row being edited returns true, so the grid skips its own selection handling
    /// for that press.
    /// </summary>
    public virtual bool OnMouseDown(MouseEventArgs e, CurrencyManager source, int rowNum)
    {
      //Can't start editing without being in view so if currently being edited, 
      // ignore the mouse down - it must be on the edit control
      if (RowBeingEdited == rowNum)
        return true;

      return false; //nothing to do
    }

    public virtual bool OnMouseUp(MouseEventArgs e, CurrencyManager source, int rowNum)
    {
      return false; //nothing to do
    }

    /// <summary>
    /// F2 returns true so the grid's base key handling skips it; the grid's ProcessDialogKey opens
    /// the editor through EditValue.
    /// </summary>
    public virtual bool OnKeyDown(KeyEventArgs ke, CurrencyManager source, int rowNum)
    {
      //F2 - means edit grid cell
      if (ke.KeyData == Keys.F2)
        return true;

      return false; //nothing to do
    }

    /// <summary>
    /// Only an open edit on the same row is discarded; nothing is written back.
    /// </summary>
    protected override void Abort(int rowNum)
    {
      if (RowBeingEdited == rowNum)
      {
        object val = ValueBeingEdited;
        rowBeingEdited_ = -1;
        curVal_ = null;
        oldVal_ = null;
      }
    }

    /// <summary>
    /// Compares with the value captured when the edit began, using TriState rules, so a string and
    /// a non-string always count as different.
    /// </summary>
    public bool IsValueDifferent(object val)
    {
      return (!TriState.Equals(val, oldVal_));
    }

    protected override bool Commit(CurrencyManager dataSource, int rowNum)
    {
      // Mono's grid ends the edit when a row is selected; the grid holds IgnoreEndEdit around
      // such selects, so the edit goes on, as on Windows.
      if (DataGrid != null && DataGrid.IgnoreEndEdit)
        return true;
      // The edit is marked closed before writing. If the setter throws, the edit still ends, and
      // the exception reaches the caller.
      if (RowBeingEdited == rowNum && rowNum != -1)
      {
        object val = ValueBeingEdited;

        rowBeingEdited_ = -1;  
        if (IsValueDifferent(val))
        {
          try
          {
            SetColumnValueAtRow(dataSource, rowNum, val);
          }
          catch (System.Reflection.TargetInvocationException e)
          {
            //remap the exception to what was thrown not this wierd one
            throw e.InnerException;
          }
          Invalidate();
        }
        curVal_ = null;
        oldVal_ = null;

      }
      // Always reports success, including when no edit matched the row.
      return true;
    }

    /// <summary>
    /// Every row is a fixed 16 pixels high.
    /// </summary>
    protected override int GetMinimumHeight()
    {
      return 16;
    }

    protected override int GetPreferredHeight(Graphics g, object value)
    {
      return 16;
    }

    /// <summary>
    /// A fixed preferred width of 40 pixels.
    /// </summary>
    protected override Size GetPreferredSize(Graphics g, object value)
    {
      return new Size(40, GetPreferredHeight(g, value));
    }

    /// <summary>
    /// Starts an edit only by recording the row, the working value and the original value.
    /// Read-only columns, rows past the end and values AllowEdit rejects are skipped.
    /// </summary>
    protected override void Edit(CurrencyManager source, int rowNum,
        Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
    {
      if (this.ReadOnly || rowNum >= source.Count)
        return;

      object originalValue = GetColumnValueAtRow(source, rowNum);
      if (!AllowEdit(originalValue))
        return;

      rowBeingEdited_ = rowNum;
      ValueBeingEdited = originalValue;
      oldVal_ = originalValue;
    }

    /// <summary>
    /// A null cell value cannot be edited.
    /// </summary>
    protected virtual bool AllowEdit(object val)
    {
      if (val == null)
        return false;
      return true;
    }

    /// <summary>
    /// All three Paint overloads are sealed and lead to the last one, using the grid's background
    /// and foreground colors.
    /// </summary>
    protected sealed override void Paint(Graphics g,
        Rectangle bounds, CurrencyManager source, int rowNum)
    {
      Paint(g, bounds, source, rowNum, false);
    }

    protected sealed override void Paint(
        Graphics g,
        Rectangle bounds,
        CurrencyManager source,
        int rowNum,
        bool alignToRight)
    {
      using (SolidBrush backBrush = new SolidBrush(DataGrid.BackgroundColor))
      {
        using (SolidBrush foreBrush = new SolidBrush(DataGrid.ForeColor))
        {
          Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
        }
      }
    }

    /// <summary>
    /// The selected-row highlight replaces the given background. The focused current cell is drawn
    /// with a foreground rectangle and a background rectangle inset by one pixel, which leaves a
    /// one-pixel frame.
    /// </summary>
    protected sealed override void Paint(Graphics g,
        Rectangle bounds, CurrencyManager source, int rowNum,
        Brush backBrush, Brush foreBrush, bool alignToRight)
    {
      LayerGrid grid = DataGrid;
      if (grid.IsSelected(rowNum))
        backBrush = backBrush_;

      g.FillRectangle(backBrush, bounds);
      bounds.Inflate(-1, -1);
      // Mono's grid can paint during a list reset, before it knows the list got shorter; a row
      // the list no longer has stays blank.
      if (rowNum >= source.Count)
        return;

      if (grid.Focused)
      {
        if (grid.CurrentRowIndex == rowNum)
        {
          if (myIndex_ == grid.CurrentCell.ColumnNumber)
          {
            g.FillRectangle(foreBrush, bounds);
            bounds.Inflate(-1, -1);
            g.FillRectangle(backBrush, bounds);

            //draw contents as if they are highlighted
            PaintForeground(g, bounds, source, rowNum,
                backBrush, foreBrush, alignToRight);
            return;
          }
        }
      }
      //draw content as if is is not highlighted
      PaintForeground(g, bounds, source, rowNum,
          backBrush, foreBrush, alignToRight);
    }

    protected LayerPropertyPainter Painter
    {
      get
      {
        return painter_;
      }
    }

    /// <summary>
    /// Passes the row's record and its column value to the painter.
    /// </summary>
    protected virtual void PaintForeground(Graphics g, Rectangle bounds,
        CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
    {
      Painter.Paint((AbstractLayerRecord)source.List[rowNum],
          GetColumnValueAtRow(source, rowNum), g,
          bounds, backBrush, foreBrush, DataGrid.Font, alignToRight);
    }

    public virtual string GetToolTipText(CurrencyManager source, int rowNum, ref Rectangle bounds)
    {
      return Painter.GetToolTipText(GetColumnValueAtRow(source, rowNum), ref bounds);
    }

    public virtual SizeF MeasureItem(CurrencyManager source, int rowNum, Graphics g, Font font)
    {
      return Painter.MeasureItem(GetColumnValueAtRow(source, rowNum), g, font);
    }

    protected override void SetDataGridInColumn(System.Windows.Forms.DataGrid value)
    {
      // Mono's column repaints (Invalidate) only through the grid the base call keeps.
      base.SetDataGridInColumn(value);
      // Mono's column collection also calls this with no grid yet; the grid's own call follows.
      if (value == null)
        return;
      // Caches the column's position in the grid's column styles; Paint compares it with the
      // current column number.
      grid_ = (LayerGrid)value;
      myIndex_ = grid_.TableStyle.GridColumnStyles.IndexOf(this);
    }

    protected LayerPropertyEditor Editor
    {
      get
      {
        return editor_;
      }
    }

    /// <summary>
    /// Opens an edit if none is open, and passes the working value to the editor by reference. If
    /// the editor accepts, the value is committed and true is returned. Otherwise, the cell is
    /// repainted, the edit stays open and false is returned. Without an editor, or with a null
    /// value, it returns false.
    /// </summary>
    public virtual bool EditValue(CurrencyManager dataSource, int rowNum, bool mouseUp)
    {
      Rectangle bounds = DataGrid.GetCellBounds(DataGrid.CurrentCell);

      if (!IsEditing)
        Edit(dataSource, rowNum, bounds, false, null);

      if (IsEditing && ValueBeingEdited != null && Editor != null)
      {
        if (Editor.Edit(DataGrid, ref curVal_))
        {
          Commit(dataSource, RowBeingEdited);
          return true;
        }

        Invalidate();
      }

      return false;
    }

    private int myIndex_;
    private LayerPropertyPainter painter_;
    private LayerPropertyEditor editor_;
    private SolidBrush backBrush_;

    private object curVal_;     // value being edited (not on the grid yet)
    private object oldVal_;     // original value

    private bool allowNull_;
    private LayerGrid grid_;
    private int rowBeingEdited_;
  }
  #endregion



}
