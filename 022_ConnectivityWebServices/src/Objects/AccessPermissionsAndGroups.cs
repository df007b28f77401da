/*
 * Serializable bundle of the permission definitions and permission groups the core object
 * supplies, converted one element at a time into the client types.
 */
using System.Xml.Serialization;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("AccessPermisAndGrp")]
	public class AccessPermissionsAndGroups
	{
		#region Constructors

		public AccessPermissionsAndGroups()
		{}

		public AccessPermissionsAndGroups(Core.Objects.AccessPermissionsAndGroups srvSideObj)
		{
			// Each list is handled separately: null or empty becomes null, otherwise elements are
			// cast to their core types and wrapped in order; a wrong element type throws
			// InvalidCastException.
			if (srvSideObj.Definitions == null || srvSideObj.Definitions.Count == 0)
				m_defs = null;
			else 
			{
				m_defs = new AccessPermissionDefinition[srvSideObj.Definitions.Count];
				for (int i = 0; i < srvSideObj.Definitions.Count; i ++)
					m_defs[i] = new AccessPermissionDefinition((Core.Objects.AccessPermisionDefinition)srvSideObj.Definitions[i]);
			}

			if (srvSideObj.Groups == null || srvSideObj.Groups.Count == 0)
				m_groups = null;
			else 
			{
				m_groups = new AccessPermissionGroup[srvSideObj.Groups.Count];
				for (int i = 0; i < srvSideObj.Groups.Count; i ++)
					m_groups[i] = new AccessPermissionGroup((Core.Objects.AccessPermissionGroup)srvSideObj.Groups[i]);
			}
		}

		#endregion
		#region XML serialized member variables

		[XmlArray(ElementName="DefArray")]
		[XmlArrayItem(ElementName="Def")]
		public AccessPermissionDefinition[] m_defs;

		/// <summary>
		/// Groups go out inside GrpArray, with each group element named Desc.
		/// </summary>
		[XmlArray(ElementName="GrpArray")]
		[XmlArrayItem(ElementName="Desc")]
		public AccessPermissionGroup[] m_groups;

		#endregion
	}
}
