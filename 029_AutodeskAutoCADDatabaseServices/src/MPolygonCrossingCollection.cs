/*
 * Presents a native crossing array as a non-generic IList. Count is read from the native array's
 * length field on every access. The explicit IList members cast object arguments to
 * MPolygonCrossing and pass them to the typed Add, Contains, IndexOf, Insert, Remove and indexer
 * members. GetEnumerator hands out an enumerator that walks indices up to Count.
 */
namespace Autodesk.AutoCAD.DatabaseServices
{
	using Autodesk.AutoCAD.Runtime;
	using System;
	using System.Collections;

	/// <summary>
	/// This class wraps the CPP class AcDbMPolygonCrossingArray.
	/// </summary>
	[Wrapper("AcDbMPolygonCrossingArray")]
	public sealed partial class MPolygonCrossingCollection : DisposableWrapper, IList
	{
		internal new unsafe AcDbMPolygonCrossingArray* GetImpObj()
		{
			return (AcDbMPolygonCrossingArray *)UnmanagedObject.ToPointer();
		}

		internal MPolygonCrossingCollection(IntPtr unmanagedObjPtr, bool autoDelete) : base(unmanagedObjPtr, autoDelete)
		{
		}

		protected sealed override unsafe void DeleteUnmanagedObject()
		{
			AcDbMPolygonCrossingArray *impObj = GetImpObj();
			if (impObj != null)
			{
				NativeMethods.DeleteCrossingArray(impObj);
				NativeMethods.Delete(impObj);
			}
		}


		void ICollection.CopyTo(Array array, int index)
		{
			// Element i goes to slot i + index, so index 2 with three elements fills slots 2, 3
			// and 4; an empty collection writes nothing.
			if (0 < Count)
			{
				int i = 0;
				do
				{
					((IList)array)[i + index] = ((IList)this)[i];
					i++;
				}
				while (i < Count);
			}
		}

		public new IEnumerator GetEnumerator()
		{
			return new MPolygonCrossingEnumerator(this);
		}

		public void CopyTo(MPolygonCrossing[] array, int index)
		{
			if (0 < Count)
			{
				int i = 0;
				do
				{
					array[i + index] = this[i];
					i++;
				}
				while (i < Count);
			}
		}

		object ICollection.SyncRoot => null;

		bool ICollection.IsSynchronized => false;

		bool IList.IsFixedSize => false;

		bool IList.IsReadOnly => false;

		/// <summary>
		/// A value of another type makes the cast throw InvalidCastException before anything
		/// reaches the typed member.
		/// </summary>
		int IList.Add(object value) => this.Add((MPolygonCrossing)value);

		bool IList.Contains(object value) => this.Contains((MPolygonCrossing)value);

		int IList.IndexOf(object value) => this.IndexOf((MPolygonCrossing)value);

		void IList.Insert(int index, object value)
		{
			this.Insert(index, (MPolygonCrossing)value);
		}

		void IList.Remove(object value)
		{
			this.Remove((MPolygonCrossing)value);
		}

		object IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				this[index] = (MPolygonCrossing)value;
			}
		}

		public new unsafe int Count => GetImpObj()->length;
	}
}

internal unsafe partial class MPolygonCrossingEnumerator : IEnumerator
{
	public MPolygonCrossingEnumerator(Autodesk.AutoCAD.DatabaseServices.MPolygonCrossingCollection col)
	{
		_col = col;

		// The enumerator starts before the first element, so the first MoveNext moves to index 0;
		// Reset returns here.
		_i = -1;
	}

	public virtual bool MoveNext()
	{
		_i++;

		return _i < _col.Count;
	}

	public virtual void Reset()
	{
		_i = -1;
	}


	private Autodesk.AutoCAD.DatabaseServices.MPolygonCrossingCollection _col;
	private int _i;
}
