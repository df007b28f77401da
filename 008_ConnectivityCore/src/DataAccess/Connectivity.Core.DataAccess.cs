using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess.Builders;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
    /// <summary>
    /// Compares what this site has installed against the central databases and reports whether the
    /// site is behind, level with or ahead of them.
    /// </summary>
    public class SiteCompatibility
    {
        public static CompatibilityData GetSiteCompatibilityWithKnowledgeMaster()
        {
            ArrayList dbProducts = null;
            ArrayList dbFacilities = null;

            // The legacy reads share one supported transaction, so both lists come from the same
            // context and it is released before any comparing starts.
            using (new LegacySystems.LegacyTransaction(Connectivity.Core.Objects.TransactionReqs.Supported))
            {
                dbProducts = LegacySystems.GetProducts();
                dbFacilities = LegacySystems.GetFacilities();
            }


            CompatibilityData productCompatiblity = GetProductCompatibility(dbProducts, GetSiteProducts(KnowledgeDatabaseType.Master));
            CompatibilityData facilityCompatibility = GetFacilityCompatibility(dbFacilities, GetSiteFacilities());

            // Starts as EqualToSystem and keeps no incompatible items unless one of the two
            // results differs from the system.
            CompatibilityData compatibility = new CompatibilityData(CompatibilityStatus.EqualToSystem);

            //If any are LessThanSystem or GreaterThanSystem, then Set the compatibility of the collection accordingly
            if (productCompatiblity.Status == CompatibilityStatus.LessThanSystem || facilityCompatibility.Status == CompatibilityStatus.LessThanSystem)
            {
                compatibility = new CompatibilityData( CompatibilityStatus.LessThanSystem );
                compatibility.AddCompatibilityData(productCompatiblity);
                compatibility.AddCompatibilityData(facilityCompatibility);
            }
            else if (productCompatiblity.Status == CompatibilityStatus.GreaterThanSystem || facilityCompatibility.Status == CompatibilityStatus.GreaterThanSystem)
            {
                compatibility = new CompatibilityData(CompatibilityStatus.GreaterThanSystem);
                compatibility.AddCompatibilityData(productCompatiblity);
                compatibility.AddCompatibilityData(facilityCompatibility);
            }


            return compatibility;
        }

        /// <summary>
        /// A vault is compared on products only, and only against products that have install
        /// objects for vaults.
        /// </summary>
        public static CompatibilityData GetSiteCompatibilityWithKnowledgeVault(string vaultName)
        {
            ArrayList dbProducts = LegacyDatabases.GetProducts(vaultName, KnowledgeDatabaseType.Vault);

            return GetProductCompatibility(dbProducts, GetSiteProducts(KnowledgeDatabaseType.Vault));
        }

        /// <summary>
        /// A library is compared on products only, in the same way as a vault.
        /// </summary>
        public static CompatibilityData GetSiteCompatibilityWithKnowledgeLibrary(string libName )
        {
            ArrayList dbProducts = LegacyDatabases.GetProducts(libName, KnowledgeDatabaseType.Library );

            return GetProductCompatibility(dbProducts, GetSiteProducts(KnowledgeDatabaseType.Library));
        }

        /// <summary>
        /// Compares two array lists of products and determines their compatibility.
        /// If the versions of the products are the same, they are considered EqualToSystem.
        /// If the database products are newer or out of the database, they are considered LessThanSystem.
        /// If the site has newer or extra products, and there are no LessThanSystem products, they are considered GreaterThanSystem
        /// </summary>
        /// <param name="dbProducts">ArrayList of Connectivity.Core.Util.Product objects of the system database</param>
        /// <param name="siteProducts">ArrayList of Connectivity.Core.Util.Product objects of the site</param>
        /// <returns>A CompatibilityData object detailing the compatibility</returns>
        protected static CompatibilityData GetProductCompatibility(ArrayList dbProducts, ArrayList siteProducts)
        {
            // This method empties siteProducts as it goes, removing every matched database
            // product, so callers must pass a list they do not need afterwards.
            CompatibilityStatus compatibility = CompatibilityStatus.EqualToSystem;
            ArrayList dbProductsToUse = new ArrayList();
            ArrayList siteProductsToUse = new ArrayList();

            foreach( Product objProd in dbProducts)
            {
                // Contains and IndexOf depend on Product equality, not reference identity, so a
                // product on both sides is matched even when it is a different object.
                if (siteProducts.Count == 0 || !siteProducts.Contains(objProd))
                {
                    dbProductsToUse.Add(objProd);
                }
                else
                {
                    // An entry that is not a Product fails the as cast and makes the whole check
                    // throw UnsupportedProduct.
                    Product objProdSite = siteProducts[siteProducts.IndexOf(objProd)] as Product;

                    if (objProdSite == null)
                    {
                        throw new CoreException(CoreErrCodes.UnsupportedProduct);
                    }

                    // The site product's version goes into objDBVersion and the database product's
                    // into objSiteVersion, so the names are crossed over; the branches below rely
                    // on the values as they are passed, not on the names.
                    ProductVersion objDBVersion = new ProductVersion(objProdSite.Version);
                    ProductVersion objSiteVersion = new ProductVersion(objProd.Version);

                    short nCompare = objDBVersion.Compare(objSiteVersion);

                    // A database product left in dbProductsToUse means the site must catch up, and
                    // that makes the result LessThanSystem.
                    if (nCompare == -1)//If DB version > site version
                    {
                        dbProductsToUse.Add(objProd);
                    }
                    else if (nCompare == 1)//If DB Version < Local version
                    {
                        siteProductsToUse.Add(objProd);
                    }
                }

                // Removing each database product, matched or not, leaves only products the
                // database lacks in siteProducts, and those make the site ahead.
                siteProducts.Remove(objProd);
            }

            ArrayList productsToUse = new ArrayList();

            // Any database-side difference decides the result; site-only extras are only reported
            // when nothing on the database side is pending.
            if (dbProductsToUse.Count > 0)
            {
                compatibility = CompatibilityStatus.LessThanSystem;
                productsToUse = dbProductsToUse;
            }
            else if (siteProductsToUse.Count > 0 || siteProducts.Count > 0)
            {
                compatibility = CompatibilityStatus.GreaterThanSystem;

                // Site products the database does not know about are added after the newer-version
                // ones, so one list carries every reason the site is ahead.
                for (int nIdx = 0; nIdx < siteProducts.Count; nIdx++)
                {
                    siteProductsToUse.Add(siteProducts[nIdx]);
                }
                
                productsToUse = siteProductsToUse;
            }

            CompatibilityData compat = new CompatibilityData(compatibility);
            compat.SetIncompatibleProducts(productsToUse);

            return compat;
        }

        /// <summary>
        /// Compares 2 array lists of products and determines their compatibility.
        /// If the facilities are the same, they are considered EqualToSystem.
        /// If the database has different facilities, they are considered LessThanSystem.
        /// If the site has different or extra facilities, and there are no LessThanSystem facilities they are considered GreaterThanSystem
        /// </summary>
        /// <param name="dbFacilities">This is the data from the database that we are comparing against.  It is always an ArrayList containing Connectivity.Core.Util.Facility objects</param>
        /// <param name="siteFacilities">This is the data for the instance of the library/vault/master you are using.  It is always an ArrayList containing Connectivity.Core.Util.Facility objects</param>
        /// <returns>A CompatibilityData object detailing the compatibility</returns>
        public static CompatibilityData GetFacilityCompatibility(ArrayList dbFacilities, ArrayList siteFacilities)
        {
            // Facilities are only checked for presence, not version. This removes matched items
            // from siteFacilities, so the caller's list is changed.
            ArrayList newFacilities = new ArrayList();

            foreach (Facility objFac in dbFacilities)
            {
                if (siteFacilities.Count == 0 || !siteFacilities.Contains(objFac))
                {
                    newFacilities.Add(objFac);
                }

                siteFacilities.Remove(objFac);
            }

            CompatibilityStatus status = CompatibilityStatus.EqualToSystem;
            ArrayList facilitiesToUse = new ArrayList();

            if (newFacilities.Count > 0)
            {
                status = CompatibilityStatus.LessThanSystem;
                facilitiesToUse = newFacilities;
            }
            else if (siteFacilities.Count > 0)
            {
                status = CompatibilityStatus.GreaterThanSystem;
                // Whatever remains in siteFacilities after matching is a facility known only to
                // the site.
                facilitiesToUse = siteFacilities;
            }

            CompatibilityData comp = new CompatibilityData(status);
            comp.SetIncompatibleFacilities(facilitiesToUse);

            return comp;
        }


        /// <summary>
        /// For the master, every configured product counts; for other database types, only products
        /// with install objects for that type count.
        /// </summary>
        internal static ArrayList GetSiteProducts(KnowledgeDatabaseType dbType)
        {
            ArrayList products = new ArrayList();

            foreach (Product objProd in ProductConfiguration.Instance().Products.Values)
            {
                if (dbType == KnowledgeDatabaseType.Master || objProd.GetInstallObjects(dbType).Count > 0)
                {
                    products.Add(objProd);
                }
            }

            return products;

        }


        internal static ArrayList GetSiteFacilities()
        {
            // Returns a copy, so the compatibility checks can remove items without touching the
            // configuration's own collection.
            return new ArrayList(FacilityConfiguration.Instance().Facilities.Values);
        }
    }
}
