/*
 * Per-file record passed to the command validator handlers: it holds the item and its local path,
 * and carries back the DWF path, BOM proxy and error messages.
 */
using System.Collections;

namespace Connectivity.Explorer.Component
{
	public class ExtendedAddObjectInfo
	{
		public object AddObject;
		public string AddObjectPath = string.Empty;

		public string DwfObjectPath = string.Empty;
		public Connectivity.Proxies.Document.DocumentServiceProxy.BOM BomProxy;
		public bool GenerateDwf;

		public ArrayList ErrorStrings = new ArrayList();

		public ExtendedAddObjectInfo( object addObject, string objPath, bool genDwf )
		{
			AddObject = addObject;
			AddObjectPath = objPath;
			GenerateDwf = genDwf;
		}

	}
}
