using System.Drawing;

namespace Connectivity.Common
{
	/// <summary>The fonts the client's windows use.</summary>
	public static class SystemFonts
	{
		/// <summary>The font of icon titles (the desktop's), or the dialog font where the system names none.</summary>
		public static Font IconTitleFont
		{
			get { return System.Drawing.SystemFonts.IconTitleFont ?? System.Drawing.SystemFonts.DefaultFont; }
		}
	}
}
