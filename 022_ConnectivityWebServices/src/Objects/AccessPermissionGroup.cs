/*
 * Serializable named group of permissions, copied from a core AccessPermissionGroup along with its
 * permission list.
 */
using System.Xml.Serialization;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("AccessPermisGrp")]
	public class AccessPermissionGroup
	{
		#region Constructors

		public AccessPermissionGroup()
		{}

		public AccessPermissionGroup(Core.Objects.AccessPermissionGroup srvSideObj)
		{
			m_id = srvSideObj.Id;
			m_name = srvSideObj.Name;
			m_desc = srvSideObj.Description;

			// An absent or empty core permission list is stored as null, never as an empty array;
			// otherwise each entry is cast to a core AccessPermission and wrapped one to one.
			if (srvSideObj.Permissions == null || srvSideObj.Permissions.Count == 0)
				m_permissions = null;
			else
			{
				m_permissions = new AccessPermission[srvSideObj.Permissions.Count];
				for (int i = 0; i < srvSideObj.Permissions.Count; i ++)
					m_permissions[i] = new AccessPermission((Core.Objects.AccessPermission)srvSideObj.Permissions[i]);
			}
		}

		#endregion
		#region XML serialized member variables

		[XmlAttribute(AttributeName="Id")]
		public long m_id;

		[XmlAttribute(AttributeName="Name")]
		public string m_name;

		[XmlAttribute(AttributeName="Descr")]
		public string m_desc;

		/// <summary>
		/// Serialized like ACE permissions: a PermisArray element holding one Permis element per
		/// entry.
		/// </summary>
		[XmlArray(ElementName="PermisArray")]
		[XmlArrayItem(ElementName="Permis")]
		public AccessPermission[] m_permissions;

		#endregion
	}
}
