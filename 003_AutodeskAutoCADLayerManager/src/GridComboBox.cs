/*
 * Combo box for grid cells that paints its own face and turns arrow keys into cell navigation.
 * After the base handles a paint message or the other message listed, it clears the face and
 * raises DrawItem for the selected index with the Checked state, so the owner draws the current
 * value. Right and Left send Tab and Shift+Tab, and Return opens the closed list.
 */
using System.Windows.Forms;
using System.Drawing;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class GridComboBox : ComboBox
	{
		const int WM_PAINT = 0x000F;
		const int WM_GETDLGCODE = 0x0087;
		const int DLGC_WANTALLKEYS = 0x0004;
		const int WM_KEYDOWN = 0x0100;

		protected override void WndProc(ref Message m)
		{
			base.WndProc(ref m);
			if (m.Msg == WM_PAINT || m.Msg == 0x202B)
			{
				Rectangle r = this.ClientRectangle;
				
				r.Inflate(-2, -2);
				// Example: a 60x18 client area shrinks to 56x14 at (2,2); the width then loses 16,
				// leaving 40 and keeping clear of the drop-down button.
				r.Width -= r.Height + 2;
				using (Graphics g = CreateGraphics())
				{
					using (SolidBrush b = new SolidBrush(BackColor))
					{
						g.FillRectangle(b, r);
					}			
					r.Y -= 1;
					OnDrawItem(new DrawItemEventArgs(g, Font, r, SelectedIndex, DrawItemState.Checked, ForeColor, BackColor));
				}
			}
		}

		protected override bool ProcessCmdKey (ref Message msg, Keys keyData)
		{
			if (keyData == Keys.Right)
			{
				SendKeys.Send("{TAB}");
				return true;
			}
			else if (keyData == Keys.Left)
			{
				SendKeys.Send("+{TAB}");
				return true;
			}
			else if (!this.DroppedDown && keyData == Keys.Return)
			{
				this.DroppedDown = true;
				return true;
			}
			return base.ProcessCmdKey (ref msg, keyData);
		}

		protected override bool ProcessKeyMessage(ref Message m)
		{
			// Skips the parent's key preview and goes straight to this control's own key events.
			return ProcessKeyEventArgs(ref m);
		}


	}
}
