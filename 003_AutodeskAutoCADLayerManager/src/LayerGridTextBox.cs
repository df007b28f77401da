/*
 * Implements the in-cell editor for the layer grid. Show places the box over the current cell
 * holding the old text. Keys and a process-wide message filter decide when editing ends. EndEdit
 * either restores the old text, or commits by moving focus to the grid, which raises Validating.
 * The filter is registered while the box is visible and removed when it hides or its handle is
 * destroyed. A mouse press elsewhere runs validation only when the target causes validation; a
 * refusal swallows the press, otherwise the edit is closed.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace Autodesk.AutoCAD.LayerManager
{
    /// <summary>
    /// Embedded text box editor for DataGrid.
    /// </summary>
    internal class LayerGridTextBox : TextBox, IMessageFilter
    {
        ///<summary>
        /// Constructor
        ///</summary>
        public LayerGridTextBox()
        {
        }

        /// <summary>
        /// Overridden to process ESC to abort editing and Return to commit editing.
        /// </summary>
        /// <param name="msg"></param>
        /// <param name="keyData"></param>
        /// <returns></returns>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            // Escape restores the old text and hides the box; returning true stops further key
            // processing.
            if(keyData == Keys.Escape)
            {
                EndEdit(true);
                return true;
            }
            else if(keyData == Keys.Return || keyData == Keys.Tab || (commaIsSpecial_ && keyData == Keys.Oemcomma) || (keyData != (Keys.Menu | Keys.Alt) && Control.ModifierKeys == Keys.Alt))
            {
                // Return, Tab, a special comma, or any key pressed while Alt is held (other than
                // Alt itself) first tries to commit; if validation refuses, the key is swallowed
                // and the box stays open.
                if(!EndEdit(false))
                    return true;

                // Return is consumed here, while Tab and Alt combinations go on to base processing
                // after a successful commit.
                if(keyData == Keys.Return)
                    return true;

                if(commaIsSpecial_ && keyData == Keys.Oemcomma)
                {
                    // BeginInvoke runs the new-layer click after the current key message finishes;
                    // the box must sit on a MainForm for the cast to succeed.
                    BeginInvoke( new MethodInvoker(((MainForm)FindForm()).ID_MENUITEM_LISTCTX_NEWLAYER.PerformClick));
                    return true;
                }
            }

            return base.ProcessCmdKey (ref msg, keyData);
        }

        /// <summary>
        /// Revert any edit or possibly let a validation cancel it.
        /// </summary>
        /// <param name="abort"></param>
        /// <returns></returns>
        public bool EndEdit(bool abort)
        {
            if(abort)
                Text = oldValue_;
            else
            {
                // Focusing the grid takes focus from the box, which raises Validating, since Show
                // set CausesValidation.
                if(dataGrid_ != null)
                    dataGrid_.Focus();

                // On Mono a message box shown by the refusal leaves the box still the form's
                // active control but without focus; it is given focus back.
                if(Focused || FindForm().ActiveControl == this)
                {
                    Focus();
                    return false;
                }
            }
            
            Hide();
            // Mono keeps a hidden box as the form's active control; the grid takes it over, as
            // on Windows, so a later focus change does not validate a finished edit again.
            if(FindForm() != null && FindForm().ActiveControl == this)
                FindForm().ActiveControl = Parent;
            // Clearing the grid reference marks that no edit is open; a later commit then skips
            // the focus move to the grid.
            dataGrid_ = null;
            return true;
        }

        public bool CommaIsSpecial
        {
            get { return commaIsSpecial_; }
            set { commaIsSpecial_ = value; }
        }

        private bool commaIsSpecial_;

        /// <summary>
        /// Transfer edit information to editor.
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="current"></param>
        public void Show(LayerGrid grid, string current)
        {
            try
            {
                // IgnoreEndEdit is raised while the box is reparented and focused, so the column's
                // Edit, Abort and Commit overrides ignore the grid's callbacks from these focus
                // changes; finally lowers it even on an exception.
                grid.IgnoreEndEdit = true;
                CausesValidation = true;
                dataGrid_ = grid;
                Parent = dataGrid_;
                Text = current;
                oldValue_ = current;

                Rectangle cellBounds = dataGrid_.GetCurrentCellBounds();
                // The box is moved one pixel up and left of the reported cell bounds.
                cellBounds.Offset(-1, -1);
                Bounds = cellBounds;
                Show();

                // The whole name is selected, so typing replaces it.
                SelectAll();
                Focus();
            }
            finally
            {
                grid.IgnoreEndEdit = false;
            }
        }

        /// <summary>
        /// Win32 message codes for button presses in client and non-client areas and for the wheel,
        /// checked in PreFilterMessage.
        /// </summary>
        const int WM_LBUTTONDOWN = 0x0201;
        const int WM_RBUTTONDOWN = 0x0204;
        const int WM_MBUTTONDOWN = 0x0207;
        const int WM_MOUSEWHEEL = 0x020A;

        const int WM_XBUTTONDOWN = 0x020B;
        const int WM_NCLBUTTONDOWN = 0x00A1;
        const int WM_NCRBUTTONDOWN = 0x00A4;
        const int WM_NCMBUTTONDOWN = 0x00A7;
        const int WM_NCXBUTTONDOWN = 0x00AB;
        
        /// <summary>
        /// Answering WM_GETDLGCODE with DLGC_WANTALLKEYS makes the dialog manager hand Tab, Return
        /// and Escape to the box, where ProcessCmdKey handles them.
        /// </summary>
        const int WM_GETDLGCODE = 0x0087;
        const int DLGC_WANTALLKEYS = 0x0004;

        LayerGrid dataGrid_;
        string oldValue_;

        protected override bool ProcessKeyMessage(ref Message m)
        {
            // Handles the key directly with ProcessKeyEventArgs, skipping the parent's preview of
            // it.
            return ProcessKeyEventArgs (ref m);
        }

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_GETDLGCODE)
            {
                m.Result = (IntPtr) DLGC_WANTALLKEYS;
                return;
            }

            base.WndProc(ref m);
        }

        protected override bool IsInputKey(Keys keyData)
        {
            // Delete counts as an input key, so it edits the text instead of being treated as a
            // command key.
            if ((keyData & Keys.KeyCode) == Keys.Delete)
                return true;

            return base.IsInputKey(keyData);
        }

        /// <summary>
        /// Tracks registration so the filter is never added twice or removed when it was not added.
        /// </summary>
        bool messageFilterActive;

        public bool PreFilterMessage(ref Message m)
        {
            if (m.Msg == WM_LBUTTONDOWN || 
                m.Msg == WM_RBUTTONDOWN || 
                m.Msg == WM_MBUTTONDOWN ||
                m.Msg == WM_XBUTTONDOWN ||
                m.Msg == WM_NCLBUTTONDOWN ||
                m.Msg == WM_NCRBUTTONDOWN ||
                m.Msg == WM_NCMBUTTONDOWN  ||
                m.Msg == WM_NCXBUTTONDOWN ||
                m.Msg == WM_MOUSEWHEEL)
            {
                // Presses on the box itself pass through; the wheel over the box is swallowed by
                // returning true.
                if (m.HWnd == Handle)
                    return m.Msg == WM_MOUSEWHEEL;
                Control target = Control.FromHandle(m.HWnd);
                
                Control control = target;
                // Validation runs only if the pressed control causes validation; a cancel swallows
                // the press and leaves the box open.
                if (control != null && control.CausesValidation)
                {
                    System.ComponentModel.CancelEventArgs e = new System.ComponentModel.CancelEventArgs(false);
                    OnValidating(e);
                    if (e.Cancel)
                        return true;
                }
                // The column's Validating handler has already stored any accepted value, so this
                // revert affects only the box's own text.
                EndEdit(true);
                // Returning false lets the press reach its target.
                return false;
            }

            return false;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            if (Visible)
            {
                // Showing the box again while registered does not add a second filter.
                if (!messageFilterActive)
                {
                    Application.AddMessageFilter(this);
                    messageFilterActive = true;
                }
            }
            else
            {
                if (messageFilterActive)
                {
                    Application.RemoveMessageFilter(this);
                    messageFilterActive = false;
                }
            }
            base.OnVisibleChanged(e);
        }

        protected override void OnHandleDestroyed(System.EventArgs e)
        {
            // Covers a box destroyed while still visible, which never gets the hidden branch.
            if (messageFilterActive)
            {
                Application.RemoveMessageFilter(this);
                messageFilterActive = false;
            }
            base.OnHandleDestroyed(e);
        }
    }
}
