namespace Autodesk.AutoCAD.LayerTools
{
	/// <summary>
	/// The layer tool a CurOnThwLckUlkMch instance carries out.
	/// </summary>
	internal enum LayerCommand
	{
		LAYON,
		LAYTHW,
		LAYLCK,
		LAYULK,
		LAYCUR,
		LAYMCH
	}
}
