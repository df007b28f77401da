using System;

namespace Autodesk.AutoCAD.LayerManager
{
	///<summary>
	///Event for updating the active state of a menu item
	///</summary>
	public sealed class UpdateUIEventArgs : System.EventArgs
	{
		private bool checked_;
		private bool toolbarUpdate_;
		private bool enabled_ = true;
		private bool visible_ = true;

		/// <summary>
		/// Enabled and Visible start true and Checked false, so a handler need set only what it
		/// changes.
		/// </summary>
		internal UpdateUIEventArgs(bool toolbarUpdate)
		{
			toolbarUpdate_ = toolbarUpdate;
		}

		///<summary>
		///Get or set whether the item is enabled or not. This must be set before the event
		///handler returns control to the caller
		///</summary>
		public bool Enabled
		{
			get { return enabled_; }
			set { enabled_ = value; }
		}
  
		///<summary>
		///Get or set whether the item is visible or not. This must be set before the event
		///handler returns control to the caller
		///</summary>
		public bool Visible
		{
			get { return visible_; }
			set { visible_ = value; }
		}

		///<summary>
		///Get or set whether the item is checked or not. This must be set before the event
		///handler returns control to the caller
		///</summary>
		public bool Checked
		{
			get { return checked_; }
			set { checked_ = value; }
		}

		///<summary>
		///Checks whether this is an UpdateUIEvent on a menu item or a toolbar button
		///</summary>
		public bool ToolbarUpdate
		{
			get { return toolbarUpdate_; }
		}
	}
}
