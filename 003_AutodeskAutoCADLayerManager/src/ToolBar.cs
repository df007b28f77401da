/*
 * Extends the toolbar so Alt mnemonics and help requests reach individual buttons.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{
	///<summary>
	///Toolbar classn that checks update UI before returning control to caller
	///</summary>
	internal class ToolBar : System.Windows.Forms.ToolBar
	{
		protected override bool ProcessMnemonic(char charCode)
		{
			if (Keys.Alt == ModifierKeys)
			{
				foreach (ToolBarButton tb in Buttons)
				{
					// The state is refreshed before the test, so a hidden or disabled button never
					// fires. The first matching tooltip in button order wins.
					tb.UpdateItem();
					if (tb.Visible && tb.Enabled && IsMnemonic(charCode, (string) tb.ToolTipText))
					{
						OnButtonClick(new ToolBarButtonClickEventArgs(tb));

						return true;
					}
				} 
			}
			return false;
		}
  
		protected override void OnHelpRequested(HelpEventArgs hevent)
		{
			Point pt = PointToClient(hevent.MousePos);
			foreach (ToolBarButton tb in Buttons)
			{
				// Every button containing the point is notified before the base handler runs.
				if (tb.Rectangle.Contains(pt))
				{
					tb.OnHelpRequested(hevent);
				}
			}
			base.OnHelpRequested(hevent);
		}
	}
}
