/*
 * Wraps a native crossing record in a disposable object. Its loop and edge index properties are
 * read-write, and each get and set goes straight to a native call on the pointer held in
 * UnmanagedObject.
 */
namespace Autodesk.AutoCAD.DatabaseServices
{
	using Autodesk.AutoCAD.Runtime;
	using System;

	/// <summary>
	/// This class wraps the CPP class AcDbMPolygonCrossing.
	/// </summary>
	[Wrapper("AcDbMPolygonCrossing")]
	public sealed class MPolygonCrossing : DisposableWrapper
	{
		internal new unsafe AcDbMPolygonCrossing* GetImpObj()
		{
			return (AcDbMPolygonCrossing *)UnmanagedObject.ToPointer();
		}

		internal MPolygonCrossing(IntPtr unmanagedObjPtr, bool autoDelete) : base(unmanagedObjPtr, autoDelete)
		{
		}

		public unsafe int LoopIndex
		{
			get
			{
				return NativeMethods.LoopIndexGet(GetImpObj());
			}
			set
			{
				NativeMethods.LoopIndexSet(GetImpObj(), value);
			}
		}

		public unsafe int EdgeIndex
		{
			get
			{
				return NativeMethods.EdgeIndexGet(GetImpObj());
			}
			set
			{
				NativeMethods.EdgeIndexSet(GetImpObj(), value);
			}
		}

		
		protected sealed override unsafe void DeleteUnmanagedObject()
		{
			AcDbMPolygonCrossing *impObj = GetImpObj();
			// A null pointer means nothing is held, so both native release calls are skipped;
			// otherwise DeleteCrossing runs before Delete.
			if (impObj != null)
			{
				NativeMethods.DeleteCrossing(impObj);
				NativeMethods.Delete(impObj);
			}
		}
	}
}
