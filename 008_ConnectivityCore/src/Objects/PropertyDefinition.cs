/*
 * Defines fixed property set GUIDs and an immutable property definition record. PropertyDefinition
 * stores ids, source, identifiers, names, data type, active flag, default and allowed values, a
 * moniker and a usage count. Every value is set in a constructor and exposed only through getters.
 */
using System;


namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Property set identifiers, parsed once at type initialization and exposed as read-only static
	/// fields.
	/// </summary>
	public class PropertyDefPropertySetId
	{
		//Property set ids
		public static readonly Guid MicrosoftUserDefined = new Guid("D5CDD505-2E9C-101B-9397-08002B2CF9AE");
		public static readonly Guid MicrosoftSummaryInformation = new Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9");
		public static readonly Guid MicrosoftDocumentSummaryInformation = new Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE");
		public static readonly Guid AutodeskInventorDesignTracking = new Guid("32853F0F-3444-11D1-9E93-0060B03C1CA6");
	}

	public class PropertyDefinition
	{
		private long m_ID;
		/// <summary>
		/// Nullable, so a definition need not belong to an entity class; EntityClasses.GetName
		/// turns a null id into a null name.
		/// </summary>
		private long? m_entityClassID;
		private PropertyDefSource m_source;
		private string m_propertyIdentifier;
		private string m_propertySetID;
		private string m_displayName;
		private string m_systemName;
		private string m_dataType;
		private bool m_active;
		private string m_moniker;
		private object m_defaultValue;
		private object[] m_valueList;
		private int m_usageCount;
		
		/// <summary>
		/// Shorter form that chains to the full constructor with a null moniker and a usage count
		/// of 0.
		/// </summary>
		public PropertyDefinition(long id, long? entityclassid, PropertyDefSource source, string propertyIdentifier, string propertySetID, string displayName, string systemName, string dataType, bool active, object defaultValue, object[] valueList)
			: this(id, entityclassid, source, propertyIdentifier, propertySetID, displayName, systemName, dataType, active, defaultValue, valueList,null,0)
		{
		}

        public PropertyDefinition(long id, long? entityclassid, PropertyDefSource source, string propertyIdentifier, string propertySetID, string displayName, string systemName, string dataType, bool active, object defaultValue, object[] valueList, string moniker, int usageCount)
		{
			m_ID = id;
			m_entityClassID = entityclassid;
			m_source = source;
			m_propertyIdentifier = propertyIdentifier;
			m_propertySetID = propertySetID;
			m_displayName = displayName;
			m_systemName = systemName;
			m_dataType = dataType;
			m_active = active;
			m_defaultValue = defaultValue;
			m_valueList = valueList;
			m_moniker = moniker;
			m_usageCount = usageCount;
		}

		public long Id {get { return m_ID; }}

		public long? EntityClassId {  get { return m_entityClassID; } }

		public PropertyDefSource Source { get { return m_source; } }
		
		public string PropertyIdentifier {  get { return m_propertyIdentifier; } }
		
		public string PropertySetId {  get { return m_propertySetID; } }

		public string DisplayName { get { return m_displayName; } }
		
		public string SystemName {  get { return m_systemName; } }

		public string DataType {  get { return m_dataType; } }

		public bool Active {get { return m_active; } }

		public string Moniker {get { return m_moniker; } }

		public object DefaultValue { get { return m_defaultValue; } }

		/// <summary>
		/// Returns the stored array, so element changes made by one caller are visible to every
		/// holder of this definition.
		/// </summary>
		public object[] ValueList { get { return m_valueList;} }

		/// <summary>
		/// Reports whatever count the constructor received; nothing here updates it.
		/// </summary>
		public int UsageCount { get { return m_usageCount; } }
	}
}
