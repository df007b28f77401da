// Stands in for the CAD host's Database (an in-memory drawing: symbol tables, dictionaries, header values).
using System;
using System.Collections.Generic;
using System.IO;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public partial class Database : DisposableWrapper
	{
		readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
		long nextHandle = 1;
		readonly TransactionManager transactionManager;
		ObjectId clayer;
		ObjectId textstyle;
		bool tileMode;

		/// <summary>
		/// noDocument is ignored here; in the host it decides whether the database is tied to a
		/// document.
		/// </summary>
		public Database(bool buildDefaultDrawing, bool noDocument)
		{
			transactionManager = new TransactionManager(this);
			Insunits = UnitsValue.Millimeters;
			TileMode = true;
			if (buildDefaultDrawing) BuildDefaultDrawing(true);
		}

		// Layers 0 and Defpoints, linetypes, the Standard text style, model and paper space with
		// their layouts, the named-objects dictionary; with layouts only when asked (a drawing
		// read from a file brings its own).
		void BuildDefaultDrawing(bool withLayouts)
		{
			BlockTableId = AddObject(new BlockTable(), ObjectId.Null);
			LayerTableId = AddObject(new LayerTable(), ObjectId.Null);
			LinetypeTableId = AddObject(new LinetypeTable(), ObjectId.Null);
			TextStyleTableId = AddObject(new TextStyleTable(), ObjectId.Null);
			NamedObjectsDictionaryId = AddObject(new DBDictionary(), ObjectId.Null);

			LinetypeTable lt = (LinetypeTable)Find(LinetypeTableId.Handle);
			foreach (string name in new[] { "ByBlock", "ByLayer", "Continuous" })
				lt.Add(new LinetypeTableRecord { Name = name });
			LayerTable layers = (LayerTable)Find(LayerTableId.Handle);
			ObjectId continuous = lt.IdByName("Continuous");
			clayer = layers.Add(new LayerTableRecord { Name = "0", LinetypeObjectId = continuous });
			layers.Add(new LayerTableRecord { Name = "Defpoints", LinetypeObjectId = continuous, IsPlottable = false });
			TextStyleTable styles = (TextStyleTable)Find(TextStyleTableId.Handle);
			textstyle = styles.Add(new TextStyleTableRecord { Name = "Standard" });
			BlockTable blocks = (BlockTable)Find(BlockTableId.Handle);
			CurrentSpaceId = blocks.Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
			ObjectId paper = blocks.Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
			DBDictionary nod = (DBDictionary)Find(NamedObjectsDictionaryId.Handle);
			LayoutDictionaryId = nod.SetAt("ACAD_LAYOUT", new DBDictionary());
			if (!withLayouts) return;
			DBDictionary layouts = (DBDictionary)Find(LayoutDictionaryId.Handle);
			layouts.SetAt("Model", new Layout { LayoutName = "Model", BlockTableRecordId = CurrentSpaceId });
			layouts.SetAt("Layout1", new Layout { LayoutName = "Layout1", BlockTableRecordId = paper });
		}

		public TransactionManager TransactionManager { get { return transactionManager; } }
		public ObjectId BlockTableId { get; private set; }
		public ObjectId LayerTableId { get; private set; }
		public ObjectId LinetypeTableId { get; private set; }
		public ObjectId TextStyleTableId { get; private set; }
		public ObjectId NamedObjectsDictionaryId { get; private set; }
		public ObjectId LayoutDictionaryId { get; private set; }
		public ObjectId CurrentSpaceId { get; private set; }
		public string Filename { get; internal set; } = "";
		// Switched off (a layout active), the drawing has a viewport in paper space, as a layout has;
		// one made here starts with the layers marked frozen for new viewports frozen in it.
		public bool TileMode
		{
			get { return tileMode; }
			set { tileMode = value; if (!value && LayoutViewportId.IsNull) MakeLayoutViewport(); }
		}

		// The first viewport of *Paper_Space, or Null.
		internal ObjectId LayoutViewportId
		{
			get
			{
				BlockTable blocks = Find(BlockTableId.Handle) as BlockTable;
				BlockTableRecord paper = blocks == null || !blocks.Has(BlockTableRecord.PaperSpace) ? null : (BlockTableRecord)Find(blocks[BlockTableRecord.PaperSpace].Handle);
				if (paper != null)
					foreach (ObjectId id in paper)
						if (id.Target is Viewport) return id;
				return ObjectId.Null;
			}
		}

		void MakeLayoutViewport()
		{
			BlockTable blocks = Find(BlockTableId.Handle) as BlockTable;
			if (blocks == null || !blocks.Has(BlockTableRecord.PaperSpace)) return;
			BlockTableRecord paper = (BlockTableRecord)Find(blocks[BlockTableRecord.PaperSpace].Handle);
			Viewport vp = new Viewport();
			paper.AppendEntity(vp);
			foreach (ObjectId id in (LayerTable)Find(LayerTableId.Handle))
				if (((LayerTableRecord)id.Target).ViewportVisibilityDefault) vp.frozenLayers.Add(id);
		}
		public bool PlotStyleMode { get; set; } = true;
		public bool AllowExtendedNames { get; set; } = true;
		public UnitsValue Insunits { get; set; }
		/// <summary>
		/// Extmin and Extmax are worked out on each read from every unerased entity in the
		/// database, in any block, and are the origin when there is none; the host returns the
		/// stored EXTMIN and EXTMAX header values.
		/// </summary>
		public Point3d Extmin { get { return Extents(true); } }
		public Point3d Extmax { get { return Extents(false); } }
		/// <summary>
		/// The UCS axes are fixed to the world axes here, where the host returns those of the
		/// current UCS.
		/// </summary>
		public Vector3d Ucsxdir { get { return Vector3d.XAxis; } }
		public Vector3d Ucsydir { get { return Vector3d.YAxis; } }

		public ObjectId Clayer
		{
			get { return clayer; }
			set
			{
				LayerTableRecord layer = value.Target as LayerTableRecord;
				if (layer == null || layer.IsErased) throw new Runtime.Exception(ErrorStatus.InvalidInput);
				if (layer.IsFrozen) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidLayer");
				clayer = value;
			}
		}

		public ObjectId Textstyle
		{
			get { return textstyle; }
			set { if (!(value.Target is TextStyleTableRecord)) throw new Runtime.Exception(ErrorStatus.InvalidInput); textstyle = value; }
		}

		internal DBObject Find(long handle)
		{
			DBObject o;
			return objects.TryGetValue(handle, out o) ? o : null;
		}

		internal ObjectId AddObject(DBObject obj, ObjectId owner)
		{
			if (obj.database != null) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eAlreadyInDb");
			obj.database = this;
			obj.handle = nextHandle++;
			obj.ownerId = owner;
			obj.writeEnabled = true;
			objects.Add(obj.handle, obj);
			transactionManager.ObjectAdded(obj);
			return obj.ObjectId;
		}

		internal void RemoveObject(DBObject obj)
		{
			objects.Remove(obj.handle);
			obj.database = null;
			obj.handle = 0;
		}

		internal IEnumerable<DBObject> Objects { get { return objects.Values; } }

		internal ObjectId LayerIdByName(string name)
		{
			LayerTable layers = (LayerTable)Find(LayerTableId.Handle);
			ObjectId id = layers.IdByName(name);
			if (id.IsNull) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound");
			return id;
		}

		Point3d Extents(bool min)
		{
			bool any = false;
			double x0 = 0, y0 = 0, z0 = 0, x1 = 0, y1 = 0, z1 = 0;
			foreach (DBObject o in objects.Values)
			{
				Entity e = o as Entity;
				if (e == null || e.IsErased) continue;
				Extents3d x = e.GeometricExtents;
				if (!any) { x0 = x.MinPoint.X; y0 = x.MinPoint.Y; z0 = x.MinPoint.Z; x1 = x.MaxPoint.X; y1 = x.MaxPoint.Y; z1 = x.MaxPoint.Z; any = true; continue; }
				x0 = Math.Min(x0, x.MinPoint.X); y0 = Math.Min(y0, x.MinPoint.Y); z0 = Math.Min(z0, x.MinPoint.Z);
				x1 = Math.Max(x1, x.MaxPoint.X); y1 = Math.Max(y1, x.MaxPoint.Y); z1 = Math.Max(z1, x.MaxPoint.Z);
			}
			return min ? new Point3d(x0, y0, z0) : new Point3d(x1, y1, z1);
		}
	}
}
