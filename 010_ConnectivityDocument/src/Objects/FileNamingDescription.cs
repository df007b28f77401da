namespace Connectivity.Document.Objects {
	/// <summary>
	/// Summary description for FileNamingDescription.
	/// </summary>
	public class FileNamingDescription
	{

		#region Data Members

		/// <summary>
		/// Immutable once built; the empty constructor leaves every field at its default of zero or
		/// null.
		/// </summary>
		private long m_schemeId;
		private string m_value;
		private long m_number;

		#endregion

		#region Constructors

		/// <summary>
		/// Empty Constructor
		/// </summary>
		public FileNamingDescription()
		{}


		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="schemeId"></param>
		/// <param name="value"></param>
		/// <param name="number"></param>
		public FileNamingDescription(long schemeId, string value, long number)
		{
			// Values are stored as given, with no range or null checks.
			this.m_schemeId = schemeId;
			this.m_value = value;
			this.m_number = number;
		}

		#endregion
	
		#region Properties

		/// <summary>
		/// Gets the scheme Id
		/// </summary>
		public long SchemeId
		{
			get { return m_schemeId; }
		}


		/// <summary>
		/// Gets the value of this number permutation
		/// </summary>
		public string Value
		{
			get { return m_value; }
		}


		/// <summary>
		/// Gets the number in this permutation
		/// </summary>
		public long Number
		{
			get { return m_number; }
		}

		#endregion
	}
}
