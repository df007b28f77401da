/*
 * Declares a sealed loop type that adds nothing to BulgeVertexCollection.
 */
using Autodesk.AutoCAD.Geometry;


namespace Autodesk.AutoCAD.DatabaseServices
{
	public sealed class MPolygonLoop : BulgeVertexCollection
	{
	}
}
