using System.Collections;

namespace Connectivity.AutoCAD.Forms
{
	/// <summary>
	/// An item of the hierarchy shown by HierarchyTreeView: its identity and name, its check box
	/// state and its children.
	/// </summary>
	public interface IModel
	{
		object Identifier { get; }
		string DisplayName { get; }
		bool Checked { get; set; }
		bool Enabled { get; }
		bool HasCheckbox { get; }
		string Type { get; }
		IEnumerator ChildrenIterator { get; }
	}

	/// <summary>A model item whose check box the user set or cleared.</summary>
	public class NodeStateChangedEventArgs : System.EventArgs
	{
		public NodeStateChangedEventArgs(IModel model, bool state)
		{
			Model = model;
			State = state;
		}

		public IModel Model { get; private set; }
		public bool State { get; private set; }
	}
}
