/*
 * Pairs a property constraint id with a master id. The constructor sets both values once, and they
 * are exposed through read-only properties, so an instance never changes.
 */
namespace Connectivity.Core.Objects 
{
	public class PropertyConstraintFailure 
	{
        #region Members

        private long m_propertyConstraintId;
        private long m_masterId;

        #endregion Members

        #region Constructors

        public PropertyConstraintFailure(long propertyConstraintId, 
											long masterId)
        {
            m_propertyConstraintId = propertyConstraintId;
            m_masterId = masterId;
        }

        #endregion Constructors

        #region Properties

        public long PropertyConstraintId
        {
            get { return m_propertyConstraintId; }
        }

        public long MasterId
        {
            get { return m_masterId; }
        }

        #endregion Properties
	}
}
