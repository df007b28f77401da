// Stands in for the CAD host's Database layer-filter tree (part 003 only).
using Autodesk.AutoCAD.LayerManager;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public partial class Database
	{
		LayerFilterTree layerFilters;

		// Read and written as a whole: the caller gets its own copy, and what it sets is copied in.
		public LayerFilterTree LayerFilters
		{
			get { return (layerFilters ?? (layerFilters = LayerFilterTree.CreateDefault())).Copy(); }
			set { layerFilters = value == null ? null : value.Copy(); }
		}
	}
}
