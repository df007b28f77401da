/*
 * Plugin base that adds a node-state-changed event, stored in a private delegate through explicit
 * add and remove accessors, plus fixed gray-on-white colours for disabled display.
 */
using System.Drawing;
using System.Windows.Forms;

using Connectivity.Explorer.Document.Controls;

namespace Connectivity.AutoCAD.Forms
{
	public class NodeControl : VaultActionBasePlugin
	{
		public NodeControl()
		{
		}

		public delegate void NodeStateChangedHandler(object sender, NodeStateChangedEventArgs e);
		private NodeStateChangedHandler myNodeStateChangedHandler;

		public    readonly    Color DisabledForeColor = Color.Gray;
		public    readonly    Color DisabledBackColor = Color.White;

		// Event handlers.
		public virtual event NodeStateChangedHandler NodeStateChanged 
		{
			add
			{
				myNodeStateChangedHandler += value;					
			}
			remove
			{
				myNodeStateChangedHandler -= value;
			}
		}  

		protected void OnNodeStateChanged(object sender, NodeStateChangedEventArgs e)
		{
			// Checked before invoking, so raising the event with no subscribers does nothing.
			if (myNodeStateChangedHandler != null)
				myNodeStateChangedHandler(sender, e);
		}

	}
}
