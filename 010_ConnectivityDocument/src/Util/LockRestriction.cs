/*
 * Pairs an integer code with a string parameter.
 */
namespace Connectivity.Document.Util
{
	/// <summary>
	/// Summary description for LockRestriction.
	/// </summary>
	public class LockRestriction
	{
		private int m_code;
		private string m_param;         

		/// <summary>
		/// Both values are set only here, and the properties only read them.
		/// </summary>
		public LockRestriction (int code, string param)
		{
			m_code = code;
			m_param = param;
		}

		public int Code
		{
			get { return m_code; }
		}

		public string Param
		{
			get { return m_param; }
		}
	}
}
