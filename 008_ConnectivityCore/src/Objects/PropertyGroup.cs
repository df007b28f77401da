/*
 * Holds a property group's id, display name, system name, active flag and an array of property
 * definitions, of which only the array can be replaced after construction. Equality is based on
 * the two names and the identity of the definitions array, while the hash code comes from the id.
 */
namespace Connectivity.Core.Objects
{
    public class PropertyGroup
    {
        long m_id;
        string m_displayName;
        string m_systemName;
        bool m_active;
        PropertyDefinition[] m_propertyDefinitions;

        public PropertyGroup(long id, string displayName, string systemName, bool active, PropertyDefinition[] propertyDefinitions)
		{
            m_id = id;
			m_displayName = displayName;
			m_systemName = systemName;
			m_active = active;
            m_propertyDefinitions = propertyDefinitions;
		}

        /// <summary>
        /// Leaves the definitions array null until the PropertyDefinitions setter assigns one.
        /// </summary>
        public PropertyGroup(long id, string displayName, string systemName, bool active)
		{
            m_id = id;
            m_displayName = displayName;
            m_systemName = systemName;
            m_active = active;
		}

        public long Id
        {
            get
            {
                return m_id;
            }
        }

        public string DisplayName
        {
            get
            {
                return m_displayName;
            }
        }

        public string SystemName
        {
            get
            {
                return m_systemName;
            }
        }

        public bool Active
        {
            get
            {
                return m_active;
            }
        }

        public PropertyDefinition[] PropertyDefinitions
        {
            get
            {
                return m_propertyDefinitions;
            }
            set
            {
                m_propertyDefinitions = value;
            }
        }

        /// <summary>
        /// The id and active flag are not compared, and the definitions arrays are compared by
        /// reference, so two groups holding separately built arrays with identical contents are not
        /// equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (false == (obj is PropertyGroup))
                return false;

            PropertyGroup aPropertyGroup = (PropertyGroup)obj;

            return m_displayName == aPropertyGroup.m_displayName &&
                m_systemName == aPropertyGroup.m_systemName &&
                m_propertyDefinitions == aPropertyGroup.m_propertyDefinitions;
        }

        public override int GetHashCode()
        {
            return m_id.GetHashCode();
        }
    }
}
