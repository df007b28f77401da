// Stands in for the CAD host's ObjectId and ObjectIdCollection (handles of objects in a drawing database).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public partial struct ObjectId : IEquatable<ObjectId>
	{
		readonly Database database;
		readonly long handle;

		internal ObjectId(Database database, long handle) { this.database = database; this.handle = handle; }

		public static ObjectId Null { get { return new ObjectId(); } }
		public bool IsNull { get { return handle == 0; } }
		public bool IsValid { get { return database != null && database.Find(handle) != null; } }
		public bool IsErased { get { DBObject o = database == null ? null : database.Find(handle); return o != null && o.IsErased; } }
		public Database Database { get { return database; } }
		internal long Handle { get { return handle; } }
		internal DBObject Target { get { return database == null ? null : database.Find(handle); } }

		public bool Equals(ObjectId other) { return handle == other.handle && (handle == 0 || ReferenceEquals(database, other.database)); }
		public override bool Equals(object obj) { return obj is ObjectId && Equals((ObjectId)obj); }
		public override int GetHashCode() { return handle.GetHashCode(); }
		public static bool operator ==(ObjectId a, ObjectId b) { return a.Equals(b); }
		public static bool operator !=(ObjectId a, ObjectId b) { return !a.Equals(b); }
		// The handle in hex, as the host's console shows and reads it.
		public override string ToString() { return handle.ToString("X", CultureInfo.InvariantCulture); }
	}

	public partial class ObjectIdCollection : IEnumerable
	{
		/// <summary>
		/// This collection offers only adding, removing, membership, count and indexed reading; the
		/// host's collection also inserts, finds an index and clears.
		/// </summary>
		readonly List<ObjectId> ids = new List<ObjectId>();
		public ObjectIdCollection() { }
		public ObjectIdCollection(ObjectId[] values) { ids.AddRange(values); }
		public int Add(ObjectId id) { ids.Add(id); return ids.Count - 1; }
		public void Remove(ObjectId id) { ids.Remove(id); }
		public bool Contains(ObjectId id) { return ids.Contains(id); }
		public int Count { get { return ids.Count; } }
		public ObjectId this[int index] { get { return ids[index]; } }
		public IEnumerator GetEnumerator() { return ids.GetEnumerator(); }
		internal ObjectIdCollection Copy() { ObjectIdCollection c = new ObjectIdCollection(); c.ids.AddRange(ids); return c; }
	}

	public enum OpenMode
	{
		ForRead = 0,
		ForWrite = 1,
		ForNotify = 2,
	}
}
