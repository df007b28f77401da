// Stands in for the CAD host's DBObject and Entity (objects stored in a drawing database).
using System;
using System.Collections.Generic;
using System.Reflection;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public abstract partial class DBObject : DisposableWrapper
	{
		internal Database database;
		internal long handle;
		internal ObjectId ownerId;
		internal bool erased;
		internal bool writeEnabled;
		internal bool modified;
		internal ObjectId extensionDictionary;

		public ObjectId ObjectId { get { return handle == 0 ? ObjectId.Null : new ObjectId(database, handle); } }
		public ObjectId Id { get { return ObjectId; } }
		public ObjectId OwnerId { get { return ownerId; } }
		public Database Database { get { return database; } }
		public bool IsErased { get { return erased; } }
		public bool IsWriteEnabled { get { return writeEnabled; } }
		public bool IsModified { get { return modified; } }
		public ObjectId ExtensionDictionary { get { return extensionDictionary; } }

		/// <summary>
		/// Neither open method checks the current open state, and Erase and the Entity setters work
		/// without write access here; the host throws eNotOpenForWrite when an object opened for
		/// read is changed.
		/// </summary>
		public void UpgradeOpen() { writeEnabled = true; modified = true; }
		public void DowngradeOpen() { writeEnabled = false; }

		public void Erase() { Erase(true); }
		public void Erase(bool erasing) { erased = erasing; modified = true; }

		public void CreateExtensionDictionary()
		{
			if (!extensionDictionary.IsNull) return;
			DBDictionary dict = new DBDictionary();
			database.AddObject(dict, ObjectId);
			extensionDictionary = dict.ObjectId;
		}

		// The state a transaction restores when it is aborted: a copy of every field, with the
		// collections the object owns copied as well.
		internal DBObject Snapshot()
		{
			DBObject copy = (DBObject)MemberwiseClone();
			copy.CopyOwnedCollections();
			return copy;
		}

		protected internal virtual void CopyOwnedCollections() { }

		internal void Restore(DBObject snapshot)
		{
			for (Type t = GetType(); t != null && t != typeof(object); t = t.BaseType)
				foreach (FieldInfo f in t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
					f.SetValue(this, f.GetValue(snapshot));
		}
	}

	public abstract partial class Entity : DBObject
	{
		internal ObjectId layerId;
		string pendingLayer;
		Colors.Color color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256);
		LineWeight lineWeight = LineWeight.ByLayer;

		public string Layer
		{
			get
			{
				if (layerId.IsNull) return pendingLayer ?? "0";
				return ((SymbolTableRecord)layerId.Target).Name;
			}
			set
			{
				if (database == null) { pendingLayer = value; return; }
				LayerId = database.LayerIdByName(value);
			}
		}

		public ObjectId LayerId
		{
			get { return layerId; }
			set
			{
				if (value.IsNull || !(value.Target is LayerTableRecord)) throw new Runtime.Exception(ErrorStatus.InvalidInput);
				layerId = value; modified = true;
			}
		}

		public Colors.Color Color { get { return color; } set { color = value; modified = true; } }
		public LineWeight LineWeight { get { return lineWeight; } set { lineWeight = value; modified = true; } }

		/// <summary>
		/// Any entity that does not override this reports a zero box at the origin here, where the
		/// host computes each entity's own extents.
		/// </summary>
		public virtual Extents3d GeometricExtents { get { return new Extents3d(Point3d.Origin, Point3d.Origin); } }

		// Called when the entity joins a database: a layer named before then, else the current one.
		internal void ResolveLayer()
		{
			if (!layerId.IsNull) return;
			layerId = pendingLayer != null ? database.LayerIdByName(pendingLayer) : database.Clayer;
			pendingLayer = null;
		}
	}
}
