/*
 * Copies a permission's id and description into a serializable object. ToArray converts a list of
 * server-side permissions item by item, in their original order.
 */
using System.Collections;
using Connectivity.Core;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using System.Security.Principal;
using System.Runtime.CompilerServices;
using Connectivity.Core.Util;


namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// This is the same class as Connectivity.Core.Objects.permission but with a different namespace.
	/// </summary>
	/// <remarks>Thanks to this new class, this permission can be serialized by ASP.net</remarks>

	[System.Xml.Serialization.XmlType("Permis")]
	public	class		Permis
	{
		[System.Xml.Serialization.XmlAttribute(AttributeName="Id")]
		public long m_id;

		[System.Xml.Serialization.XmlAttribute(AttributeName="Descr")]
		public string m_description;

		public Permis()
		{
		}

		public Permis(Connectivity.Core.Objects.Permission permission)
		{
			// A null permission throws XmlSerializeException naming the server-side type, so a
			// single null entry in the list passed to ToArray stops the whole conversion.
			if ((permission == null))
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.Permission));
			m_id = permission.Id;
			m_description = permission.Description;
		}

		static public Permis[] ToArray(ArrayList permissions)
		{
			// Callers must not pass a null list. An empty list returns null.
			if (permissions.Count == 0)
				return null;

			Permis[] results = new Permis[permissions.Count];

			for (int counter = 0; counter < permissions.Count; counter++)
			{
				results[counter] = new Permis((Connectivity.Core.Objects.Permission)permissions[counter]);
			}

			return results;
		}
	}
}
