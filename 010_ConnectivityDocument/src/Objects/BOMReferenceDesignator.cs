/*
 * Read-only record for a reference designator: an id plus tag, location and installation strings,
 * set once in the constructor.
 */
namespace Connectivity.Document.Objects
{
	/// <summary>
	/// Summary description for BOMReferenceDesignator.
	/// </summary>
	public class BOMReferenceDesignator
	{
		#region fields
		long	m_referenceDesignatorId = -1;
		string	m_tag;
		string	m_location;
		string	m_installation;

		#endregion

		#region Constructor
		public BOMReferenceDesignator(long referenceDesignatorId, string tag, string location, string installation)
		{
			m_referenceDesignatorId = referenceDesignatorId;
			m_tag = tag;
			m_location = location;
			m_installation = installation;
		}
		#endregion

		#region public properties
		/// <summary>
		/// ReferenceDesignaotrId is spelled this way. Callers must use this name to read the id.
		/// </summary>
		public long ReferenceDesignaotrId
		{
			get { return m_referenceDesignatorId; }
		}
		public string Tag
		{
			get { return m_tag; }
		}
		public string Location
		{
			get { return m_location; }
		}
		public string Installation
		{
			get { return m_installation; }
		}
		#endregion
	}
}
