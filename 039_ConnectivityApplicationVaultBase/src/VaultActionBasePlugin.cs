using System.Windows.Forms;

namespace Connectivity.Explorer.Document.Controls
{
	/// <summary>
	/// Base of a view shown for a vault action: ActivateView is called when the view is shown;
	/// subclasses build their contents in PopulateViewModel.
	/// </summary>
	public class VaultActionBasePlugin : UserControl
	{
		public VaultActionBasePlugin()
		{
		}

		public virtual void ActivateView()
		{
		}

		protected virtual void PopulateViewModel()
		{
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
	}
}
