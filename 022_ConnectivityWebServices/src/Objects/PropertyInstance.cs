using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;
using Connectivity.Core.Objects;


namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Web-Service-friendly version of the Connectivity.Core.Objects.PropertyInstance
	/// </summary>
	[XmlType("PropInst")]
	public class PropertyInstance
	{
		/// <summary>
		/// The XmlType and attribute names below are the wire format. Renaming them changes what
		/// clients must send and read.
		/// </summary>
		[XmlAttribute(AttributeName="EntityId")]
		public long   m_entityId;				  // ID of entity the property belongs to

		[XmlAttribute(AttributeName="PropDefId")]
		public long   m_propertyDefinitionId;	  // ID of property definition

		/// <summary>
		/// Because the field is typed as object, XmlSerializer tags Val with its runtime type, so a
		/// value must be of a type the serializer knows.
		/// </summary>
		[XmlElement(ElementName="Val")]
        public object m_value;						// Value of property instance
        
        [XmlAttribute(AttributeName = "ValTyp")]
		public string m_valueType = "";			// Type of value

		
		/// <summary>
		/// XmlSerializer needs a public parameterless constructor to rebuild this object from a
		/// request.
		/// </summary>
		public PropertyInstance()
		{
		}

		public PropertyInstance( Connectivity.Core.Objects.PropertyInstance srvSidePropItem )
		{
			// set the attributes
			Set(srvSidePropItem);
		}
		#region Set -- Set a client-side property item from a server-side property item

		/// <summary>
		/// Takes a given server-side property item and copies it the local variables of this client-side object
		/// </summary>
		/// <param name="srvSidePropItem">Reference to the type on the server-side to copy into this object</param>
		public void Set( Connectivity.Core.Objects.PropertyInstance srvSidePropItem )
		{
			// make sure the property item is NOT nothing
			if (srvSidePropItem == null)
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.PropertyInstance));

			m_entityId = srvSidePropItem.EntityId;
			m_propertyDefinitionId = srvSidePropItem.PropertyDefinitionId;
			m_value = srvSidePropItem.Value;
			m_valueType = srvSidePropItem.ValueType;
		}
		#endregion

		#region SetArray -- Set an array of client-side property items based on a list of server-side items
		/// <summary>
		/// The list must not be null and must hold only core PropertyInstance objects, or the cast
		/// inside ToArray throws. An empty list leaves the output null, not a zero-length array.
		/// </summary>
		public static void SetArray( out PropertyInstance[] propItemArr, System.Collections.ArrayList propItemArrList)
		{
			// Make sure the output array is empty
			propItemArr = null;

			Connectivity.Core.Objects.PropertyInstance[] propItemCollection = (Connectivity.Core.Objects.PropertyInstance[])propItemArrList.ToArray(typeof(Connectivity.Core.Objects.PropertyInstance));
				
			// For every item in the SERVER-SIDE array, generate an equivelent CLIENT-SIDE item
			if (propItemCollection.Length > 0)
			{
				// make enough client-side space for the new server-based information
				propItemArr = new PropertyInstance[propItemCollection.Length];

				// copy the elements from one to the other
				for (int i = 0; i < propItemCollection.Length; i++)
					propItemArr[i] = new PropertyInstance(propItemCollection[i]);
			}
		}
		#endregion

		/// <summary>
		/// A null or empty list gives null. A null element makes Set throw XmlSerializeException.
		/// </summary>
		public static PropertyInstance[] ToArray( System.Collections.ArrayList svrObjs )
		{
			if (svrObjs == null || svrObjs.Count == 0)
				return null;

			PropertyInstance[] webObjs = new PropertyInstance[svrObjs.Count];

			for (int i=0; i < svrObjs.Count; i++)
				webObjs[i] = new PropertyInstance((Connectivity.Core.Objects.PropertyInstance) svrObjs[i]);
            
			return webObjs;
		}

		/// <summary>
		/// The reverse of ToArray. itemArray and its elements must not be null, and an empty input
		/// gives an empty array, not null.
		/// </summary>
		public static Connectivity.Core.Objects.PropertyInstance[] FromArray(PropertyInstance[] itemArray)
		{	
			Connectivity.Core.Objects.PropertyInstance[] propItems = new Connectivity.Core.Objects.PropertyInstance[itemArray.Length];
			   	     	
			// Loop though and initialize each
			for ( int i = 0; i < itemArray.Length; i++)
			{
				PropertyInstance webObj = itemArray[i];
				propItems[i] = new Connectivity.Core.Objects.PropertyInstance(webObj.m_entityId, webObj.m_propertyDefinitionId, webObj.m_value, webObj.m_valueType);
			}	     	

			return propItems;
		}

		/// <summary>
		/// Unlike the ArrayList overload, an empty input gives a zero-length array, and a null
		/// input throws.
		/// </summary>
		public static PropertyInstance[] ToArray(Connectivity.Core.Objects.PropertyInstance[] propDefs)
		{
			PropertyInstance[] propItems = new PropertyInstance[propDefs.Length];

			for ( int i = 0; i < propDefs.Length; i++)
				propItems[i] = new PropertyInstance(propDefs[i]);

			return propItems;

		}
	}
}
