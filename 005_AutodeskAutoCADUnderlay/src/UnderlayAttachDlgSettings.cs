namespace Autodesk.AutoCAD.Underlay
{
	/// <summary>
	/// The attach dialog's choices that are kept per underlay type for the next attach.
	/// </summary>
	internal class UnderlayAttachDlgSettings
	{
		private bool m_scaleCheck;
		private bool m_insertionCheck;
		private bool m_rotationCheck;
		private int m_pathTypeIndex;

		public UnderlayAttachDlgSettings(bool scaleCheck, bool insertionCheck, bool rotationCheck, int pathTypeIndex)
		{
			m_scaleCheck = scaleCheck;
			m_insertionCheck = insertionCheck;
			m_rotationCheck = rotationCheck;
			m_pathTypeIndex = pathTypeIndex;
		}

		public bool ScaleCheck
		{
			get { return m_scaleCheck; }
		}

		public bool InsertionCheck
		{
			get { return m_insertionCheck; }
		}

		public bool RotationCheck
		{
			get { return m_rotationCheck; }
		}

		public int PathTypeIndex
		{
			get { return m_pathTypeIndex; }
		}
	}
}
