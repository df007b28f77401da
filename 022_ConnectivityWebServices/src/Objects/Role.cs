/*
 * Serializable role with id, name, system flag and description, built from core Role objects.
 */
using System.Collections;
using System.Xml.Serialization;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("Role")]
	public class Role
	{
		#region Constructors

		public Role()
		{}

		public Role(Core.Objects.Role role)
		{
			// A null role throws XmlSerializeException, so ToArray fails on the first null
			// element.
			if (role == null)
				throw new XmlSerializeException(typeof(Core.Objects.Role));

			m_id = role.Id;
			m_name = role.Name;
			// Only the presence of a system name matters; its text is not checked.
			m_isSystemRole = (role.SystemName != null);
			m_description = role.Description;
		}

		#endregion
		#region Static helper functions

		/// <summary>
		/// Null or empty input gives null; each element is cast to a core Role and converted.
		/// </summary>
		public static Role[] ToArray(ArrayList roles)
		{
			if ((roles == null) || (roles.Count == 0))
				return null;

			Role[] arrRoles = new Role[roles.Count];

			for (int i = 0; i < roles.Count; i++)
				arrRoles[i] = new Role((Core.Objects.Role)roles[i]);

			return arrRoles;
		}

		#endregion
		#region XML serialized member variables

		[XmlAttribute(AttributeName="Id")]
		public long m_id;

		[XmlAttribute(AttributeName="Name")]
		public string m_name;

		/// <summary>
		/// True for a system role (one with a system name); sent as IsSys.
		/// </summary>
		[XmlAttribute(AttributeName="IsSys")]
		public bool m_isSystemRole;

		[XmlAttribute(AttributeName="Descr")]
		private string m_description;

		#endregion
	}
}
