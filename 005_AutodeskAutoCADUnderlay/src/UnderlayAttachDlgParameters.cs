/*
 * Carries ten values together from one step of attaching an underlay to the next. Each value is
 * set once by the constructor and read through a get-only property of the same name, so an
 * instance never changes after it is made.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Underlay
{
	/// <summary>
	/// What the attach worker places: which values are still to be asked for, the values given,
	/// the definition's key and the chosen sheet's units and extents.
	/// </summary>
	internal class UnderlayAttachDlgParameters
	{
		private bool m_promptInsertion;
		private bool m_promptScale;
		private bool m_promptRotation;
		/// <summary>
		/// Point3d, Scale3d and Extents2d are value types, so these fields hold copies that later
		/// changes to the caller's variables don't reach.
		/// </summary>
		private Point3d m_insertionPoint;
		private Scale3d m_scaleFactor;
		private double m_rotationFactor;
		private string m_path;
		private string m_key;
		private UnitsValue m_sheetUnits;
		private Extents2d m_sheetExtents;

		/// <summary>
		/// No argument is checked or converted: a null path or key, or a zero scale, is kept
		/// exactly as given.
		/// </summary>
		public UnderlayAttachDlgParameters(bool promptInsertion, bool promptScale, bool promptRotation,
			Point3d insertionPoint, Scale3d scaleFactor, double rotationFactor, string path, string key,
			UnitsValue sheetUnits, Extents2d sheetExtents)
		{
			m_promptInsertion = promptInsertion;
			m_promptScale = promptScale;
			m_promptRotation = promptRotation;
			m_insertionPoint = insertionPoint;
			m_scaleFactor = scaleFactor;
			m_rotationFactor = rotationFactor;
			m_path = path;
			m_key = key;
			m_sheetUnits = sheetUnits;
			m_sheetExtents = sheetExtents;
		}

		public bool PromptInsertion { get { return m_promptInsertion; } }
		public bool PromptScale { get { return m_promptScale; } }
		public bool PromptRotation { get { return m_promptRotation; } }
		public Point3d InsertionPoint { get { return m_insertionPoint; } }
		public Scale3d ScaleFactor { get { return m_scaleFactor; } }
		public double RotationFactor { get { return m_rotationFactor; } }
		public string Path { get { return m_path; } }
		public string Key { get { return m_key; } }
		public UnitsValue SheetUnits { get { return m_sheetUnits; } }
		public Extents2d SheetExtents { get { return m_sheetExtents; } }
	}
}
