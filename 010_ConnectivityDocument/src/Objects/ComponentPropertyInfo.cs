/*
 * Bundles three arrays about components: their identities, BOM properties and component
 * attributes. The arrays are stored by reference, not copied, so callers share them. The
 * parameterless constructor leaves all three null.
 */
using System.Data.SqlTypes;
using System.Data.SqlClient;
using Connectivity.Core.DataAccess;
using Connectivity.Document.Util;
using Connectivity.Document.Objects;

namespace Connectivity.Document.Objects
{
	public class ComponentPropertyInfo
	{
		private ComponentIdentity[] m_components;
		private BOMProperty[] m_properties;
		private BOMComponentAttribute[] m_attributes;

		public ComponentPropertyInfo()
		{
		}

		public ComponentPropertyInfo(
			ComponentIdentity[] components, 
			BOMProperty[] properties, 
			BOMComponentAttribute[] attributes )
		{
			m_components = components;
			m_properties = properties;
			m_attributes = attributes;
		}

		public ComponentIdentity[] Components { get { return m_components ;} }
		public BOMProperty[] Properties { get { return m_properties ;} }
		public BOMComponentAttribute[] Attributes{ get { return m_attributes ;} }
	}
}
