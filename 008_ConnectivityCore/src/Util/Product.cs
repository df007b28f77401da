using System;
using System.Collections.Generic;
using System.Xml.Serialization;

using Connectivity.Core.Objects;

namespace Connectivity.Core.Util
{
	/// <summary>
	/// A product the server offers (connectivity.core/products), with the installs
	/// (IServiceInstall types) it brings for each kind of database.
	/// </summary>
	[Serializable]
	[XmlRoot("product")]
	public class Product
	{
		private string m_productName = string.Empty;
		private string m_displayName = string.Empty;
		private string m_version = string.Empty;
		private List<ServiceInstallObject> m_installs = new List<ServiceInstallObject>();

		public Product()
		{
		}

		[XmlAttribute("name")]
		public string ProductName
		{
			get { return m_productName; }
			set { m_productName = value; }
		}

		[XmlAttribute("displayname")]
		public string DisplayName
		{
			get { return m_displayName; }
			set { m_displayName = value; }
		}

		[XmlAttribute("version")]
		public string Version
		{
			get { return m_version; }
			set { m_version = value; }
		}

		[XmlElement("install")]
		public List<ServiceInstallObject> Installs
		{
			get { return m_installs; }
		}

		/// <summary>
		/// The installs of this product for the given kind of database.
		/// </summary>
		public List<ServiceInstallObject> GetInstallObjects(KnowledgeDatabaseType databaseType)
		{
			List<ServiceInstallObject> installs = new List<ServiceInstallObject>();
			foreach (ServiceInstallObject install in m_installs)
			{
				if (install.DatabaseType == databaseType)
				{
					installs.Add(install);
				}
			}
			return installs;
		}

		/// <summary>
		/// Products are the same when their names are.
		/// </summary>
		public override bool Equals(object obj)
		{
			Product that = obj as Product;
			return that != null && that.ProductName == this.ProductName;
		}

		public override int GetHashCode()
		{
			return m_productName == null ? 0 : m_productName.GetHashCode();
		}
	}

	/// <summary>
	/// One install of a product: the IServiceInstall type (assembly-qualified name) and the kind of
	/// database it installs into.
	/// </summary>
	[Serializable]
	public class ServiceInstallObject
	{
		private string m_type = string.Empty;
		private KnowledgeDatabaseType m_databaseType = KnowledgeDatabaseType.Unknown;

		[XmlAttribute("type")]
		public string Type
		{
			get { return m_type; }
			set { m_type = value; }
		}

		[XmlAttribute("database")]
		public KnowledgeDatabaseType DatabaseType
		{
			get { return m_databaseType; }
			set { m_databaseType = value; }
		}

		public override bool Equals(object obj)
		{
			ServiceInstallObject that = obj as ServiceInstallObject;
			return that != null && that.Type == this.Type && that.DatabaseType == this.DatabaseType;
		}

		public override int GetHashCode()
		{
			return m_type == null ? 0 : m_type.GetHashCode();
		}
	}

	/// <summary>
	/// A service entry of connectivity.core/services.
	/// </summary>
	[XmlRoot("service")]
	public class ProductService
	{
		private string m_serviceName = string.Empty;

		[XmlAttribute("name")]
		public string ServiceName
		{
			get { return m_serviceName; }
			set { m_serviceName = value; }
		}
	}
}
