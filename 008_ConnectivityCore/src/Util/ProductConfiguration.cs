/*
 * Loads the products section of the configuration into a dictionary keyed by product name and
 * keeps one shared instance. As section handler, Create deserializes each product element with
 * XmlSerializer and returns itself; Instance caches the result.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Xml;
using System.Xml.Serialization;

namespace Connectivity.Core.Util
{
	/// <summary>
	/// The configuration handler for the products (connectivity.core/products): one product
	/// element per product, keyed by name.
	/// </summary>
	public class ProductConfiguration : IConfigurationSectionHandler
	{
		private static ProductConfiguration m_instance;
		private Dictionary<string, Product> m_products = new Dictionary<string, Product>();

		public Dictionary<string, Product> Products
		{
			get { return m_products; }
		}

		/// <summary>
		/// The configured products; with no section, none.
		/// </summary>
		public static ProductConfiguration Instance()
		{
			if (m_instance == null)
			{
				ProductConfiguration configuration = null;
				try
				{
					configuration = ConfigServiceUtil.GetConfiguration("connectivity.core/products") as ProductConfiguration;
				}
				catch (Exception e)
				{
					System.Diagnostics.Trace.WriteLine("Error loading Products Configuration: " + e.Message);
				}
				// A missing or failed section still caches an empty configuration, so later calls
				// never retry the load.
				m_instance = configuration != null ? configuration : new ProductConfiguration();
			}

			return m_instance;
		}

		object IConfigurationSectionHandler.Create(object parent, object configContext, XmlNode section)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(Product));
			foreach (XmlNode node in section.SelectNodes("product"))
			{
				Product product = serializer.Deserialize(new XmlNodeReader(node)) as Product;
				// Dictionary.Add throws on a repeated product name, so duplicate names fail the
				// whole section.
				m_products.Add(product.ProductName, product);
			}
			return this;
		}
	}
}
