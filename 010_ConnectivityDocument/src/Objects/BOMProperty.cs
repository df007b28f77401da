/*
 * Read-only description of one BOM property: a numeric id, set and property identifiers held as
 * strings, a name, a display name and a value type. The constructor fixes all six values; there
 * are no setters.
 */
using System;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Objects;

namespace Connectivity.Document.Objects
{
	public class BOMProperty
	{
		private string m_propSetId;
		private string m_propId;
		private string m_name;
		private string m_displayName;
		private PropertyTypeEnum m_type;
		private long m_propertyId = -1;

		public BOMProperty(
			long propertyId,
			string propSetId,
			string propId,
			string name,
			string displayName,
			PropertyTypeEnum type )
		{
			m_propertyId = propertyId;
			m_propSetId = propSetId;
			m_propId = propId;
			m_name = name;
			m_displayName = displayName;
			m_type = type;
		}

		/// <summary>
		/// Members carry explicit values 0 to 3, so an integer code converts by a plain cast.
		/// Casting any other integer gives an unnamed value rather than an error.
		/// </summary>
		public enum PropertyTypeEnum
		{
			Number = 0,
				Date = 1,
				Boolean = 2,
				Text = 3
		}

		public long PropertyId { get { return m_propertyId; } }
		public string PropSetId { get { return m_propSetId;} }
		public string PropId { get { return m_propId; } }
		public string Name { get { return m_name;} }
		public string DisplayName { get { return m_displayName; } }
		public PropertyTypeEnum Type { get { return m_type; } }
	}
}
