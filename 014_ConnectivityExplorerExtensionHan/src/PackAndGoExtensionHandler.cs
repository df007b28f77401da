namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>The "document.packandgo" handler: the client calls none of its members.</summary>
	public class PackAndGoExtensionHandler
	{
	}
}
