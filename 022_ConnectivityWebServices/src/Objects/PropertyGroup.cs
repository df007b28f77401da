using System.Xml.Serialization;
using System.Collections;


namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Web-Service-friendly version of Connectivity.Core.Objects.PropertyGroup
	/// </summary>
	[XmlType("PropGrp")]
	public class PropertyGroup
	{
		[XmlAttribute(AttributeName = "Id")]
		public long   m_ID;			// Property Group ID
		
		[XmlAttribute(AttributeName="DispName")]
		public string m_displayName = "";				// Display name (for use in presentation layer)
		
		[XmlAttribute(AttributeName="SysName")]
		public string m_systemName = "";				// System Name (e.g., "Size and Shape"), 1-1 w/ primary key

		[XmlAttribute(AttributeName="IsAct")]
		public bool m_active = true;						// flag
		
		[XmlArray(ElementName="PropDefArray"), XmlArrayItem(ElementName="PropDef")]
		public PropertyDefinition[] m_propertyDefinitions;  // App Prop Defs attached to this Group

		public PropertyGroup()
		{
		}

		public PropertyGroup(Connectivity.Core.Objects.PropertyGroup srvSidePropGroup)
		{
			Set(srvSidePropGroup);
		}

		#region Set -- Set a client-side property item from a server-side property item
		/// <summary>
		/// srvSidePropGroup.PropertyDefinitions must not be null. An empty one gives a zero-length
		/// m_propertyDefinitions, not null.
		/// </summary>
		public void Set(Connectivity.Core.Objects.PropertyGroup srvSidePropGroup)
		{
			if (srvSidePropGroup == null)
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.PropertyGroup));

			m_ID = srvSidePropGroup.Id;
			m_displayName = srvSidePropGroup.DisplayName;
			m_systemName = srvSidePropGroup.SystemName;
            m_active = srvSidePropGroup.Active;

			// Loop though the various PropertyDefinitions and copy them to the array
            m_propertyDefinitions = new PropertyDefinition[srvSidePropGroup.PropertyDefinitions.Length];
            for (int i = 0; i < srvSidePropGroup.PropertyDefinitions.Length; i++)
                m_propertyDefinitions[i] = new PropertyDefinition(srvSidePropGroup.PropertyDefinitions[i]);
		}
		#endregion

		#region SetArray -- Set an array of client-side pl items based on a list of server-side items
		/// <summary>
		/// The output is reset to a zero-length array, so an empty list gives an empty array,
		/// unlike PropertyInstance.SetArray, which gives null. The list itself must not be null.
		/// </summary>
		public static void SetArray( out PropertyGroup[] propGroupArr, System.Collections.ArrayList propGroupArrList)
		{
			// Make sure the output array is empty
			propGroupArr = null;

            propGroupArr = new PropertyGroup[0];

            Connectivity.Core.Objects.PropertyGroup[] propGrpCollection = (Connectivity.Core.Objects.PropertyGroup[])propGroupArrList.ToArray(typeof(Connectivity.Core.Objects.PropertyGroup));
				
			// For every item in the SERVER-SIDE array, generate an equivelent CLIENT-SIDE item
			if (propGrpCollection.Length > 0)
			{
				// make enough client-side space for the new server-based information
				propGroupArr = new PropertyGroup[propGrpCollection.Length];

				// copy the elements from one to the other
				for (int i = 0; i < propGrpCollection.Length; i++)
					propGroupArr[i] = new PropertyGroup(propGrpCollection[i]);
			}
		}
		#endregion
		
		/// <summary>
		/// The list must not be null and must hold only core PropertyGroup objects. An empty list
		/// gives an empty array.
		/// </summary>
		public static PropertyGroup[] ToArray(System.Collections.ArrayList propertyGroups)
		{
			PropertyGroup[] webPropertyGroups = new PropertyGroup[propertyGroups.Count];

			for ( int i = 0; i < propertyGroups.Count; i++)
				webPropertyGroups[i] = new PropertyGroup((Connectivity.Core.Objects.PropertyGroup)propertyGroups[i]);

			return webPropertyGroups;
		}

		/// <summary>
		/// Converts back to core groups. A null or empty input gives null, and each element must be
		/// non-null because its fields are read directly.
		/// </summary>
		public static Connectivity.Core.Objects.PropertyGroup[] ToArray(PropertyGroup[] webobjs)
		{
			Connectivity.Core.Objects.PropertyGroup[] grps = null;

			if (webobjs != null && webobjs.Length > 0)
			{
				// Get the list count
				int cnt = webobjs.Length;

				// Insert the property definitions into the collection object
				grps = new Connectivity.Core.Objects.PropertyGroup[cnt];

				// Now, loop through the Property Groups and insert them into the
				// collection
				for ( int i = 0; i < cnt; i++)
					grps[i] = new Connectivity.Core.Objects.PropertyGroup(webobjs[i].m_ID, webobjs[i].m_displayName, webobjs[i].m_systemName, webobjs[i].m_active, PropertyDefinition.ToArray(webobjs[i].m_propertyDefinitions));
			}
			return grps;
		}
				
		/// <summary>
		/// The input must not be null. An empty input gives an empty array.
		/// </summary>
		public static PropertyGroup[] ToArray(Connectivity.Core.Objects.PropertyGroup[] propGrps)
		{
			PropertyGroup[] srvSidePropGrps = new PropertyGroup[propGrps.Length];

			for ( int i = 0; i < propGrps.Length; i++)
				srvSidePropGrps[i] = new PropertyGroup(propGrps[i]);

			return srvSidePropGrps;
		}
	}
}
