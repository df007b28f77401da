/*
 * Copies a server-side user's identity, contact and audit fields into an object whose fields are
 * all written as XML attributes. ToArray converts a whole list of users at once.
 */
using System;
using Connectivity.Core;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using System.Collections;
using Connectivity.Core.Util;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services.Objects
{
	[System.Xml.Serialization.XmlType("User")]
	public class User
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName = "Id")]
		public long m_id;

		[System.Xml.Serialization.XmlAttribute(AttributeName = "Name")]
		public string m_name = "";

		[System.Xml.Serialization.XmlAttribute(AttributeName = "FirstName")]
		public string m_firstName = "";

		[System.Xml.Serialization.XmlAttribute(AttributeName = "LastName")]
		public string m_lastName = "";

		[System.Xml.Serialization.XmlAttribute(AttributeName = "Email")]
		public string m_email = "";

		[System.Xml.Serialization.XmlAttribute(AttributeName = "CreateUserId")]
		public long m_createUser;

		[System.Xml.Serialization.XmlAttribute(AttributeName = "CreateDate")]
		public DateTime m_createDate;

		[System.Xml.Serialization.XmlAttribute(AttributeName = "IsActive")]
		public bool m_isActive;

		[System.Xml.Serialization.XmlAttribute(AttributeName = "IsSys")]
		public bool m_isSystem;


		public User()
		{
		}

		public User(Connectivity.Core.Objects.User user)
		{
			if ((user == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.User));

			m_id = user.Id;
			m_name = user.Name;
			m_firstName = user.FirstName;
			m_lastName = user.LastName;
			m_email = user.Email;
			m_createUser = user.CreateUserId;
			m_createDate = user.CreateDate;
			m_isActive = user.IsActive;
			// Only the presence of a system name is kept. Any non-null SystemName, even an empty
			// one, marks the user as a system user.
			m_isSystem = (user.SystemName != null);
		}

		static public User[] ToArray(ArrayList users)
		{
			// Null or empty input returns null. A null item throws XmlSerializeException.
			if (users == null ||
				users.Count == 0)
			{
				return null;
			}

			User[] results = new User[users.Count];

			for (int counter = 0; counter < users.Count; counter++)
			{
				results[counter] = new User((Connectivity.Core.Objects.User)users[counter]);
			}

			return results;
		}
	}
}
