using System;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// A drop-down list that draws its own items and shows an item's full text as a tooltip
	/// while it is highlighted and too long for the list's width.
	/// </summary>
	public class ComboBoxWithToolTip : ComboBox
	{
		private readonly ToolTip m_toolTip = new ToolTip();

		public ComboBoxWithToolTip()
		{
			DrawMode = DrawMode.OwnerDrawFixed;
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			base.OnDrawItem(e);
			e.DrawBackground();
			if (e.Index >= 0)
			{
				string text = GetItemText(Items[e.Index]);
				TextRenderer.DrawText(e.Graphics, text, e.Font, e.Bounds, e.ForeColor, TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
				if ((e.State & DrawItemState.Selected) != 0 && DroppedDown)
				{
					if (TextRenderer.MeasureText(text, e.Font).Width > e.Bounds.Width)
						m_toolTip.Show(text, this, e.Bounds.Right, e.Bounds.Bottom + Height);
					else
						m_toolTip.Hide(this);
				}
			}
			e.DrawFocusRectangle();
		}

		protected override void OnDropDownClosed(EventArgs e)
		{
			m_toolTip.Hide(this);
			base.OnDropDownClosed(e);
		}
	}
}
