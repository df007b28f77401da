using Autodesk.AutoCAD.DatabaseServices;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	/// <summary>The host services the drawing runtime runs with when the client prints (no CAD host around it).</summary>
	public class CreateHostApp : HostApplicationServices
	{
		public CreateHostApp()
		{
		}
	}
}
