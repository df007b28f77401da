// Stands in for the CAD host's Autodesk.AutoCAD.Geometry namespace (points, vectors, scales, extents).
using System;
using System.Globalization;

namespace Autodesk.AutoCAD.Geometry
{
	public partial struct Point3d
	{
		public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
		public static Point3d Origin { get { return new Point3d(0, 0, 0); } }
		public double X { get; }
		public double Y { get; }
		public double Z { get; }
		public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z); }
	}

	public partial struct Point2d
	{
		public Point2d(double x, double y) { X = x; Y = y; }
		public double X { get; }
		public double Y { get; }
		public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "({0},{1})", X, Y); }
	}

	public partial struct Vector3d
	{
		public Vector3d(double x, double y, double z) { X = x; Y = y; Z = z; }
		public double X { get; }
		public double Y { get; }
		public double Z { get; }
		public static Vector3d XAxis { get { return new Vector3d(1, 0, 0); } }
		public static Vector3d YAxis { get { return new Vector3d(0, 1, 0); } }
		public static Vector3d ZAxis { get { return new Vector3d(0, 0, 1); } }
		public Vector3d CrossProduct(Vector3d v) { return new Vector3d(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X); }
		public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z); }
	}

	public partial struct Scale3d
	{
		public Scale3d(double factor) : this(factor, factor, factor) { }
		public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
		public double X { get; }
		public double Y { get; }
		public double Z { get; }
		public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z); }
	}

	public partial struct Extents2d
	{
		public Extents2d(Point2d min, Point2d max) { MinPoint = min; MaxPoint = max; }
		public Extents2d(double minX, double minY, double maxX, double maxY) : this(new Point2d(minX, minY), new Point2d(maxX, maxY)) { }
		public Point2d MinPoint { get; }
		public Point2d MaxPoint { get; }
	}

	public partial struct Extents3d
	{
		public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
		public Point3d MinPoint { get; }
		public Point3d MaxPoint { get; }
	}
}
