/*
 * Publishes the server's name and its supported and system products and facilities as SOAP web
 * methods. Every method builds a fresh core InformationService, asks it for the data, and turns
 * the returned ArrayList into a serializable array through Product.ToArray or Facility.ToArray, so
 * no state is carried between calls. No SOAP security header is declared on this class, and
 * exceptions from the core service are not wrapped here.
 */
using System.Collections;
using System.ComponentModel;
using System.Web.Services;
using Connectivity.Core;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using Connectivity.Web.Services.Objects;


namespace Connectivity.Web.Services
{
	using Core = Connectivity.Core;
	/// <summary>
	/// The Information Web Service returns the server name and the products and facilities
	/// supported by the server.
	/// </summary>
	[WebService(Namespace="http://AutodeskDM/Services/InformationService")]
	public class InformationService : System.Web.Services.WebService
	{
		#region Web service declarations

		protected const string m_ServiceName = "InformationService";

		/// <summary>
		/// Unique identifier for this service and its sole purpose is to name the space
		/// by which its methods are entered (namespace)
		/// </summary>
		public const string UriUID = "http://AutodeskDM/Services/InformationService";

		/// <summary>
		/// Container released in Dispose; InitializeComponent leaves it unassigned, so Dispose
		/// skips it while it is null.
		/// </summary>
		private IContainer components;

		public InformationService()
		{InitializeComponent();}

		private void InitializeComponent()
		{}

		#endregion
		#region Web service functions

		[WebMethod]
		public string GetServerName()
		{
			Core.Services.InformationService infoSrv = new Connectivity.Core.Services.InformationService();
			return infoSrv.GetServerName();
		}

		[WebMethod]
		public Product[] GetSupportedProducts()
		{
			Core.Services.InformationService infoSrv = new Connectivity.Core.Services.InformationService();
			ArrayList products = infoSrv.GetSupportedProducts();
			// Product.ToArray returns null rather than an empty array when the core list is null
			// or empty, so clients must expect a missing result.
			return Product.ToArray(products);
		}

		[WebMethod]
		public Facility[] GetSupportedFacilities()
		{
			Core.Services.InformationService infoSrv = new Connectivity.Core.Services.InformationService();
			ArrayList facilities = infoSrv.GetSupportedFacilities();
			return Facility.ToArray(facilities);
		}

		[WebMethod]
		public Product[] GetSystemProducts()
		{
			Core.Services.InformationService infoSrv = new Core.Services.InformationService();
			ArrayList products = infoSrv.GetSystemProducts();
			return Product.ToArray(products);
		}

		[WebMethod]
		public Facility[] GetSystemFacilities()
		{
			Core.Services.InformationService infoSrv = new Core.Services.InformationService();
			ArrayList facilities = infoSrv.GetSystemFacilities();
			return Facility.ToArray(facilities);
		}

		#endregion
		#region Component Designer generated code
		/// <summary>
		/// Disposes the component container only when called with disposing true and the container
		/// exists, then lets the base web service clean up.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}
		#endregion
	}
}
