// Stands in for the CAD host's Database layer-filter tree and saved layer states (part 003 only).
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.LayerManager;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public partial class Database
	{
		LayerFilterTree layerFilters;
		// Saved by the layer-state dialogs, by name.
		internal readonly Dictionary<string, Internal.LayerState> LayerStates = new Dictionary<string, Internal.LayerState>(StringComparer.OrdinalIgnoreCase);

		// Read and written as a whole: the caller gets its own copy, and what it sets is copied in.
		public LayerFilterTree LayerFilters
		{
			get { return (layerFilters ?? (layerFilters = LayerFilterTree.CreateDefault())).Copy(); }
			set { layerFilters = value == null ? null : value.Copy(); }
		}
	}
}
