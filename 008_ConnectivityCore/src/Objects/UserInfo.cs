/*
 * Bundles a user with role, vault and license lists, and provides helpers that turn arrays of
 * those objects into comma-separated id strings.
 */
using System;
using System.Collections;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Because the type is marked Serializable, the User and the list contents must also be
	/// serializable for binary serialization to succeed.
	/// </summary>
	[Serializable]
	public class UserInfo
	{
		private User m_user;
		private ArrayList m_roles;
		private ArrayList m_vaults;
		private ArrayList m_licenses;

		/// <summary>
		/// Leaves the user and all three lists null; the one-argument constructor leaves only the
		/// lists null.
		/// </summary>
		public UserInfo()
		{
		}
		
		public UserInfo(User user)
		{
			m_user = user;
		}

		public UserInfo(User user, ArrayList roles, ArrayList vaults, ArrayList licenses)
		{
			m_user = user;
			m_roles = roles;
			m_vaults = vaults;
			m_licenses = licenses;
		}

		public User User {get {return m_user;} }

		public ArrayList Roles
		{
			get
			{
				return m_roles;
			}
			set
			{
				m_roles = value;
			}
		}

		public ArrayList Vaults
		{
			get
			{
				return m_vaults;
			}
			set
			{
				m_vaults = value;
			}
		}

		public ArrayList Licenses
		{
			get
			{
				return m_licenses;
			}
			set
			{
				m_licenses = value;
			}
		}

		/// <summary>
		/// Joins ids with commas and no spaces, so ids 3, 7 and 12 give "3,7,12". A null or empty
		/// array gives "", and a null element throws NullReferenceException.
		/// </summary>
		public static string GetRoleIdString(Role[] roles)
		{
			string roleIdString = "";

			if (roles != null && roles.Length > 0)
			{
				for (int i = 0; i < roles.Length; i++)
				{
					// The empty string marks the first element, so no leading comma is written.
					if (roleIdString == "")
					{
						roleIdString = roles[i].Id.ToString();
					}
					else
					{
						roleIdString = roleIdString + "," + roles[i].Id;
					}
				}
			}
			return roleIdString;
		}

		/// <summary>
		/// Applies the same joining rule to license ids, so one license with id 5 gives "5".
		/// </summary>
		public static string GetLicenseIdString(License[] licenses)
		{
			string licenseIdString = "";
			if (licenses != null && licenses.Length > 0)
			{
				for (int i = 0; i < licenses.Length; i++)
				{
					if (licenseIdString == "")
					{
						licenseIdString = licenses[i].Id.ToString();
					}
					else
					{
						licenseIdString = licenseIdString + "," + licenses[i].Id;
					}
				}
			}
			return licenseIdString;
		}

		/// <summary>
		/// Applies the same joining rule to vault ids.
		/// </summary>
		public static string GetVaultIdString(KnowledgeVault[] vaults)
		{
			string vaultIdString = "";
			if (vaults != null && vaults.Length > 0)
			{
				for (int i = 0; i < vaults.Length; i++)
				{
					if (vaultIdString == "")
					{
						vaultIdString = vaults[i].Id.ToString();
					}
					else
					{
						vaultIdString = vaultIdString + "," + vaults[i].Id;
					}
				}
			}
			return vaultIdString;
		}
	}
}
