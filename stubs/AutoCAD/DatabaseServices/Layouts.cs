// Stands in for the CAD host's layouts and their plot settings (paper, units, rotation, scale).
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public enum PlotPaperUnit
	{
		Inches = 0,
		Millimeters = 1,
		Pixels = 2,
	}

	public enum PlotRotation
	{
		Degrees000 = 0,
		Degrees090 = 1,
		Degrees180 = 2,
		Degrees270 = 3,
	}

	/// <summary>
	/// The inch-and-foot scales between 1 and 16 are missing here, although the host's enumeration
	/// names them.
	/// </summary>
	public enum StdScaleType
	{
		ScaleToFit = 0,
		StdScale1To128InchAndFoot = 1,
		StdScale1To1 = 16,
		StdScale1To2 = 17,
		StdScale1To4 = 18,
		StdScale1To8 = 19,
		StdScale1To10 = 20,
		StdScale1To16 = 21,
		StdScale1To20 = 22,
		StdScale1To30 = 23,
		StdScale1To40 = 24,
		StdScale1To50 = 25,
		StdScale1To100 = 26,
		StdScale2To1 = 27,
		StdScale4To1 = 28,
		StdScale8To1 = 29,
		StdScale10To1 = 30,
		StdScale100To1 = 31,
		StdScale1000To1 = 32,
	}

	public partial class PlotSettings : DBObject
	{
		public PlotSettings() { }
		public string PlotConfigurationName { get; internal set; } = "None";
		// Width and height of the paper in millimetres.
		public Point2d PlotPaperSize { get; internal set; } = new Point2d(297, 210);
		public PlotPaperUnit PlotPaperUnits { get; internal set; } = PlotPaperUnit.Millimeters;
		public PlotRotation PlotRotation { get; internal set; } = PlotRotation.Degrees000;
		public double StdScale { get; internal set; } = 1.0;
		public StdScaleType StdScaleType { get; internal set; } = StdScaleType.ScaleToFit;
	}

	public partial class Layout : PlotSettings
	{
		public Layout() { }
		public string LayoutName { get; internal set; } = "";
		public ObjectId BlockTableRecordId { get; internal set; }

		// What the layout's block holds, or the paper when it is empty.
		public Extents3d Extents
		{
			get
			{
				BlockTableRecord block = BlockTableRecordId.Target as BlockTableRecord;
				bool any = false;
				double x0 = 0, y0 = 0, x1 = 0, y1 = 0;
				if (block != null)
					foreach (ObjectId id in block)
					{
						Extents3d e = ((Entity)id.Target).GeometricExtents;
						if (!any) { x0 = e.MinPoint.X; y0 = e.MinPoint.Y; x1 = e.MaxPoint.X; y1 = e.MaxPoint.Y; any = true; continue; }
						x0 = Math.Min(x0, e.MinPoint.X); y0 = Math.Min(y0, e.MinPoint.Y);
						x1 = Math.Max(x1, e.MaxPoint.X); y1 = Math.Max(y1, e.MaxPoint.Y);
					}
				if (!any) { x1 = PlotPaperSize.X; y1 = PlotPaperSize.Y; }
				return new Extents3d(new Point3d(x0, y0, 0), new Point3d(x1, y1, 0));
			}
		}
	}
}
