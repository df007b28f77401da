/*
 * Carries property definitions between server-side objects and a serializable form with short XML
 * names. Set copies every field from a server-side definition. SetArray and the ArrayList and
 * server-side-array overloads of ToArray convert into this form, while the overload taking this
 * form's array builds server-side definitions back. The overloads differ on empty and null input,
 * so a caller switching between them should check which one returns null.
 */
using System;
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
	[System.Xml.Serialization.XmlType("PropDef")]
	public class PropertyDefinition
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="Id")]
		public long m_ID;

		// PropDef.PropertySetId
		[System.Xml.Serialization.XmlAttribute(AttributeName="SetId")]
		public string m_propertySetID = String.Empty;

		[System.Xml.Serialization.XmlAttribute(AttributeName="PropId")]
		public string m_propertyIdentifier = String.Empty;

		[System.Xml.Serialization.XmlAttribute(AttributeName="Typ")]
		public string m_dataType = String.Empty;

		[System.Xml.Serialization.XmlAttribute(AttributeName="DispName")]
		public string m_displayName = String.Empty;

		[System.Xml.Serialization.XmlAttribute(AttributeName="SysName")]
		public string m_systemName = String.Empty;

		[System.Xml.Serialization.XmlAttribute(AttributeName="IsAct")]
		public bool m_active = true;

		[System.Xml.Serialization.XmlElement(ElementName="DfltVal")]
		public object m_defaultValue;

		[System.Xml.Serialization.XmlArray(ElementName="ValArray")]
		[System.Xml.Serialization.XmlArrayItem(ElementName="Val")]
		public object[] m_valueList;
		
		[System.Xml.Serialization.XmlAttribute(AttributeName="Moniker")]
		public string m_moniker = String.Empty;
		
		[System.Xml.Serialization.XmlAttribute(AttributeName="UsageCount")]
		public int m_usageCount;
		
		/// <summary>
		/// The value is stored as this namespace's PropertyDefSource. Set and the reverse ToArray
		/// cast between it and the server-side enum by numeric value, so both enums must keep
		/// matching numbers.
		/// </summary>
		[System.Xml.Serialization.XmlAttribute(AttributeName="Src")]
		public PropertyDefSource	m_source = PropertyDefSource.System;
		
		public PropertyDefinition()
		{
		}

		public PropertyDefinition(Connectivity.Core.Objects.PropertyDefinition srvSidePropDef)
		{
			Set(srvSidePropDef);
		}

		/// <summary>
		/// Null input throws XmlSerializeException. The array that the ValueList property returns,
		/// and the DefaultValue object, are stored as they are; neither is cloned here.
		/// </summary>
		public void Set(Connectivity.Core.Objects.PropertyDefinition srvSidePropDef)
		{
			if ((srvSidePropDef == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.PropertyDefinition));

			m_ID = srvSidePropDef.Id;
			m_propertyIdentifier = srvSidePropDef.PropertyIdentifier;
			m_propertySetID = srvSidePropDef.PropertySetId;
			m_displayName = srvSidePropDef.DisplayName;
			m_systemName = srvSidePropDef.SystemName;
			m_dataType = srvSidePropDef.DataType;
			m_active = srvSidePropDef.Active;
			m_defaultValue = srvSidePropDef.DefaultValue;
			m_valueList	= srvSidePropDef.ValueList;
			m_source				= (PropertyDefSource)srvSidePropDef.Source;
			m_moniker = srvSidePropDef.Moniker;
			m_usageCount = srvSidePropDef.UsageCount;
		}

		/// <summary>
		/// Unlike the other converters here, a null item does not throw. It becomes a default
		/// PropertyDefinition with empty strings, active set to true and source System, so the
		/// result holds no nulls. Empty input leaves the out array null.
		/// </summary>
		static public void SetArray(out PropertyDefinition[] propDefArr, ArrayList propDefArrList)
		{
			propDefArr = null;

			Connectivity.Core.Objects.PropertyDefinition[] sdPropDefArr = 
				(Connectivity.Core.Objects.PropertyDefinition[])propDefArrList.ToArray(typeof(Connectivity.Core.Objects.PropertyDefinition));

			if (sdPropDefArr.Length > 0)
			{
				propDefArr = new PropertyDefinition[sdPropDefArr.Length];
				for (int counter = 0; counter < sdPropDefArr.Length; counter++)
				{
					if (sdPropDefArr[counter] != null)
					{
						propDefArr[counter] = new PropertyDefinition(sdPropDefArr[counter]);
					}
					else
					{
						propDefArr[counter] = new PropertyDefinition();
					}
				}
			}
		}

		/// <summary>
		/// Null or empty input returns null. A null item throws XmlSerializeException.
		/// </summary>
		static public PropertyDefinition[] ToArray(ArrayList propertyDefs)
		{
			if (propertyDefs == null ||
				propertyDefs.Count == 0)
			{
				return null;
			}

			PropertyDefinition[] results = new PropertyDefinition[propertyDefs.Count];

			for (int counter = 0; counter < propertyDefs.Count; counter++)
			{
				results[counter] = new PropertyDefinition((Connectivity.Core.Objects.PropertyDefinition) propertyDefs[counter]);
			}

			return results;
		}

		/// <summary>
		/// Builds server-side definitions from serialized ones. Null or empty input returns null.
		/// The second constructor argument is passed as null, and m_moniker and m_usageCount are
		/// not passed on. A null element in webobjs throws NullReferenceException.
		/// </summary>
		static public Connectivity.Core.Objects.PropertyDefinition[] ToArray(PropertyDefinition[] webobjs)
		{
			Connectivity.Core.Objects.PropertyDefinition[] ret = null;
			if (webobjs != null && webobjs.Length > 0)
			{
				int length = webobjs.Length;
				ret = new Connectivity.Core.Objects.PropertyDefinition[length];
				for (int i=0; i<length; i++)
				{
					ret[i] = new Connectivity.Core.Objects.PropertyDefinition(
						webobjs[i].m_ID,
						null,
						(Connectivity.Core.Objects.PropertyDefSource)webobjs[i].m_source,
						webobjs[i].m_propertyIdentifier,
						webobjs[i].m_propertySetID,
						webobjs[i].m_displayName,
						webobjs[i].m_systemName,
						webobjs[i].m_dataType,
						webobjs[i].m_active,
						webobjs[i].m_defaultValue,
						webobjs[i].m_valueList
						);
				}			
			}
			return ret;
		}
		
		/// <summary>
		/// The input must not be null. An empty array returns a zero-length array rather than null.
		/// </summary>
		static public PropertyDefinition[] ToArray(Connectivity.Core.Objects.PropertyDefinition[] propDefs) 
		{
			PropertyDefinition[] webobjs = new PropertyDefinition[propDefs.Length];
			for (int i=0; i<propDefs.Length; i++)
			{
				webobjs[i] = new PropertyDefinition(propDefs[i]);
			}			
			return webobjs;

		}
	}
}
