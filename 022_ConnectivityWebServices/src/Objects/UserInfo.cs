/*
 * Serializable snapshot of a user together with the user's roles, vaults and licenses, converted
 * from core UserInfo objects.
 */
using System.Collections;
using System.Xml.Serialization;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("UserInfo")]
	public class UserInfo
	{
		#region Constructors

		public UserInfo()
		{}

		/// <summary>
		/// Null input throws XmlSerializeException; the nested lists are converted by each type's
		/// ToArray, so for example an empty role list arrives as a null Roles field.
		/// </summary>
		public UserInfo(Core.Objects.UserInfo userInfo)
		{
			if (userInfo == null)
				throw new XmlSerializeException(typeof(Core.Objects.UserInfo));

			m_user = new User(userInfo.User);
			m_roles = Role.ToArray(userInfo.Roles);
			m_vaults = KnowledgeVault.ToArray(userInfo.Vaults);
			m_licenses = License.ToArray(userInfo.Licenses);
		}

		#endregion
		#region Static helper functions

		public static UserInfo[] ToArray(ArrayList userInfos)
		{
			if ((userInfos == null) || (userInfos.Count == 0))
				return null;

			UserInfo[] arrUserInfos = new UserInfo[userInfos.Count];

			for (int i = 0; i < userInfos.Count; i++)
				arrUserInfos[i] = new UserInfo((Core.Objects.UserInfo)userInfos[i]);

			return arrUserInfos;
		}

		#endregion
		#region Public member variables (XML Serialized)

		[XmlElement(ElementName="User")]
		public User m_user;

		/// <summary>
		/// XmlElement on an array emits one Roles element per role directly under UserInfo, with no
		/// wrapping list element.
		/// </summary>
		[XmlElement(ElementName="Roles")]
		public Role[] m_roles;

		[XmlElement(ElementName="Vaults")]
		public KnowledgeVault[] m_vaults;

		[XmlElement(ElementName="Licenses")]
		public License[] m_licenses;

		#endregion
	}
}
