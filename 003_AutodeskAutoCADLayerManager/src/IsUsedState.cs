namespace Autodesk.AutoCAD.LayerManager
{
	/// <summary>
	/// Usage state of a layer as LayerRecord.IsUsed returns it; the status painter reads it as int.
	/// </summary>
	internal enum IsUsedState : int
	{
		Erased = -1,
		NotUsed = 0,
		Used = 1,
		Current = 2
	}
}
