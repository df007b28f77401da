using System;

namespace Autodesk.AutoCAD.LayerManager
{
	///<summary>
	///Context menu that automatically updates item state
	///</summary>
	internal class ContextMenu : System.Windows.Forms.ContextMenu
	{
		internal ContextMenu()
		{
		}

		protected override void OnPopup(EventArgs e)
		{
			base.OnPopup(e);

			// Items are refreshed each time the menu opens, so handlers see current state.
			MenuItem.UpdateItems(MenuItems, false);
		}
	}
}
