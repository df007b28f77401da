using Connectivity.Common;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// The object behind ExplorerApp.Instance. Further members live in other files of this
	/// partial class.
	/// </summary>
	public partial class ExplorerApplication
	{
		/// <summary>
		/// The help file of the common dialogs; it is the current application's
		/// (CommonApp.Instance), so a change here is what those dialogs use.
		/// </summary>
		public string DialogHelpNamespace
		{
			get { return CommonApp.Instance.DialogHelpNamespace; }
			set { CommonApp.Instance.DialogHelpNamespace = value; }
		}
	}
}
