using System.Resources;
using System.Globalization;
using System;

namespace Autodesk.AutoCAD.LayerManager {
	internal class GlobalResources
	{
		private static ResourceManager rm_;
   
		///<summary>
		/// Get a Named Resource Object - used with our Glyphs
		///</summary>
		public static object GetObject(string name)
		{
			// The resource manager is created lazily on first use and then shared.
			if (rm_ == null)
			{
				rm_ = new ResourceManager(typeof (GlobalResources));
			}

			// Glyph resources are read with the invariant culture, so they never vary by language.
			return rm_.GetObject(name, CultureInfo.InvariantCulture);
		}
	
	}
}
