/*
 * Keeps MPolygonLoop objects in a CollectionBase list through typed add, find, insert, remove,
 * copy and indexer members.
 */
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
	using Geometry;

	public class MPolygonLoopCollection : System.Collections.CollectionBase
	{
		[System.Runtime.CompilerServices.IndexerName("BUGG")]
		public MPolygonLoop this[int index]
		{
			get { return (MPolygonLoop)this.InnerList[index]; }
			set { this.InnerList[index] = value; }
		}

		public int Add(MPolygonLoop value)
		{
			return (this.InnerList.Add(value));
		}

		public int IndexOf(MPolygonLoop value)
		{
			return (this.InnerList.IndexOf(value));
		}

		public void Insert(int index, MPolygonLoop value)
		{
			this.InnerList.Insert(index, value);
		}

		public void Remove(MPolygonLoop value)
		{
			this.InnerList.Remove(value);
		}

		public bool Contains(MPolygonLoop value)
		{
			return (this.InnerList.Contains(value));
		}

		public void CopyTo(MPolygonLoop[] array, int index)
		{
			this.InnerList.CopyTo(array, index);
		}

		/// <summary>
		/// CollectionBase calls this only for changes made through its IList view. The typed
		/// members above write InnerList directly and skip it, so they rely on their parameter
		/// types instead.
		/// </summary>
		protected override void OnValidate(Object value)
		{
			if (!(value is MPolygonLoop))
				throw new InvalidCastException();
		}
	}
}
