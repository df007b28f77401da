namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>The "document.fileclass" handler: the client calls none of its members.</summary>
	public class FileClassExtensionHandler
	{
	}
}
