/*
 * Serializable permission flag, an id with a boolean value, plus helpers mapping arrays of it to
 * and from core AccessPermission objects.
 */
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("AccessPermis")]
	public class AccessPermission
	{
		#region Constructors

		public AccessPermission()
		{}

		public AccessPermission(Core.Objects.AccessPermission srvSidePermis)
		{
			m_id = srvSidePermis.Id;
			m_value = srvSidePermis.Value;
		}

		#endregion
		#region Static helper functions

		/// <summary>
		/// Produces an ArrayList of core permissions rather than an array, which is what the core
		/// ACE constructor receives in ACE.ToSrvSideArray; null or empty input gives null.
		/// </summary>
		public static ArrayList ToSrvSideArray(AccessPermission[] permissions)
		{
			if (permissions == null || permissions.Length == 0)
				return null;

			ArrayList retVal = new ArrayList();

			foreach (AccessPermission permis in permissions)
				retVal.Add(new Core.Objects.AccessPermission(permis.m_id, permis.m_value));
			return retVal;
		}

		public static AccessPermission[] ToClientSideArray(ArrayList list)
		{
			if (list == null || list.Count == 0)
				return null;

			AccessPermission[] arrAccessPermissions = new AccessPermission[list.Count];

			for (int i = 0; i < list.Count; i++)
				arrAccessPermissions[i] = new AccessPermission((Core.Objects.AccessPermission)list[i]);

			return arrAccessPermissions;
		}

		#endregion
		#region XML serialized member variables

		/// <summary>
		/// Serialized as short attributes, so a permission inside an ACE becomes a Permis element
		/// carrying attributes such as Id 3 and Val true.
		/// </summary>
		[XmlAttribute(AttributeName="Id")]
		public long m_id;

		[XmlAttribute(AttributeName="Val")]
		public bool m_value;

		#endregion
	}
}
