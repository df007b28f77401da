namespace Connectivity.Document.Objects
{
	/// <summary>
	/// Summary description for BOMComponentAttribute.
	/// </summary>
	public class BOMComponentAttribute
	{
		// class members
		private string		m_value;
		/// <summary>
		/// The -1 defaults are always overwritten by the only constructor.
		/// </summary>
		private long		m_componentAttributeId	= -1;
		private long		m_compId				= -1;
		private long		m_propertyId			= -1;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="componentAttributeId"></param>
		/// <param name="compId"></param>
		/// <param name="propertyId"></param>
		/// <param name="value"></param>
		public BOMComponentAttribute(long componentAttributeId, long compId, long propertyId, string value)
		{
			// When built from component properties, the id is a 1-based sequence number, not a
			// database key.
			m_componentAttributeId = componentAttributeId;
			// Always 1 when built from component properties, because only one component is
			// returned.
			m_compId = compId;
			// Refers to the renumbered BOMProperty id from the same result, not the property's
			// database id.
			m_propertyId = propertyId;
			m_value = value;
		}
		
		#region Properties

		/// <summary>
		/// Gets the component attribute ID
		/// </summary>
		public long ComponentAttributeId
		{
			get { return m_componentAttributeId; }
		}

		
		/// <summary>
		/// Get component ID
		/// </summary>
		public long CompId
		{
			get { return m_compId; }
		}
		
		
		/// <summary>
		/// Get property ID
		/// </summary>
		public long PropertyId
		{
			get { return m_propertyId; }
		}

		
		/// <summary>
		/// Get value
		/// </summary>
		public string Value
		{
			get { return m_value; }
		}

		#endregion
	}
}
