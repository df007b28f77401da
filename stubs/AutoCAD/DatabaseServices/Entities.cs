// Stands in for the CAD host's plain entities (points, text, viewports).
using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public partial class DBPoint : Entity
	{
		public DBPoint() { }
		public DBPoint(Point3d position) { Position = position; }
		public Point3d Position { get; set; }
		public override Extents3d GeometricExtents { get { return new Extents3d(Position, Position); } }
	}

	public partial class DBText : Entity
	{
		public DBText() { }
		public double Height { get; set; } = 2.5;
		public Point3d Position { get; set; }
		public double Rotation { get; set; }
		public string TextString { get; set; } = "";
		public ObjectId TextStyle { get; set; }
		public void SetFromStyle() { }
		// Each character is taken as wide as it is high (rotation ignored).
		public override Extents3d GeometricExtents
		{
			get { return new Extents3d(Position, new Point3d(Position.X + Height * TextString.Length, Position.Y + Height, Position.Z)); }
		}
	}

	public partial class Viewport : Entity
	{
		internal ObjectIdCollection frozenLayers = new ObjectIdCollection();

		public Viewport() { }

		public ObjectIdCollection GetFrozenLayers() { return frozenLayers.Copy(); }

		public void FreezeLayersInViewport(System.Collections.IEnumerator layerIds)
		{
			while (layerIds.MoveNext())
			{
				ObjectId id = (ObjectId)layerIds.Current;
				if (!frozenLayers.Contains(id)) frozenLayers.Add(id);
			}
			modified = true;
		}

		public void ThawLayersInViewport(System.Collections.IEnumerator layerIds)
		{
			while (layerIds.MoveNext()) frozenLayers.Remove((ObjectId)layerIds.Current);
			modified = true;
		}

		protected internal override void CopyOwnedCollections() { frozenLayers = frozenLayers.Copy(); }
	}
}
