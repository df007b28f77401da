/*
 * Names the three loop direction codes, 0 through 2, in this wrapper.
 */
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	using Geometry;

	[Wrapper("AcDbMPolygon::loopDir")]
	public enum LoopDirection
	{
		Annotation = 2,
		Interior = 1,
		Exterior = 0,
	}
}
