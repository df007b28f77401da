/*
 * Holds one property value on a directed link between two entities; only the constructor sets the
 * fields and only getters follow, so an instance never changes once built.
 */
using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// The value of one property definition on the association from one entity to another.
	/// </summary>
	[Serializable]
	public class AssociationPropertyItem
	{
		private long m_id;
		private long m_fromId;
		private long m_toId;
		private long m_propertyDefinitionId;
		/// <summary>
		/// The value is stored untyped, with its type name kept separately as a string; nothing
		/// here checks that the two agree.
		/// </summary>
		private object m_value;
		private string m_valueType;

		public AssociationPropertyItem(long id, long fromId, long toId, long propertyDefinitionId, object value, string valueType)
		{
			m_id = id;
			m_fromId = fromId;
			m_toId = toId;
			m_propertyDefinitionId = propertyDefinitionId;
			m_value = value;
			m_valueType = valueType;
		}

		public long Id
		{
			get { return m_id; }
		}

		public long FromId
		{
			get { return m_fromId; }
		}

		public long ToId
		{
			get { return m_toId; }
		}

		public long PropertyDefinitionId
		{
			get { return m_propertyDefinitionId; }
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
