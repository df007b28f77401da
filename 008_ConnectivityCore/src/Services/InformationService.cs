using System;
using System.Web.Services;
using System.Data.SqlClient;
using System.Collections;

using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// Central server configuration and system registration provides identity and registration services.
	/// It performs such tasks as product and version awareness and registration, system registration and
	/// configuration.
	/// </summary>
	[Connectivity.Core.DataAccess.Service]
	public class InformationService : ContextBoundObject
	{
        #region SERVERMETHODS

		/// <summary>
		/// Returns the current system name.
		/// </summary>
		/// <returns>core system name as a string</returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)] 
		public string GetServerName()
		{
			// All methods here allow anonymous callers and use no database or transaction, so they
			// run before login.
			return Utilities.GetServerName();
		}

		/// <summary>
		/// Returns the products supported by this core server.
		/// </summary>
		/// <returns>arraylist of product configurations</returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous
            
            )]
		public ArrayList GetSupportedProducts()
		{
            // Copies the configured products into a new list, so callers never hold the
            // configuration's own collection.
            return new ArrayList(ProductConfiguration.Instance().Products.Values);
		}

		/// <summary>
		/// Returns the facilitites supported by this core server.
		/// </summary>
		/// <returns>arraylist of facility configurations</returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous
            
            )]
		public ArrayList GetSupportedFacilities()
		{
            // Copies the configured facilities into a new list in the same way.
            return new ArrayList(FacilityConfiguration.Instance().Facilities.Values);
		}

		/// <summary>
		/// Returns the products registered through this core server.
		/// </summary>
		/// <returns>arraylist of products</returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous
            
            )]
		public ArrayList GetSystemProducts()
		{
            // Gets the products registered with the system from LegacySystems, without a service
            // transaction.
            return DataAccess.LegacySystems.GetProducts();
		}

		/// <summary>
		/// Returns the facilities registered through this core system.
		/// </summary>
		/// <returns>arraylist of facilites</returns>
        [Connectivity.Core.DataAccess.ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous
            
            )]
		public ArrayList GetSystemFacilities()
		{
            return DataAccess.LegacySystems.GetFacilities();
		}
		
		#endregion
	}
}
