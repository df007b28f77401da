/*
 * Pairs an integer code with the File it concerns. Both values are set only by the constructor and
 * can only be read afterwards.
 */
using Connectivity.Document.Objects;

namespace Connectivity.Document.Util
{
	/// <summary>
	/// Summary description for PurgeStatus.
	/// </summary>
	public class PurgeStatus
	{
		private int m_code;
		private File m_file;         

		public PurgeStatus (int code, File file)
		{
			m_code = code;
			m_file = file;
		}

		public int Code
		{
			get { return m_code; }
		}

		public File File
		{
			get { return m_file; }
		}
	}
}
