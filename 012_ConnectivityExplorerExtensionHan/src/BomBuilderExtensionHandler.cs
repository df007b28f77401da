/*
 * Supplies BOM component names: an internal part is named by its file name stripped of folder and
 * extension (a path ending in bracket.dwg gives bracket), and any other file gets null.
 */
using System.IO;

using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	public class BomBuilderExtensionHandler : IBomBuilderExtensionHandler
	{
		#region Constructors
		public BomBuilderExtensionHandler()
		{
		}
		#endregion Constructors

		#region IBomBuilderExtensionHandler members
		public string GetComponentName(string fileName, bool internalPart)
		{
			if (internalPart)
			{
				return Path.GetFileNameWithoutExtension(fileName);
			}	
			
			return null;
		}
		#endregion IBomBuilderExtensionHandle members

	}
}
