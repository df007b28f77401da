/*
 * Wire form of an access control entry, a user or group id plus its permissions, with static
 * helpers converting arrays of it to and from the core ACE objects.
 */
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("ACE")]
	public class ACE
	{
		#region Constructors

		public ACE()
		{}

		public ACE(long userGroupId, AccessPermission[] permissions)
		{
			m_userGroupId = userGroupId;
			m_permissions = permissions;
		}

		public ACE(Connectivity.Core.Objects.ACE srvSideAce)
		{
			m_userGroupId = srvSideAce.UserGroupId;
			m_permissions = AccessPermission.ToClientSideArray(srvSideAce.Permissions);
		}

		#endregion
		#region Static helper functions

		/// <summary>
		/// Returns null, not an empty array, for null or empty input; each entry's permissions go
		/// through AccessPermission.ToSrvSideArray, which likewise yields null for an entry with no
		/// permissions.
		/// </summary>
		public static Core.Objects.ACE[] ToSrvSideArray(ACE[] webACEs)
		{
			if (webACEs == null || webACEs.Length == 0)
				return null;

			Core.Objects.ACE[] srvSideArray = new Core.Objects.ACE[webACEs.Length];
			for (int i = 0; i < webACEs.Length; i++)
				srvSideArray[i] = new Core.Objects.ACE(webACEs[i].m_userGroupId, AccessPermission.ToSrvSideArray(webACEs[i].m_permissions));
			
			return srvSideArray;
		}

		/// <summary>
		/// Each list item must be a core ACE; any other element type makes the cast throw
		/// InvalidCastException.
		/// </summary>
		public static ACE[] ToClientSideArray(ArrayList list)
		{
			if (list == null || list.Count == 0)
				return null;

			ACE[] arrAccessPermissions = new ACE[list.Count];

			for (int i = 0; i < list.Count; i++)
				arrAccessPermissions[i] = new ACE((Core.Objects.ACE)list[i]);

			return arrAccessPermissions;
		}

		#endregion
		#region XML serialized member variables

		[XmlAttribute(AttributeName="UserGrpId")]
		public long m_userGroupId;

		[XmlArray(ElementName="PermisArray")]
		[XmlArrayItem(ElementName="Permis")]
		public AccessPermission[] m_permissions;

		#endregion
	}
}
