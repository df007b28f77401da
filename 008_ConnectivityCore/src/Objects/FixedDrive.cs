using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// A fixed drive of the database server and its free space (MB).
	/// </summary>
	[Serializable]
	public class FixedDrive
	{
		private string m_name;
		private int m_freeSize;

		public FixedDrive(string name, int freeSize)
		{
			m_name = name;
			m_freeSize = freeSize;
		}

		public string Name
		{
			get { return m_name; }
		}

		public int FreeSize
		{
			get { return m_freeSize; }
		}
	}
}
