/*
 * Paints itself: it measures the text in a bold copy of its font, draws it at the top left, then
 * rules a line at half the text's height; a change of text or size repaints it.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Common
{
	/// <summary>A section header: its text in bold followed by a line to the right edge.</summary>
	public class HeaderLabelControl : Control
	{
		public HeaderLabelControl()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
			Height = 18;
		}

		protected override void OnTextChanged(System.EventArgs e)
		{
			base.OnTextChanged(e);
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			using (Font bold = new Font(Font, FontStyle.Bold))
			{
				Size size = TextRenderer.MeasureText(e.Graphics, Text, bold);
				TextRenderer.DrawText(e.Graphics, Text, bold, new Point(0, 0), ForeColor);
				int y = size.Height / 2;
				// Text 100 pixels wide in a 120-wide control gets a line from x 104 to 120; a
				// control 104 wide or less gets none.
				if (size.Width + 4 < Width)
					e.Graphics.DrawLine(SystemPens.ControlDark, size.Width + 4, y, Width, y);
			}
		}
	}
}
