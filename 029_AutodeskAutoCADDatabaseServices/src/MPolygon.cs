namespace Autodesk.AutoCAD.DatabaseServices
{
	using Autodesk.AutoCAD.Runtime;
	using System;

	/// <summary>
	/// This class wraps the CPP class AcDbMPolygon.
	/// </summary>
	[Wrapper("AcDbMPolygon")]
	public class MPolygon : Entity
	{
		internal new unsafe AcDbMPolygon* GetImpObj()
		{
			// The pointer is only as valid as the wrapped native object; read it again per call
			// rather than caching it.
			return (AcDbMPolygon *)UnmanagedObject.ToPointer();
		}

		protected internal MPolygon(IntPtr unmanagedObjPtr, bool autoDelete) : base(unmanagedObjPtr, autoDelete)
		{
		}
	}
}
