namespace Connectivity.Document.Objects {
	/// <summary>
	/// Summary description for FileNamingScheme.
	/// </summary>
	public class FileNamingScheme
	{
	
		#region Data Members
	
		/// <summary>
		/// Read-only view of a naming scheme; all fields are set once in the constructor and there
		/// are no setters.
		/// </summary>
		private long m_id;
		private string m_name;
		private string m_description;
		private string m_prefix;
		private string m_suffix;
		private long m_startNumber;
		private int m_fieldLength;
		/// <summary>
		/// Never assigned in this class, so it always reads as zero.
		/// </summary>
		private long m_lastIndex;
		/// <summary>
		/// The empty constructor leaves this false, and every other field zero or null.
		/// </summary>
		private bool m_isDefault = false;

		#endregion

		#region Constructors
		
		/// <summary>
		/// Empty Constructor
		/// </summary>
		public FileNamingScheme()
		{}


		/// <summary>
		/// Consructor
		/// </summary>
		/// <param name="id"></param>
		/// <param name="name"></param>
		/// <param name="description"></param>
		/// <param name="prefix"></param>
		/// <param name="suffix"></param>
		/// <param name="startNumber"></param>
		/// <param name="fieldLength"></param>
		/// <param name="isDefault"></param>
		public FileNamingScheme(long id, string name, string description, string prefix, string suffix, long startNumber, int fieldLength, bool isDefault)
		{
			this.m_id = id;
			this.m_name = name;
			this.m_description = description;
			this.m_prefix = prefix;
			this.m_suffix = suffix;
			this.m_startNumber = startNumber;
			// The prefix, the start number padded to fieldLength and the suffix are kept
			// separately; this class never combines them.
			this.m_fieldLength = fieldLength;

			this.m_isDefault = isDefault;
		}

		#endregion
	
		#region Properties

		/// <summary> Gets the value of Id. </summary>
		public long Id
		{
			get { return m_id; }
		}


		/// <summary> Gets scheme name. </summary>
		public string Name
		{
			get { return m_name; }
		}


		/// <summary> Gets scheme description. </summary>
		public string Description
		{
			get { return m_description; }
		}


		/// <summary> Gets the field prefix. </summary>
		public string Prefix
		{
			get { return m_prefix; }
		}


		/// <summary> Gets the field suffix. </summary>
		public string Suffix
		{
			get { return m_suffix; }
		}


		/// <summary> Gets the start number. </summary>
		public long StartNumber
		{
			get { return m_startNumber; }
		}


		/// <summary> Gets the field length. </summary>
		public int FieldLength
		{
			get { return m_fieldLength; }
		}


		/// <summary> Gets if this schema is the default. </summary>
		public bool IsDefault
		{
			get { return m_isDefault; }
		}

		#endregion
	}
}
