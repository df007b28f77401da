/*
 * Serializable description of a permission, with id, name and description, built from the core
 * AccessPermisionDefinition type.
 */
using System.Collections;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("AccessPermisDef")]
	public class AccessPermissionDefinition
	{
		#region Constructors

		public AccessPermissionDefinition()
		{}

		public AccessPermissionDefinition(Core.Objects.AccessPermisionDefinition srvSidePermisDef)
		{
			m_id = srvSidePermisDef.Id;
			m_name = srvSidePermisDef.Name;
			m_desc = srvSidePermisDef.Description;
		}

		#endregion
		#region Static helper functions

		/// <summary>
		/// Converts a core list into the client array, giving null for a null or empty list; every
		/// element must be a core AccessPermisionDefinition or the cast throws.
		/// </summary>
		public static AccessPermissionDefinition[] ToClientSideArray(ArrayList srvSideArray)
		{
			if (srvSideArray == null || srvSideArray.Count == 0)
				return null;

			AccessPermissionDefinition[] arrPermisDefs = new AccessPermissionDefinition[srvSideArray.Count];

			for (int i = 0; i < srvSideArray.Count; i++)
				arrPermisDefs[i] = new AccessPermissionDefinition((Core.Objects.AccessPermisionDefinition)srvSideArray[i]);

			return arrPermisDefs;
		}

		#endregion
		#region XML serialized member variables

		/// <summary>
		/// Sent as attributes Id, Name and Descr on the element that wraps each definition.
		/// </summary>
		[XmlAttribute(AttributeName="Id")]
		public long m_id;

		[XmlAttribute(AttributeName="Name")]
		public string m_name;

		[XmlAttribute(AttributeName="Descr")]
		public string m_desc;

		#endregion
	}
}
