/*
 * Immutable id-and-name pair for a license; only the constructors set the fields.
 */
namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Summary description for License.
	/// </summary>
	public class License
	{
		private long m_id;
		private string m_name;

        /// <summary>
        /// Leaves Id at 0 and Name null.
        /// </summary>
        public License()
        {
        }

		public License(long id, string name)
		{
			m_id = id;
			m_name = name;
		}


		public long Id
		{
			get { return m_id; }
		}
		public string Name
		{
			get { return m_name; }
		}
	}
}
