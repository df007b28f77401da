using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// The value of one property definition on one entity. PropertyInstanceBuilder hands over the
	/// row's first column (the entity id of the property query) first, then the property definition id.
	/// </summary>
	[Serializable]
	public class PropertyInstance
	{
		private long m_propertyDefinitionId;
		private long m_entityId;
		private object m_value;
		private string m_valueType;

		public PropertyInstance(long entityId, long propertyDefinitionId, object value, string valueType)
		{
			m_propertyDefinitionId = propertyDefinitionId;
			m_entityId = entityId;
			m_value = value;
			m_valueType = valueType;
		}

		public long PropertyDefinitionId
		{
			get { return m_propertyDefinitionId; }
		}

		public long EntityId
		{
			get { return m_entityId; }
		}

		public object Value
		{
			get { return m_value; }
		}

		public string ValueType
		{
			get { return m_valueType; }
		}
	}
}
