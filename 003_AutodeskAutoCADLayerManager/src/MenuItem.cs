using System;

namespace Autodesk.AutoCAD.LayerManager
{
	///<summary>
	///UI for updating the Enable, Visible, Checked properties of a menu item
	///</summary>
	public delegate void UpdateUIHandler(object sender, UpdateUIEventArgs e);

	///<summary>
	/// Modeless menu item. This replaces System.Windows.Forms.MenuItem 
	/// with the addition of an event that permits update of its own state. 
	///</summary>
	public sealed class MenuItem : System.Windows.Forms.MenuItem
	{
		public MenuItem() : base ()
		{
		}
  
		UpdateUIHandler updateUI_;

		///<summary>
		///Event for updating the menu item's Enable, Visible or Checked properties
		///</summary>
		public event UpdateUIHandler Update
		{
			add
			{ 
				lock (this)
				{
					updateUI_ += value;
				}
			}
			remove
			{
				lock (this)
				{
					updateUI_ -= value;
				}
			}
		}

		///<summary>
		///Checks whether the item is enabled or visible and updates the recursively 
		///before the control returns to the caller
		///</summary>
		internal void UpdateItem(bool toolbarUpdate)
		{
			// With no handler the item keeps its current state.
			if (updateUI_ != null)
			{
				UpdateUIEventArgs ev = new UpdateUIEventArgs(toolbarUpdate);
				updateUI_(this, ev);
				Enabled = ev.Enabled;
     
				Visible = ev.Visible;
				// Checked is set only for leaf items with a parent; a submenu header keeps its
				// checked state.
				if (Parent != null && MenuItems.Count == 0)
				{
					Checked = ev.Checked;
				}
			}
		}

		///<summary>
		///Update the enable/visible state when a menu item is popped up 
		///</summary>
		protected override void OnPopup(EventArgs e)
		{
			base.OnPopup(e);

			UpdateItems(MenuItems, false);
		}

		///<summary>
		///Update enable/visible properties for all menu items in a menu item collection
		///</summary>
		internal static void UpdateItems(System.Windows.Forms.Menu.MenuItemCollection menuItems, bool toolbarUpdate)
		{
			// Every item must be this MenuItem type; any other item in the collection makes the
			// cast throw.
			foreach (MenuItem mi in menuItems)
			{
				mi.UpdateItem(toolbarUpdate);
			}

			// Set the visibility of successive separator items
			bool setVisibility = true;
			MenuItem lastSep = null;
			foreach (MenuItem mi in menuItems)
			{
				// A separator is hidden if no visible item came since the last separator or the
				// start, so separators never double up or lead.
				if (mi.Text == "-")
				{
					if (setVisibility) mi.Visible = false;
					setVisibility = true;
					lastSep = mi;
				}
				else if (mi.Visible)
				{
					setVisibility = false;
				}
			}
   
			// Also hide any terminating separator item
			if (lastSep != null)
			{
				// A separator with no visible item after it is hidden too.
				if (setVisibility) lastSep.Visible = false;
			}
		}
	}
}
