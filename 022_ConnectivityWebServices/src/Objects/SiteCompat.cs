/*
 * Converts core compatibility data into an XML-serializable status plus the incompatible products
 * and facilities.
 */
using System.Xml;
using System.Xml.Serialization;

using Connectivity.Core.Util;

namespace Connectivity.Web.Services.Objects
{
	/// <summary>
	/// Summary description for SiteCompat.
	/// </summary>
	[XmlType("SiteCompat")]
	public class SiteCompat
	{
		public enum CompatStatus
		{
			LessThanSystem = -1,
			EqualToSystem = 0,
			GreaterThanSystem = 1
		}

        [XmlAttribute(AttributeName="Status")]
		public CompatStatus m_Status;

		[XmlArray("ProdArray"), XmlArrayItem(ElementName="Product")]
		public Product[] m_products;

		[XmlArray("FacilityArray"), XmlArrayItem(ElementName="Facility")]
		public Facility[] m_facilites;

		public SiteCompat()
		{
		}

		public SiteCompat(Connectivity.Core.Util.CompatibilityData compData)
		{
			if (compData == null)
				throw new XmlSerializeException(typeof(Connectivity.Core.Util.CompatibilityData));

			// A plain numeric cast: -1, 0 and 1 map to the named members, and any other value is
			// kept as an unnamed enum value.
			this.m_Status = (CompatStatus) compData.Status;

			// When the status is EqualToSystem, m_products and m_facilites stay null and are not
			// read from the core data.
			if (this.m_Status == CompatStatus.EqualToSystem)
				return;


			
			System.Collections.ArrayList prods = compData.IncompatibleProductsArrayList;
			this.m_products = Product.ToArray(prods);

			System.Collections.ArrayList facs = compData.IncompatibleFacilitiesArrayList;
			this.m_facilites = Facility.ToArray(facs);
		}
		
	}
}
