/*
 * Serializable product name, version and display name, copied from core Util.Product objects one
 * by one or from an ArrayList via ToArray.
 */
using System.Collections;
using System.Xml.Serialization;
using Connectivity.Core.Exceptions;

namespace Connectivity.Web.Services.Objects
{
	using Core = Connectivity.Core;
	[XmlType("Product")]
	public class Product
	{
		#region Constructors

		public Product()
		{}

		/// <summary>
		/// A null product throws XmlSerializeException instead of producing an empty entry, so one
		/// null item in a list aborts ToArray.
		/// </summary>
		public Product(Core.Util.Product product)
		{
			if (product == null)
				throw new XmlSerializeException(typeof(Core.Util.Product));

			m_ProductName = product.ProductName;
			m_ProductVersion = product.Version;
			m_DisplayName = product.DisplayName;
		}

		#endregion
		#region Static helper functions

		/// <summary>
		/// Returns null for a null or empty list; each element must be a core Product.
		/// </summary>
		public static Product[] ToArray(ArrayList products)
		{
			if ((products == null) || (products.Count == 0))
				return null;

			Product[] arrProducts = new Product[products.Count];

			for (int i = 0; i < products.Count; i++)
				arrProducts[i] = new Product((Core.Util.Product)products[i]);

			return arrProducts;
		}

		#endregion
		#region XML serialized member variables

		/// <summary>
		/// Serialized as attributes named after the properties, for example ProductVersion taken
		/// from the core Version.
		/// </summary>
		[XmlAttribute]
		public string ProductName
		{
			get {return m_ProductName;}
			set {m_ProductName = value;}
		}

		[XmlAttribute]
		public string ProductVersion
		{
			get {return m_ProductVersion;}
			set {m_ProductVersion = value;}
		}

		[XmlAttribute]
		public string DisplayName
		{
			get {return m_DisplayName;}
			set {m_DisplayName = value;}
		}

		#endregion
		#region Private member variables

		private string m_ProductName;
		private string m_ProductVersion;
		private string m_DisplayName;

		#endregion
	}
}
