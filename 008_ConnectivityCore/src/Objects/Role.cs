/*
 * Read-only record of a role's id, display name, system name and description, set once through the
 * single constructor.
 */
namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Summary description for Role.
	/// </summary>
	public class Role
	{
		private long m_id;
		private string m_name;
		private string m_systemName;
		private string m_description;

		/// <summary>
		/// All four values are stored as given, with no null or empty check.
		/// </summary>
		public Role( long id, string name, string systemName, string description)
		{
			m_id = id;
			m_name = name;
			m_systemName = systemName;
			m_description = description;
		}


		public long Id
		{
			get { return m_id; }
		}
		public string Name
		{
			get { return m_name; }
		}
		
		public string SystemName
		{
			get { return m_systemName; }
		}
		
		public string Description
		{
			get { return m_description; }
		}
	}
}
