/*
 * Copies a core permission's id and description into an XML-serializable object, singly or from an
 * ArrayList.
 */
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for Permission.
	/// </summary>
	[XmlType("Permission")]
	public class Permission
	{
		[XmlElement(ElementName="Id")]
		public long   m_id;				  // ID of Permission

		[XmlElement(ElementName="Description")]
		public string m_description;	      // Description of Permission

		public Permission()
		{
		}

		public Permission(Connectivity.Core.Objects.Permission permission)
		{
			if (permission == null)
				throw new XmlSerializeException(typeof(Connectivity.Core.Objects.Permission));

			this.m_id = permission.Id;
			this.m_description = permission.Description;
		}

		
		/// <summary>
		/// The list must not be null. An empty list gives null, and a null entry makes the
		/// constructor throw XmlSerializeException.
		/// </summary>
		public static Permission[] ToArray(System.Collections.ArrayList permissions)
		{
			if (permissions.Count == 0)
				return null;

			Permission[] webObjs = new Permission[permissions.Count];
			for ( int i = 0; i < permissions.Count; i++)
				webObjs[i] = new Permission((Connectivity.Core.Objects.Permission)permissions[i]);
			return webObjs;
		}
	}
}
