/*
 * Builds service installers for one knowledge database type from the products in
 * ProductConfiguration's shared instance, and reports whether products are known to that
 * configuration. The type given to the constructor filters every lookup: each product's install
 * objects are fetched for that type and merged into one list without duplicates. Each entry's Type
 * string is then turned into an IServiceInstall by reflection. The full install list starts with
 * the core service install, and the uninstall list leaves it out.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	/// <summary>
	/// Summary description for ProductFactory.
	/// </summary>
	public class ProductFactory
	{
    /// <summary>
    /// Stops at the first product name missing from the configuration; an empty list gives true,
    /// and every element must be a Product.
    /// </summary>
    public static bool IsSupported(ArrayList products)
    {
      foreach (Product product in products)
      {
        if (!IsSupported(product.ProductName))
        {
          return false;
        }
      }

      return true;
    }

    public static bool IsSupported(string productname)
    {
      return ProductConfiguration.Instance().Products.ContainsKey(productname);
    }

    /// <summary>
    /// Creates a new ProductFactory.
    /// </summary>
		public ProductFactory(KnowledgeDatabaseType type)
		{
			m_databaseType = type;
		}

		/// <summary>
		/// Removes any existing entries in KnowledgeMasters and repopulates it with 
		/// the supported product entries.
		/// </summary>
		public void SetInstalledProducts()
		{
      foreach (Product product in ProductConfiguration.Instance().Products.Values)
      {
        // Unknown registers every configured product. Any other type registers only products that
        // have at least one install object for it.
        if (m_databaseType == KnowledgeDatabaseType.Unknown || product.GetInstallObjects(m_databaseType).Count != 0)
        {
          KnowledgeMasters.SetProduct(product);
        }
      }
		}

    public List<IServiceInstall> GetServiceInstalls()
    {
      List<ServiceInstallObject> installObjects = new List<ServiceInstallObject>();
      foreach (Product product in ProductConfiguration.Instance().Products.Values)
      {
        AddInstallObjects(installObjects, product);
      }
      // Passing true puts the core service install at the head of the result, ahead of product
      // installs in configuration order.
      return CreateServiceInstalls(installObjects, true);
    }

    /// <summary>
    /// Gets the service installs that were uninstalled.
    /// </summary>
    /// <param name="existingProducts">Existing product IDs.</param>
    public List<IServiceInstall> GetUninstalledServiceInstalls(ArrayList existingProducts)
    {
      List<ServiceInstallObject> installedObjects = new List<ServiceInstallObject>();
      List<ServiceInstallObject> uninstalledInstallObjects = new List<ServiceInstallObject>();
      foreach (Product product in ProductConfiguration.Instance().Products.Values)
      {
        // ArrayList.Contains matches by Product's Equals, so what counts as existing depends on
        // how Product defines equality.
        if (existingProducts.Contains(product))
        {
          AddInstallObjects(installedObjects, product);
        }
        else
        {
          AddInstallObjects(uninstalledInstallObjects, product);
        }
      }
      // An install object shared by a kept product and a dropped product is removed, so only
      // objects used solely by dropped products remain. Example: kept A has X and Y, dropped B has
      // Y and Z, and the result holds only Z.
      foreach (ServiceInstallObject install in installedObjects)
      {
        if (uninstalledInstallObjects.Contains(install))
        {
          uninstalledInstallObjects.Remove(install);
        }
      }

      return CreateServiceInstalls(uninstalledInstallObjects, false);
    }

    private void AddInstallObjects(List<ServiceInstallObject> installs, Product product)
    {
      foreach (ServiceInstallObject install in product.GetInstallObjects(m_databaseType))
      {
        // Duplicates are found by Equals, so an install object reached through two products is
        // listed once.
        if (!installs.Contains(install))
        {
          installs.Add(install);
        }
      }
    }

    private List<IServiceInstall> CreateServiceInstalls(List<ServiceInstallObject> installObjects, bool includeCore)
    {
      List<IServiceInstall> serviceInstalls = new List<IServiceInstall>();
      if (includeCore)
      {
        serviceInstalls.Add(CoreServiceInstall.CreateServiceInstall(m_databaseType));
      }
      foreach (ServiceInstallObject install in installObjects)
      {
        try
        {
          // The type name must resolve, because throwOnError is true, and the type needs a public
          // parameterless constructor. Any failure is rethrown as CoreException IllegalService
          // carrying the type name.
          serviceInstalls.Add(Activator.CreateInstance(Type.GetType(install.Type, true)) as IServiceInstall);
        }
        catch(Exception e)
        {
          throw new CoreException(CoreErrCodes.IllegalService, new string[] { install.Type }, e); 
        }
      }

      return serviceInstalls;
    }

    // Declare vars
    private KnowledgeDatabaseType m_databaseType;
	}
}
