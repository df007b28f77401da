/*
 * Converts server-side property definition mappings into serializable objects; each mapping holds
 * a from id, a to id and a priority. The constructor delegates to Set, so an existing instance can
 * also be refilled. SetArray and ToArray both convert whole lists, but they differ on empty input.
 */
using System.Collections;
using Connectivity.Core;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using System.Security.Principal;
using System.Runtime.CompilerServices;
using Connectivity.Core.Util;


namespace Connectivity.Web.Services.Objects
{
	[System.Xml.Serialization.XmlType("PropDefMap")]
	public class PropertyDefMapping
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="FromPropDefId")]
		public long m_fromPropertyDefID;

		[System.Xml.Serialization.XmlAttribute(AttributeName="ToPropDefId")]
		public long m_toPropertyDefID;

		[System.Xml.Serialization.XmlAttribute(AttributeName="Priority")]
		public int	m_priority = 0;


		public PropertyDefMapping()
		{
		}

		public PropertyDefMapping(Connectivity.Core.Objects.PropertyDefMapping srvSidePropDefMapping)
		{
			Set(srvSidePropDefMapping);
		}

		/// <summary>
		/// Set overwrites all three fields, so calling it twice leaves only the second mapping's
		/// values. A null mapping throws XmlSerializeException.
		/// </summary>
		public void Set(Connectivity.Core.Objects.PropertyDefMapping srvSidePropDefMapping)
		{
			if ((srvSidePropDefMapping == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.PropertyDefMapping));

			m_fromPropertyDefID = srvSidePropDefMapping.FromPropertyDefID;
			m_toPropertyDefID = srvSidePropDefMapping.ToPropertyDefID;
			m_priority = srvSidePropDefMapping.Priority;
		}

		/// <summary>
		/// Empty input leaves the out array null. ArrayList.ToArray with a type throws
		/// InvalidCastException on any item of another type.
		/// </summary>
		static public void SetArray(out PropertyDefMapping[] propDefMapArr, ArrayList propDefMapArrList)
		{
			propDefMapArr = null;

			Connectivity.Core.Objects.PropertyDefMapping[] srvSidePropDefMapArr =
				(Connectivity.Core.Objects.PropertyDefMapping[])propDefMapArrList.ToArray(typeof(Connectivity.Core.Objects.PropertyDefMapping));

			if (srvSidePropDefMapArr.Length > 0)
			{
				propDefMapArr = new PropertyDefMapping[srvSidePropDefMapArr.Length];
				for (int counter = 0; counter < srvSidePropDefMapArr.Length; counter++)
				{
					propDefMapArr[counter] = new PropertyDefMapping(srvSidePropDefMapArr[counter]);
				}
			}

		}

		/// <summary>
		/// Unlike SetArray, an empty list gives a zero-length array, not null. A null list is not
		/// checked.
		/// </summary>
		static public PropertyDefMapping[] ToArray(ArrayList propertyDefMappings)
		{
			PropertyDefMapping[] results = new PropertyDefMapping[propertyDefMappings.Count];

			for (int counter = 0; counter < propertyDefMappings.Count; counter++)
			{
				results[counter] = new PropertyDefMapping((Connectivity.Core.Objects.PropertyDefMapping)propertyDefMappings[counter]);
			}

			return results;
		}
	}
}
