using System;
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Core.Objects
{
	[Serializable]
	public class GroupInfo
	{

		private Group m_group;
		/// <summary>
		/// Every list is null unless given to the constructor or set through its property.
		/// </summary>
		private ArrayList m_roles; 
		private ArrayList m_vaults;
		private ArrayList m_users;
		private ArrayList m_groups;

		public GroupInfo()
		{
		}

		public GroupInfo(Group group)
		{
			m_group = group;
		}

		/// <summary>
		/// The lists are stored as passed, not copied, so later changes by the caller show here.
		/// </summary>
		public GroupInfo(Group group, ArrayList roles, ArrayList vaults, ArrayList users, ArrayList groups)
		{
			m_group = group;
			m_roles = roles;
			m_vaults = vaults;
			m_users = users;
			m_groups = groups;
		}

		/// <summary>
		/// Gets the Group object which contains the id/name/options for those attributes
		/// pertaining to a given group
		/// </summary>
		public Group Group
		{
			get { return m_group; }
		}

		/// <summary>
		/// Gets the roles associated with this group
		/// </summary>
		public ArrayList Roles
		{
			set { m_roles = value; }
			get { return m_roles; }
		}
		/// <summary>
		/// Gets the vaults associated with this group
		/// </summary>
		public ArrayList Vaults
		{
			set { m_vaults = value; }
			get { return m_vaults; }
		}
		/// <summary>
		/// Gets the users added directly to this group
		/// </summary>
		public ArrayList Users
		{
			set { m_users = value; }
			get { return m_users; }
		}
		/// <summary>
		/// Gets the groups added directly to this group
		/// </summary>
		public ArrayList Groups
		{
			set { m_groups = value; }
			get { return m_groups; }
		}

	} // class GroupInfo
} // namespace
