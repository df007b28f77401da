/*
 * Defines XML-serializable wire types for the web services. GroupInfo copies a core GroupInfo's
 * group, roles, vaults, users and groups into wrapper objects and arrays, and the enums give short
 * XML type names to source, restriction and mapping codes.
 */
using System.Collections;
using System.Xml.Serialization;

using Connectivity.Core.Exceptions;
using CoreObjects = Connectivity.Core.Objects;

namespace Connectivity.Web.Services.Objects
{
	#region Workflow Objects

		#region GroupInfo

			[XmlType("GroupInfo")]
			public class GroupInfo
			{
				/// <summary>
				/// XmlSerializer needs a public parameterless constructor to rebuild the object
				/// when deserializing.
				/// </summary>
				public GroupInfo() : base()
				{
					//nothing
				}

				/// <summary>
				/// A null argument throws XmlSerializeException; each member list goes through its
				/// wrapper type's ToArray.
				/// </summary>
				public GroupInfo(CoreObjects.GroupInfo groupInfo)
				{
					if (groupInfo == null)
						throw new XmlSerializeException(typeof(CoreObjects.GroupInfo));

					this.m_group = new Group(groupInfo.Group);

					this.m_roles = Role.ToArray(groupInfo.Roles);
					this.m_vaults = KnowledgeVault.ToArray(groupInfo.Vaults);
					this.m_users = User.ToArray(groupInfo.Users);
					this.m_groups = Group.ToArray(groupInfo.Groups);
				}

				public static GroupInfo[] ToArray(ArrayList groupInfos)
				{
					// A null or empty list yields null, not an empty array.
					if ((groupInfos == null) || (groupInfos.Count == 0))
						return null;

					GroupInfo[] array = new GroupInfo[groupInfos.Count];

					for (int i = 0; i < groupInfos.Count; i++)
					{
						// Every element must be a core GroupInfo, or the cast throws
						// InvalidCastException.
						array[i] = new GroupInfo((CoreObjects.GroupInfo) groupInfos[i]);
					}

					return array;
				}

				#region Properties

					[XmlElement(ElementName = "Group")]
					public Group m_group;

					[XmlElement(ElementName = "Roles")]
					public Role[] m_roles;

					[XmlElement(ElementName = "Vaults")]
					public KnowledgeVault[] m_vaults;

					[XmlElement(ElementName = "Users")]
					public User[] m_users;

					[XmlElement(ElementName = "Groups")]
					public Group[] m_groups;

				#endregion
			}

		#endregion
		
	#endregion

	#region Property Objects

		#region PropertyDefinitionSourceTypes

			[XmlType("PropDefSrc")]
			public enum PropertyDefSource : long
			{
				System = 1L,
				Derived = 2L,
				Custom = 3L,
				Group = 4L
			} 

		#endregion
	
	#endregion
	#region SecurityRestrictionCodes

			[XmlType("SecRestricCode")]
			public enum SecurityRestrictionCodes : int
			{
				LessRestrctiveParent = 4000,
				BadEntityId = 4001,
				UnsupportedEntityClass = 4002
			}

		#endregion

		#region SupportedMapping
 
			/// <summary>
			/// As flags, the values combine: 3 means both ItemToCAD and CADToItem.
			/// </summary>
			[System.Flags, XmlType("SupportedMap")]
			public enum SupportedMapping : int
			{
				ItemToCAD = 1,
				CADToItem = 2
			} 

		#endregion
}
