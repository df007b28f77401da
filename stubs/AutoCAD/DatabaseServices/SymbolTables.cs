// Stands in for the CAD host's symbol tables and their records (layers, linetypes, text styles, blocks).
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public abstract partial class SymbolTable : DBObject, IEnumerable
	{
		internal List<long> records = new List<long>();

		public ObjectId Add(SymbolTableRecord record)
		{
			if (string.IsNullOrEmpty(record.Name)) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
			if (Has(record.Name)) throw new Runtime.Exception(ErrorStatus.DuplicateRecordName, "eDuplicateRecordName");
			modified = true;
			ObjectId id = database.AddObject(record, ObjectId);
			records.Add(id.Handle);
			return id;
		}

		public bool Has(string name) { return !IdByName(name).IsNull; }
		public bool Has(ObjectId id) { return id.Database == database && records.Contains(id.Handle) && !id.IsErased; }

		public ObjectId this[string name]
		{
			get
			{
				ObjectId id = IdByName(name);
				if (id.IsNull) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound");
				return id;
			}
		}

		// Names compare without case, as the host's do; erased records are not found.
		internal ObjectId IdByName(string name)
		{
			foreach (long h in records)
			{
				SymbolTableRecord r = (SymbolTableRecord)database.Find(h);
				if (r != null && !r.IsErased && string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase)) return r.ObjectId;
			}
			return ObjectId.Null;
		}

		/// <summary>
		/// Erased records are left out, as in the host's default enumeration; the host's
		/// IncludingErased view, which also lists erased records, is not available here.
		/// </summary>
		public IEnumerator GetEnumerator() { return new Enumerator(this); }

		protected internal override void CopyOwnedCollections() { records = new List<long>(records); }

		sealed class Enumerator : IEnumerator, IDisposable
		{
			readonly List<ObjectId> ids = new List<ObjectId>();
			int index = -1;
			public Enumerator(SymbolTable table)
			{
				foreach (long h in table.records)
				{
					DBObject r = table.database.Find(h);
					if (r != null && !r.IsErased) ids.Add(r.ObjectId);
				}
			}
			public object Current { get { return ids[index]; } }
			public bool MoveNext() { return ++index < ids.Count; }
			public void Reset() { index = -1; }
			public void Dispose() { }
		}
	}

	public abstract partial class SymbolTableRecord : DBObject
	{
		// Characters no symbol name may hold.
		internal const string InvalidNameChars = "<>/\\\":;?*|,=`";
		string name = "";

		public string Name
		{
			get { return name; }
			set
			{
				// Block names of the host's own spaces start with '*'.
				string rest = value != null && this is BlockTableRecord && value.StartsWith("*") ? value.Substring(1) : value;
				if (rest == null || rest.Length == 0 || rest.Trim().Length == 0 || rest.IndexOfAny(InvalidNameChars.ToCharArray()) >= 0 || value.Length > 255)
					throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
				if (database != null && ownerId.Target is SymbolTable)
				{
					ObjectId other = ((SymbolTable)ownerId.Target).IdByName(value);
					if (!other.IsNull && other != ObjectId) throw new Runtime.Exception(ErrorStatus.DuplicateRecordName, "eDuplicateRecordName");
				}
				name = value; modified = true;
			}
		}

		// Records bound from an external reference are named "xref|name".
		public bool IsDependent { get { return name.IndexOf('|') >= 0; } }
	}

	public partial class LayerTable : SymbolTable
	{
		public LayerTable() { }
		// Usage is worked out whenever LayerTableRecord.IsUsed is read.
		public void GenerateUsageData() { }
	}

	public partial class LayerTableRecord : SymbolTableRecord
	{
		bool isFrozen, isLocked, isOff, isPlottable = true, viewportVisibilityDefault;
		Colors.Color color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7);
		string description = "";
		LineWeight lineWeight = LineWeight.ByLineWeightDefault;
		ObjectId linetypeObjectId;
		string plotStyleName = "Normal";
		ObjectId plotStyleNameId;

		public LayerTableRecord() { }

		public bool IsFrozen { get { return isFrozen; } set { isFrozen = value; modified = true; } }
		public bool IsLocked { get { return isLocked; } set { isLocked = value; modified = true; } }
		public bool IsOff { get { return isOff; } set { isOff = value; modified = true; } }
		public bool IsPlottable { get { return isPlottable; } set { isPlottable = value; modified = true; } }
		public bool ViewportVisibilityDefault { get { return viewportVisibilityDefault; } set { viewportVisibilityDefault = value; modified = true; } }
		public Colors.Color Color { get { return color; } set { color = value; modified = true; } }
		public string Description { get { return description; } set { description = value ?? ""; modified = true; } }
		public LineWeight LineWeight { get { return lineWeight; } set { lineWeight = value; modified = true; } }
		public ObjectId LinetypeObjectId { get { return linetypeObjectId; } set { linetypeObjectId = value; modified = true; } }
		public string PlotStyleName { get { return plotStyleName; } set { plotStyleName = value ?? ""; modified = true; } }
		public ObjectId PlotStyleNameId { get { return plotStyleNameId; } set { plotStyleNameId = value; modified = true; } }

		// In use: layer 0, Defpoints, the current layer, or a layer some entity is on.
		public bool IsUsed
		{
			get
			{
				if (database == null) return false;
				if (string.Equals(Name, "0") || string.Equals(Name, "Defpoints", StringComparison.OrdinalIgnoreCase) || database.Clayer == ObjectId) return true;
				foreach (DBObject o in database.Objects)
				{
					Entity e = o as Entity;
					if (e != null && !e.IsErased && e.layerId == ObjectId) return true;
				}
				return false;
			}
		}
	}

	public partial class LinetypeTable : SymbolTable
	{
		public LinetypeTable() { }
	}

	public partial class LinetypeTableRecord : SymbolTableRecord
	{
		public LinetypeTableRecord() { }
		/// <summary>
		/// This record has only a name and an ASCII description; the host's record also carries the
		/// dash pattern, such as its length and number of dashes.
		/// </summary>
		public string AsciiDescription { get; set; } = "";
	}

	public partial class TextStyleTable : SymbolTable
	{
		public TextStyleTable() { }
	}

	public partial class TextStyleTableRecord : SymbolTableRecord
	{
		public TextStyleTableRecord() { }
		/// <summary>
		/// This record has only a font file and a descriptor; the host's record also carries text
		/// height, width factor and obliquing angle.
		/// </summary>
		public string FileName { get; set; } = "txt";
		public GraphicsInterface.FontDescriptor Font { get; set; }
	}

	public partial class BlockTable : SymbolTable
	{
		public BlockTable() { }
	}

	public partial class BlockTableRecord : SymbolTableRecord, IEnumerable
	{
		internal List<long> entities = new List<long>();

		public BlockTableRecord() { }

		public static string ModelSpace { get { return "*Model_Space"; } }
		public static string PaperSpace { get { return "*Paper_Space"; } }

		public ObjectId AppendEntity(Entity entity)
		{
			if (database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId, "eNoDatabase");
			modified = true;
			ObjectId id = database.AddObject(entity, ObjectId);
			entity.ResolveLayer();
			entities.Add(id.Handle);
			return id;
		}

		public IEnumerator GetEnumerator()
		{
			List<ObjectId> ids = new List<ObjectId>();
			foreach (long h in entities)
			{
				DBObject e = database.Find(h);
				if (e != null && !e.IsErased) ids.Add(e.ObjectId);
			}
			return ids.GetEnumerator();
		}

		protected internal override void CopyOwnedCollections() { entities = new List<long>(entities); }
	}
}
