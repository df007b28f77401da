/*
 * Holds the string value of one property for one reference designator. It is identified by its own
 * attribute id, the designator id and the property id, and all four values are set once in the
 * constructor and exposed read-only.
 */
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.Objects
{
	public class BOMReferenceDesignatorAttribute
	{
		private string m_value;
		private long m_refDesignatorAttributeId = -1;
		private long m_refDesignatorId = -1;
		private long m_propertyId = -1;

		/// <summary>
		/// Parameters arrive in this order: attribute id, designator id, property id, then value.
		/// </summary>
		public BOMReferenceDesignatorAttribute ( long referenceDesginatorAttributeId, 
			long referenceDesignatorId, long propId, string val )
		{
			m_refDesignatorAttributeId = referenceDesginatorAttributeId;
			m_refDesignatorId = referenceDesignatorId;
			m_propertyId = propId;
			m_value = val;
		}

		public long ReferenceDesignatorAttributeId { get { return m_refDesignatorAttributeId;} }
		public long ReferenceDesignatorId { get { return m_refDesignatorId;} }
		public long PropertyId { get { return m_propertyId; } }
		public string Value { get { return m_value; } }

	}
}
