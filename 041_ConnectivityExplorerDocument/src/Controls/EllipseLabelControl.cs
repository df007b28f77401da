using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Explorer.Document.Controls
{
	/// <summary>A label that shortens its text with an ellipsis where it doesn't fit.</summary>
	public class EllipseLabelControl : System.Windows.Forms.Label
	{
		public EllipseLabelControl()
		{
			AutoEllipsis = true;
			Trimming = StringTrimming.EllipsisPath;
		}

		public StringTrimming Trimming { get; set; }
	}
}
