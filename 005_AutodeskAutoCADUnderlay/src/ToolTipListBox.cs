using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Underlay
{
	/// <summary>
	/// A list box that shows an item's whole text as a tooltip while the mouse is over it, for
	/// names too long for the list's width.
	/// </summary>
	internal class ToolTipListBox : ListBox
	{
		private ToolTip m_toolTip = new ToolTip();
		private int m_tipIndex = -1;

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			int index = IndexFromPoint(e.Location);
			if (index == m_tipIndex)
				return;
			m_tipIndex = index;
			if (index >= 0 && index < Items.Count)
			{
				string text = GetItemText(Items[index]);
				// Only text wider than the list needs the tooltip.
				if (TextRenderer.MeasureText(text, Font).Width > ClientSize.Width)
				{
					m_toolTip.SetToolTip(this, text);
					return;
				}
			}
			m_toolTip.SetToolTip(this, null);
		}

		protected override void OnMouseLeave(System.EventArgs e)
		{
			base.OnMouseLeave(e);
			m_tipIndex = -1;
			m_toolTip.SetToolTip(this, null);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				m_toolTip.Dispose();
			base.Dispose(disposing);
		}
	}
}
