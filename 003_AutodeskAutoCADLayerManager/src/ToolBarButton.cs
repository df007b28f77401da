using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{
	///<summary>
	///Toolbar button that checks update UI
	///</summary>
	public sealed class ToolBarButton : System.Windows.Forms.ToolBarButton
	{
		UpdateUIHandler updateUI_;

		///<summary>
		///Event for updating the Enable, Visible and Checked states of the toolbar button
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
		/// Checks whether the button is enabled or visible
		///</summary>
		internal void UpdateItem()
		{
			// With no handler of its own the button mirrors the MenuItem in its Tag, if any.
			if (updateUI_ != null)
			{
				UpdateUIEventArgs ev = new UpdateUIEventArgs(true);
				updateUI_(this, ev);
				Enabled = ev.Enabled;
				Visible = ev.Visible;
				Pushed = ev.Checked;
			}
			else
			{
				MenuItem mi = Tag as MenuItem;
				if (mi != null)
				{
					mi.UpdateItem(true);
					Enabled = mi.Enabled;
					Visible = mi.Visible;
					Pushed = mi.Checked;
				}
			}
		}

		public event HelpEventHandler HelpRequested;
		internal void OnHelpRequested(HelpEventArgs hevent)
		{
			if (HelpRequested != null)
				HelpRequested(this, hevent);
		}
	}
}
