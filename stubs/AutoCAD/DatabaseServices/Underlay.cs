// Stands in for the CAD host's underlays: DWF/DGN files read as sheets/models, their definitions and references.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public abstract partial class UnderlayDefinition : DBObject
	{
		string sourceFileName = "";
		string activeFileName = "";
		UnderlayItem item;
		bool loaded;

		// "ACAD_DWFDEFINITIONS" for DwfDefinition, and so on.
		public static string GetDictionaryKey(Type underlayDefinitionType)
		{
			string name = underlayDefinitionType.Name;
			if (name.EndsWith("Definition")) name = name.Substring(0, name.Length - "Definition".Length);
			return "ACAD_" + name.ToUpperInvariant() + "DEFINITIONS";
		}

		internal abstract UnderlayHost Host { get; }

		public string SourceFileName { get { return sourceFileName; } set { sourceFileName = value ?? ""; modified = true; } }
		public string ActiveFileName { get { return activeFileName; } }
		public UnderlayItem UnderlayItem { get { return item; } }
		public string ItemName { get { return item == null ? "" : item.Name; } }
		public bool Loaded { get { return loaded; } }

		public void SetUnderlayItem(string sourceFileName, string activeFileName, UnderlayItem underlayItem)
		{
			this.sourceFileName = sourceFileName ?? "";
			this.activeFileName = activeFileName ?? "";
			item = underlayItem == null ? null : underlayItem.Copy();
			loaded = item != null;
			modified = true;
		}

		// Finds the source file (as HostApplicationServices.FindFile does), reads it and takes the
		// item of the same name, or the first item when none was chosen yet.
		public void Load(string password)
		{
			string found = HostApplicationServices.Current.FindFile(sourceFileName, database, FindFileHint.UnderlayFile);
			using (UnderlayFile file = Host.GetFile(found, password))
			{
				UnderlayItem match = null;
				foreach (UnderlayItem i in file.Items.List)
					if (item == null || string.Equals(i.Name, item.Name, StringComparison.OrdinalIgnoreCase)) { match = i; break; }
				if (match == null) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
				item = match;
				activeFileName = found;
				loaded = true;
				modified = true;
			}
		}

		public void Unload() { loaded = false; }
	}

	public partial class DwfDefinition : UnderlayDefinition
	{
		public DwfDefinition() { }
		internal override UnderlayHost Host { get { return UnderlayHost.DwfHost; } }
	}

	public partial class DgnDefinition : UnderlayDefinition
	{
		public DgnDefinition() { }
		internal override UnderlayHost Host { get { return UnderlayHost.DgnHost; } }
	}

	public abstract partial class UnderlayReference : Entity
	{
		ObjectId definitionId;
		Point3d position;
		double rotation;
		Scale3d scaleFactors = new Scale3d(1.0);
		Vector3d normal = Vector3d.ZAxis;
		int fade = DefaultFade;
		int contrast = DefaultContrast;
		bool monochrome;
		bool isClipped;
		Point2d[] clipBoundary = new Point2d[0];

		public static byte DefaultFade { get { return 25; } }
		public static byte DefaultContrast { get { return 20; } }
		public static byte FadeLowerLimit { get { return 0; } }
		public static byte FadeUpperLimit { get { return 80; } }
		public static byte ContrastLowerLimit { get { return 0; } }
		public static byte ContrastUpperLimit { get { return 100; } }

		public ObjectId DefinitionId { get { return definitionId; } set { definitionId = value; modified = true; } }
		public Point3d Position { get { return position; } set { position = value; modified = true; } }
		public double Rotation { get { return rotation; } set { rotation = value; modified = true; } }
		public Scale3d ScaleFactors
		{
			get { return scaleFactors; }
			set
			{
				if (value.X == 0 || value.Y == 0 || value.Z == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
				scaleFactors = value; modified = true;
			}
		}
		public Vector3d Normal { get { return normal; } set { normal = value; modified = true; } }

		public int Fade
		{
			get { return fade; }
			set { if (value < FadeLowerLimit || value > FadeUpperLimit) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput"); fade = value; modified = true; }
		}

		public int Contrast
		{
			get { return contrast; }
			set { if (value < ContrastLowerLimit || value > ContrastUpperLimit) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput"); contrast = value; modified = true; }
		}

		public bool Monochrome { get { return monochrome; } set { monochrome = value; modified = true; } }

		// The clip boundary in the underlay's own coordinates: two points are the corners of a
		// rectangle, three or more a polygon.
		public bool IsClipped { get { return isClipped; } set { if (value && clipBoundary.Length == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput"); isClipped = value; modified = true; } }

		public Point2d[] GetClipBoundary() { return (Point2d[])clipBoundary.Clone(); }

		public void SetClipBoundary(Point2d[] boundary)
		{
			if (boundary == null || boundary.Length == 0) { clipBoundary = new Point2d[0]; isClipped = false; modified = true; return; }
			if (boundary.Length < 2) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
			if (boundary.Length == 2)
			{
				double x0 = Math.Min(boundary[0].X, boundary[1].X), x1 = Math.Max(boundary[0].X, boundary[1].X);
				double y0 = Math.Min(boundary[0].Y, boundary[1].Y), y1 = Math.Max(boundary[0].Y, boundary[1].Y);
				if (x0 == x1 || y0 == y1) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
			}
			else
			{
				// A polygon must enclose an area.
				double area = 0;
				for (int i = 0; i < boundary.Length; i++)
				{
					Point2d a = boundary[i], b = boundary[(i + 1) % boundary.Length];
					area += a.X * b.Y - b.X * a.Y;
				}
				if (Math.Abs(area) < 1e-12) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
			}
			clipBoundary = (Point2d[])boundary.Clone();
			isClipped = true;
			modified = true;
		}

		// Maps a point of the drawing's plane into the underlay's coordinates (before scale and rotation).
		public Point2d WorldToUnderlay(Point3d point)
		{
			double dx = point.X - position.X, dy = point.Y - position.Y;
			double c = Math.Cos(-rotation), s = Math.Sin(-rotation);
			return new Point2d((dx * c - dy * s) / scaleFactors.X, (dx * s + dy * c) / scaleFactors.Y);
		}

		// The item's extents (or the clip boundary), scaled, rotated and moved to the position.
		public override Extents3d GeometricExtents
		{
			get
			{
				List<Point2d> corners = new List<Point2d>();
				if (isClipped && clipBoundary.Length > 2) corners.AddRange(clipBoundary);
				else
				{
					Extents2d e;
					if (isClipped) e = new Extents2d(clipBoundary[0], clipBoundary[1]);
					else
					{
						UnderlayDefinition def = definitionId.Target as UnderlayDefinition;
						e = def != null && def.UnderlayItem != null ? def.UnderlayItem.Extents : new Extents2d(0, 0, 0, 0);
					}
					corners.Add(e.MinPoint); corners.Add(e.MaxPoint);
					corners.Add(new Point2d(e.MinPoint.X, e.MaxPoint.Y)); corners.Add(new Point2d(e.MaxPoint.X, e.MinPoint.Y));
				}
				// The normal is ignored, so the corners are turned in the XY plane only, whereas
				// the host lays the underlay in the plane of its normal.
				double c = Math.Cos(rotation), s = Math.Sin(rotation);
				double x0 = double.MaxValue, y0 = double.MaxValue, x1 = double.MinValue, y1 = double.MinValue;
				foreach (Point2d p in corners)
				{
					double x = p.X * scaleFactors.X, y = p.Y * scaleFactors.Y;
					double wx = position.X + x * c - y * s, wy = position.Y + x * s + y * c;
					x0 = Math.Min(x0, wx); y0 = Math.Min(y0, wy); x1 = Math.Max(x1, wx); y1 = Math.Max(y1, wy);
				}
				return new Extents3d(new Point3d(x0, y0, position.Z), new Point3d(x1, y1, position.Z));
			}
		}

		protected internal override void CopyOwnedCollections() { clipBoundary = (Point2d[])clipBoundary.Clone(); }
	}

	public partial class DwfReference : UnderlayReference
	{
		public DwfReference() { }
	}

	public partial class DgnReference : UnderlayReference
	{
		public DgnReference() { }
	}

	// The stand-in reads an underlay file as text, one sheet (DWF) or model (DGN) a line:
	//   name[;units[;minX,minY,maxX,maxY[;partial]]]
	// with units a UnitsValue name, extents in those units, and "partial" when the item shows
	// only part of its content. Blank lines and lines starting with '#' are skipped. A file
	// holding NUL characters is not text: a DGN one is of an unknown version, a DWF one unreadable.
	public abstract partial class UnderlayHost
	{
		static readonly UnderlayHost dwf = new TextUnderlayHost(ErrorStatus.BadFileHandle);
		static readonly UnderlayHost dgn = new TextUnderlayHost(ErrorStatus.InvalidDwgVersion);

		public static UnderlayHost DwfHost { get { return dwf; } }
		public static UnderlayHost DgnHost { get { return dgn; } }

		public abstract UnderlayFile GetFile(string path, string password);

		sealed class TextUnderlayHost : UnderlayHost
		{
			readonly ErrorStatus notText;
			public TextUnderlayHost(ErrorStatus notText) { this.notText = notText; }

			/// <summary>
			/// The password is never used here; the host uses it to open protected underlay files.
			/// </summary>
			public override UnderlayFile GetFile(string path, string password)
			{
				if (string.IsNullOrEmpty(path) || !File.Exists(path)) throw new Runtime.Exception(ErrorStatus.FileNotFound, "eFileNotFound");
				string text;
				try { text = File.ReadAllText(path); }
				catch (IOException) { throw new Runtime.Exception(ErrorStatus.FileAccessErr, "eFileAccessErr"); }
				catch (UnauthorizedAccessException) { throw new Runtime.Exception(ErrorStatus.FileAccessErr, "eFileAccessErr"); }
				if (text.IndexOf('\0') >= 0) throw new Runtime.Exception(notText);
				List<UnderlayItem> items = new List<UnderlayItem>();
				foreach (string raw in text.Split('\n'))
				{
					string line = raw.Trim();
					if (line.Length == 0 || line.StartsWith("#")) continue;
					items.Add(UnderlayItem.Parse(line, notText));
				}
				return new UnderlayFile(items);
			}
		}
	}

	public partial class UnderlayFile : DisposableWrapper
	{
		readonly UnderlayItemCollection items;
		internal UnderlayFile(List<UnderlayItem> list) { items = new UnderlayItemCollection(list); }
		public UnderlayItemCollection Items { get { return items; } }
	}

	public partial class UnderlayItemCollection : IEnumerable
	{
		internal readonly List<UnderlayItem> List;
		internal UnderlayItemCollection(List<UnderlayItem> list) { List = list; }
		public int Count { get { return List.Count; } }
		public UnderlayItem this[int index] { get { return List[index]; } }
		public void CopyTo(UnderlayItem[] array, int index) { List.CopyTo(array, index); }
		public IEnumerator GetEnumerator() { return List.GetEnumerator(); }
	}

	public partial class UnderlayItem : DisposableWrapper
	{
		UnderlayItem(string name, UnitsValue units, Extents2d extents, bool partial) { Name = name; Units = units; Extents = extents; UsingPartialContent = partial; }

		public string Name { get; }
		public Extents2d Extents { get; }
		public UnitsValue Units { get; }
		public bool UsingPartialContent { get; }

		internal UnderlayItem Copy() { return new UnderlayItem(Name, Units, Extents, UsingPartialContent); }

		internal static UnderlayItem Parse(string line, ErrorStatus bad)
		{
			string[] f = line.Split(';');
			string name = f[0].Trim();
			if (name.Length == 0) throw new Runtime.Exception(ErrorStatus.EmptyBlockName, "eEmptyBlockName");
			UnitsValue units = UnitsValue.Undefined;
			if (f.Length > 1 && f[1].Trim().Length > 0 && !Enum.TryParse(f[1].Trim(), true, out units)) throw new Runtime.Exception(bad);
			Extents2d extents = new Extents2d(0, 0, 0, 0);
			if (f.Length > 2)
			{
				string[] v = f[2].Split(',');
				double[] d = new double[4];
				if (v.Length != 4) throw new Runtime.Exception(bad);
				for (int i = 0; i < 4; i++)
					if (!double.TryParse(v[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d[i])) throw new Runtime.Exception(bad);
				extents = new Extents2d(d[0], d[1], d[2], d[3]);
			}
			bool partial = f.Length > 3 && f[3].Trim().Equals("partial", StringComparison.OrdinalIgnoreCase);
			return new UnderlayItem(name, units, extents, partial);
		}

		public override string ToString() { return Name; }
	}
}
