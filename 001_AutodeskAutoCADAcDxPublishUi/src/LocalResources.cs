/*
 * Returns localized strings by name, building the ResourceManager for this type's resources on the
 * first call.
 */
using System.Resources;

namespace Autodesk.AutoCAD.AcDxPublishUi
{
	internal class LocalResources
	{
		private static ResourceManager rm_;

		public static string GetString(string name)
		{
			if (rm_ == null)
			{
				rm_ = new ResourceManager(typeof (LocalResources));
			}

			return rm_.GetString(name);
		}
	}
}
