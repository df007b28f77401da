/*
 * Immutable result item describing why a file association cannot be made: a numeric code (one of
 * the three constants), an id, a file name and extra info.
 */
namespace Connectivity.Document.Util
{
	using Connectivity.Document.Objects;

	public class DependencyRestriction
	{
		// codes returned by GetFileAssociationRestrictions
		public const int CircularDependency = 1;
		/// <summary>
		/// Codes 1 to 3 are compared against Code; any other value from the caller is stored
		/// unchanged.
		/// </summary>
		public const int CheckoutNotPossible = 2;
		public const int FileIterationLocked = 3;

		private int				m_code;
		private long			m_id;
		private string			m_name;
		private string			m_info;

		/// <summary>
		/// Stores the arguments without validating that the code is one of the defined constants.
		/// </summary>
		public DependencyRestriction(int code, long id, string name, string info)
		{
			m_code			= code;
			m_id			= id;
			m_name			= name;
			m_info			= info;
		}
		
		public int Code		{ get { return m_code; } }
		public long Id		{ get { return m_id; } }
		/// <summary>
		/// Returns the name argument given to the constructor.
		/// </summary>
		public string FileName	{ get { return m_name; } }
		public string Info		{ get { return m_info; } }
	}
}
