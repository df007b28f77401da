using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.LayerManager
{
    /// <summary>
    /// Most common Grid column parent.  Implements a text box editor.
    /// </summary>
    internal class LayerGridTextColumn : LayerGridBaseColumn
    {
        #region implementation
        ///<summary>
        /// Constructor
        ///</summary>
        internal LayerGridTextColumn(string mappingName, string headerText,
        LayerPropertyPainter view)
        : base(mappingName, headerText, view, null)
        {
            // One hidden text box per column, reused for every row and moved into whichever grid
            // owns the column.
            editor_ = new LayerGridTextBox();
            editor_.Visible = false;
            editor_.Validating += new CancelEventHandler(editor__Validating);
            editor_.VisibleChanged += new EventHandler(editor__VisibleChanged);
            // The timer delays rename so a second click can be recognized as a double click
            // instead of starting an edit.
            renameTimer_.Tick += new EventHandler(renameTimer_Tick);
        }

        private static int GetDoubleClickTime()
        {
            return SystemInformation.DoubleClickTime;
        }

        Timer renameTimer_ = new Timer();

        /// <summary>
        /// Called by the grid to initiate rename.
        /// </summary>
        /// <param name="source"></param>
        /// <param name="rowNum"></param>
        public void BeginEdit(CurrencyManager source, int rowNum)
        {
            // Subclasses may refuse the edit, in which case the box is never shown.
            if(!OnBeginEdit(source, rowNum))
                return;

            string value = null;
            // DBNull means no single value, so the editor starts empty.
            if(ValueBeingEdited != DBNull.Value)
                value = (string)ValueBeingEdited;

            editor_.Show(DataGrid, value);
        }

        /// <summary>
        /// Called when about to initiate rename.
        /// </summary>
        /// <param name="source"></param>
        /// <param name="rowNum"></param>
        /// <returns>false to cancel the edit</returns>
        protected virtual bool OnBeginEdit(CurrencyManager source, int rowNum)
        {
            return true;
        }

        void renameTimer_Tick(object sender, EventArgs e)
        {
            renameTimer_.Stop();
            // Rename starts only if the selection has stayed on the clicked row through the delay.
            if(RowBeingEdited == delayedRowNum_)
                BeginEdit(delayedSource_, delayedRowNum_);

            // Pending state is always cleared so a stale row cannot trigger a later rename.
            delayedSource_ = null;
            delayedRowNum_ = -1;
        }

        CurrencyManager delayedSource_;
        int delayedRowNum_;

        /// <summary>
        /// Notified when mouse clicked in this column - used to abort user from clicking whitespace then
        /// hitting the edit box to edit.
        /// </summary>
        /// <param name="e"></param>
        /// <param name="source"></param>
        /// <param name="rowNum"></param>
        /// <returns></returns>
        public override bool OnMouseDown(MouseEventArgs e, CurrencyManager source, int rowNum)
        {
            // A single press on the row already being edited arms a delayed rename; a click on
            // another row or a double click does not.
            if(RowBeingEdited == rowNum && e.Clicks < 2)
            {
                bMouseDownHappenedOnHighlightedCell_ = true;
                return true;
            }

            bMouseDownHappenedOnHighlightedCell_ = false;
            return false;
        }

        bool bMouseDownHappenedOnHighlightedCell_ = false;

        void editor__VisibleChanged(object sender, EventArgs e)
        {
            if(editor_.Visible)
                return;

            // Hiding the editor disarms the pending rename so the next click on the row must arm
            // it again.
            bMouseDownHappenedOnHighlightedCell_ = false;
        }

        /// <summary>
        /// Notified when mouse clicked in this column - used top invoke rename.
        /// </summary>
        /// <param name="e"></param>
        /// <param name="source"></param>
        /// <param name="rowNum"></param>
        /// <returns></returns>
        public override bool OnMouseUp(MouseEventArgs e, CurrencyManager source, int rowNum)
        {
            // Any mouse-up cancels a pending rename first, so rapid clicks never stack up.
            renameTimer_.Stop();
            if(RowBeingEdited == rowNum && bMouseDownHappenedOnHighlightedCell_)
            {
                // fire this two-click slowly
                renameTimer_.Start();
                // Delay is the system double-click time; a second click within it stops the timer
                // through the next mouse-up.
                renameTimer_.Interval = GetDoubleClickTime();
                delayedSource_ = source;
                delayedRowNum_ = rowNum;
                return true;
            }
            return false;
        }

        /// <summary>
        /// notified when a key is pressed into the column, kicking off rename on F2.
        /// </summary>
        /// <param name="ke"></param>
        /// <param name="source"></param>
        /// <param name="rowNum"></param>
        /// <returns></returns>
        public override bool OnKeyDown(KeyEventArgs ke, CurrencyManager source, int rowNum)
        {
            // F2 renames only while the grid has a row being edited.
            if(ke.KeyData == Keys.F2 && IsEditing)
            {
                BeginEdit(source, rowNum);
                return true;
            }
            return false;
        }

        protected override void SetDataGridInColumn(DataGrid value)
        {
            base.SetDataGridInColumn (value);

            // The shared editor is detached from any previous grid before joining the new one,
            // since a control has one parent.
            if(editor_.Parent != null)
                editor_.Parent.Controls.Remove(editor_);

            if(value != null)
                value.Controls.Add(editor_);
        }

        protected override void Edit(System.Windows.Forms.CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
        {
            // While the editor is being shown, a grid edit on the same row is ignored; a different
            // row abandons the open rename first.
            if(DataGrid.IgnoreEndEdit)
            {
                if(RowBeingEdited != rowNum)
                    editor_.EndEdit(true);
                else
                    return;
            }
            base.Edit (source, rowNum, bounds, readOnly, instantText, cellIsVisible);
        }

        protected override void Abort(int rowNum)
        {
            // Ignored while the editor is being shown, so focus changes cannot cancel the rename
            // just starting.
            if(DataGrid.IgnoreEndEdit)
                return;

            editor_.EndEdit(true);
            base.Abort (rowNum);
        }

        protected override bool Commit(CurrencyManager dataSource, int rowNum)
        {
            if(DataGrid.IgnoreEndEdit)
                return true;

            // Validation runs through the focus change in EndEdit before the base commit writes
            // the row.
            editor_.EndEdit(false);
            return base.Commit (dataSource, rowNum);
        }

        void editor__Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            string value = editor_.Text;
            // Unchanged text skips validation, so reconfirming the old name never fails.
            if(IsValueDifferent(value))
            {
                // Cancel is set from OnValidating; only an accepted value is stored and reported
                // as an edit.
                if(!(e.Cancel = !OnValidating(value)))
                {
                    ValueBeingEdited = value;
                    ColumnStartedEditing (editor_);
                }
            }
        }

        /// <summary>
        /// Called to initate an attempt to rename
        /// </summary>
        /// <param name="value"></param>
        /// <returns>false to abort the rename</returns>
        protected virtual bool OnValidating(string value)
        {
            return true;
        }

        protected LayerGridTextBox editor_;

        #endregion
    };
}
