using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;
using Connectivity.Core.Objects;


namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Web-Service-friendly version of the Connectivity.Core.Objects.AssociationPropertyItem
	/// </summary>
	[XmlType("AssocPropItem")]
	public class AssociationPropertyItem
	{	
		/// <summary>
		/// These attribute names are the AssocPropItem wire format shared with clients.
		/// </summary>
		[XmlAttribute(AttributeName="Id")]
		public long   m_ID;						  // ID of the property item

		[XmlAttribute(AttributeName="FromId")]
		public long   m_fromId;					  // ID of entity "from" which the relationship was established

		[XmlAttribute(AttributeName="ToId")]
		public long   m_toId;					  // ID of entity "to" which the relationship was established
		
		[XmlAttribute(AttributeName="PropDefId")]
		public long   m_propertyDefinitionId;	  // ID of property definition

		/// <summary>
		/// Typed as object, so it is written with its runtime type; only serializer-known types can
		/// be sent.
		/// </summary>
		[XmlElement(ElementName="Val")]
        public object m_value;						// Value of property instance
        
        [XmlAttribute(AttributeName = "ValTyp")]
        public string m_valueType = "";			// Type of value
		
		/// <summary>
		/// Required by XmlSerializer to deserialize requests.
		/// </summary>
		public AssociationPropertyItem()
		{
		}

		public AssociationPropertyItem( Connectivity.Core.Objects.AssociationPropertyItem srvSidePropItem )
		{
			// set the attributes
			Set(srvSidePropItem);
		}
		#region Set -- Set a client-side property item from a server-side property item

		/// <summary>
		/// Takes a given server-side property item and copies it the local variables of this client-side object
		/// </summary>
		/// <param name="srvSidePropItem">Reference to the type on the server-side to copy into this object</param>
		public void Set( Connectivity.Core.Objects.AssociationPropertyItem srvSidePropItem )
		{
			// make sure the property item is NOT nothing
			if (srvSidePropItem == null)
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.AssociationPropertyItem));

			// Fields are copied one by one; a new field on the core item is not sent until it is
			// added here and in FromArray.
			m_ID = srvSidePropItem.Id;
			m_fromId = srvSidePropItem.FromId;
			m_toId = srvSidePropItem.ToId;
			m_propertyDefinitionId = srvSidePropItem.PropertyDefinitionId;
			m_value = srvSidePropItem.Value;
            m_valueType = srvSidePropItem.ValueType;
        }
		#endregion

		#region SetArray -- Set an array of client-side property items based on a list of server-side items
		/// <summary>
		/// The list must not be null and must contain only core AssociationPropertyItem objects. An
		/// empty list gives a null output.
		/// </summary>
		public static void SetArray( out AssociationPropertyItem[] propItemArr, System.Collections.ArrayList propItemArrList)
		{
			// Make sure the output array is empty
			propItemArr = null;

			Connectivity.Core.Objects.AssociationPropertyItem[] propItemCollection = (Connectivity.Core.Objects.AssociationPropertyItem[])propItemArrList.ToArray(typeof(Connectivity.Core.Objects.AssociationPropertyItem));
				
			// For every item in the SERVER-SIDE array, generate an equivelent CLIENT-SIDE item
			if (propItemCollection.Length > 0)
			{
				// make enough client-side space for the new server-based information
				propItemArr = new AssociationPropertyItem[propItemCollection.Length];

				// copy the elements from one to the other
				for (int i = 0; i < propItemCollection.Length; i++)
					propItemArr[i] = new AssociationPropertyItem(propItemCollection[i]);
			}
		}
		#endregion

		/// <summary>
		/// A null or empty list gives null; a null element throws XmlSerializeException from Set.
		/// </summary>
		public static AssociationPropertyItem[] ToArray( System.Collections.ArrayList svrObjs )
		{
			if (svrObjs == null || svrObjs.Count == 0)
				return null;

			AssociationPropertyItem[] webObjs = new AssociationPropertyItem[svrObjs.Count];

			for (int i=0; i < svrObjs.Count; i++)
				webObjs[i] = new AssociationPropertyItem((Connectivity.Core.Objects.AssociationPropertyItem) svrObjs[i]);
            
			return webObjs;
		}

		/// <summary>
		/// itemArray and its elements must not be null. An empty array gives an empty core array.
		/// </summary>
		public static Connectivity.Core.Objects.AssociationPropertyItem[] FromArray(AssociationPropertyItem[] itemArray)
		{	
			Connectivity.Core.Objects.AssociationPropertyItem[] propItems = new Connectivity.Core.Objects.AssociationPropertyItem[itemArray.Length];
			   	     	
			// Loop though and initialize each
			for ( int i = 0; i < itemArray.Length; i++)
			{
				AssociationPropertyItem webObj = itemArray[i];
				// The argument order is Id, FromId, ToId, PropertyDefinitionId, Value, ValueType.
				// The four long ids are not checked against each other, so swapping them still
				// compiles.
				propItems[i] = new Connectivity.Core.Objects.AssociationPropertyItem(webObj.m_ID, webObj.m_fromId, 
					                                              webObj.m_toId, webObj.m_propertyDefinitionId,
					                                              webObj.m_value, webObj.m_valueType);
			}	     	

			return propItems;
		}

		/// <summary>
		/// An empty input gives an empty array rather than null, unlike the ArrayList overload.
		/// </summary>
		public static AssociationPropertyItem[] ToArray(Connectivity.Core.Objects.AssociationPropertyItem[] propDefs)
		{
			AssociationPropertyItem[] propItems = new AssociationPropertyItem[propDefs.Length];

			for ( int i = 0; i < propDefs.Length; i++)
				propItems[i] = new AssociationPropertyItem(propDefs[i]);

			return propItems;

		}
	}
}
