/*
 * Wraps a native node together with a raw pointer to its parent native polygon. The node handle
 * goes to the base wrapper and the parent pointer is kept in a private field.
 */
namespace Autodesk.AutoCAD.DatabaseServices
{
	using Autodesk.AutoCAD.Geometry;
	using Autodesk.AutoCAD.Runtime;
	using System;

	/// <summary>
	/// This class wraps the CPP class AcDbMPolygonNode.
	/// </summary>
	[Wrapper("AcDbMPolygonNode")]
	public sealed class MPolygonNode : DisposableWrapper
	{
		internal new unsafe AcDbMPolygonNode* GetImpObj()
		{
			return (AcDbMPolygonNode *)UnmanagedObject.ToPointer();
		}
		private unsafe AcDbMPolygon* m_parent;

		internal unsafe MPolygonNode(IntPtr parentUnmanagedObj, IntPtr unmanagedObj, bool autoDelete) : base(unmanagedObj, autoDelete)
		{
			m_parent = (AcDbMPolygon *)parentUnmanagedObj.ToPointer();
		}
	}
}
