namespace Connectivity.Document.Util
{
	/// <summary>
	/// This is a wrapper for the restrictions that can be returned if running the FolderService.CanDeleteFolders
	/// method.
	/// </summary>
	public class DeleteFolderRestriction
	{
		private int m_code;
		private string m_param;
		private string m_param2;
		/// <summary>
		/// Holds one restriction as a code plus two optional text parameters; all three are set
		/// only here and exposed read-only, so an instance never changes after construction.
		/// </summary>
		public DeleteFolderRestriction(int code, string param, string param2)
		{
			m_code = code;
			m_param = param;
			m_param2 = param2;
		}
		/// <summary>
		/// The error code.
		/// </summary>
		public int Code
		{
			get {return m_code;}
		}
		/// <summary>
		/// An additional parameter for the error code.
		/// </summary>
		public string Param
		{
			get {return m_param;}
		}
		/// <summary>
		/// An additional parameter for the error code.
		/// </summary>
		public string Param2
		{
			get {return m_param2;}
		}
	}
}
