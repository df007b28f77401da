/*
 * Defines the serializable web form of a group, copied field by field from the core Group and
 * written by the XML serializer as attributes on a Group element. ToArray turns an ArrayList of
 * core groups into an array, returning null for a null or empty list.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;
using Connectivity.Web.Services;
using Connectivity.Core.Objects;

namespace Connectivity.Web.Services.Objects
{
	#region Group
	[XmlTypeAttribute("Group")]
	public class Group
	{
		/// <summary>
		/// The parameterless constructor is needed by the XML serializer to rebuild a Group from a
		/// SOAP message.
		/// </summary>
		public Group()
		{
		}

		public Group(Connectivity.Core.Objects.Group	group)
		{
			// A null core group is refused with XmlSerializeException rather than yielding an
			// empty web object.
			if(group==null)
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.Group));

			m_id			= group.Id;
			m_name			= group.Name;
			m_emailDL		= group.EmailDL;
			m_createUser	= group.CreateUserId;
			m_createDate	= group.CreateDate;
			m_isActive		= group.IsActive;
			// Any non-null SystemName, even an empty string, marks the group as a system group.
			m_isSystem		= (group.SystemName == null) ? false : true;
		}

		public static Group[] ToArray(ArrayList groups)
		{
			if(groups == null || groups.Count == 0)
				return null;

			Group[] webGroups = new Group[groups.Count];
			for(int i=0; i<groups.Count; i++)
				webGroups[i] = new Group((Connectivity.Core.Objects.Group)groups[i]);

			return webGroups;
		}

		#region Public Data Members
		[XmlAttribute(AttributeName="Id")]
		public long				m_id;
		[XmlAttribute(AttributeName="CreateUserId")]
		public long				m_createUser;
		[XmlAttribute(AttributeName="CreateDate")]
		public DateTime			m_createDate;
		[XmlAttribute(AttributeName="IsActive")]	
		public bool				m_isActive;
		[XmlAttribute(AttributeName="IsSys")]	
		public bool				m_isSystem;
		/// <summary>
		/// Defaults to an empty string, so a Group made with the parameterless constructor writes
		/// Name as an empty attribute rather than leaving it out.
		/// </summary>
		[XmlAttribute(AttributeName="Name")]
		public string			m_name	= "";
		[XmlAttribute(AttributeName="EmailDL")]
		public string			m_emailDL	= "";
		#endregion Public Data Members
	}
	#endregion Group

}
