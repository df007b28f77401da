/*
 * Immutable description of a custom property, with its id, entity class, name, data type, active
 * flag, default value and allowed values all set once in the constructor.
 */
namespace Connectivity.Core.Objects
{
	public class CustomPropertyDefinition
	{
		private long m_ID;
		private long m_entityClassID;
		private string m_name;
		private string m_dataType;
		private bool m_active;
		private object m_defaultValue;
		private object[] m_valueList;

		public CustomPropertyDefinition(long id, long entityclassid, string name, string dataType, bool active, object defaultValue, object[] valueList)
		{
			m_ID = id;
			m_entityClassID = entityclassid;
			m_name = name;
			m_dataType = dataType;
			m_active = active;
			m_defaultValue = defaultValue;
			m_valueList = valueList;
		}

		public long Id
		{
			get { return m_ID; }
		}

		public long EntityClassId
		{
			get { return m_entityClassID; }
		}

		public string Name
		{
			get { return m_name; }
		}
	
		public string DataType
		{
			get { return m_dataType; }
		}

		public bool Active
		{
			get { return m_active; }
		}

		public object DefaultValue
		{
			get { return m_defaultValue; }
		}

		/// <summary>
		/// Returns the stored array itself, so a caller can still change its elements; a null list
		/// passes through unchanged.
		/// </summary>
		public object[] ValueList
		{
			get { return m_valueList;}
		}
	}
}
