namespace Connectivity.Core.Util
{
	using System;
	using System.Web;
    using System.Collections;

    /// <summary>
    /// This the structure to hold the information about any compatibility problems found during installation.
    /// </summary>
    public class CompatibilityData
    {
        private CompatibilityStatus m_status;
        private ArrayList m_incompatibleProducts = new ArrayList();
        private ArrayList m_incompatibleFacilities = new ArrayList();

        /// <summary>
        /// The level of severity of the compatibility problem.
        /// </summary>
        public CompatibilityStatus Status
        {
            get { return this.m_status; }
        }

        public ArrayList IncompatibleProductsArrayList
        {
            get { return this.m_incompatibleProducts; }
        }

        public Product[] IncompatibleProducts
        {
            get { return this.ToProductArray(this.m_incompatibleProducts); }
        }

        public ArrayList IncompatibleFacilitiesArrayList
        {
            get { return this.m_incompatibleFacilities; }
        }

        public Facility[] IncompatibleFacilities
        {
            get { return this.ToFacilityArray(this.m_incompatibleFacilities); }
        }


        public CompatibilityData(CompatibilityStatus status)
        {
            this.m_status = status;
        }

        /// <summary>
        /// Add the list of products that were incompttible to this CompatibilityData.
        /// This method is only valid for Fully or Partially Incompatible CompatibilityData.
        /// For these two status', the method returns true.
        /// For all other status', it does not do anything and returns false.
        /// </summary>
        /// <param name="incompProducts"> the array of incompatible product names to set
        /// for this object.</param>
        public bool SetIncompatibleProducts(ArrayList incompProducts)
        {
            // Only Compatible is refused; any other status accepts the lists.
            if (this.m_status == CompatibilityStatus.Compatible)
                return false;

            // Duplicates are skipped using Contains, which relies on Product equality (reference
            // equality unless overridden). A null list throws.
            for (int pos = 0; pos < incompProducts.Count; pos++)
            {
                Product prod = (Product)incompProducts[pos];

                if (!(this.m_incompatibleProducts.Contains(prod)))
                    this.m_incompatibleProducts.Add(prod);
            }

            return true;
        }

        /// <summary>
        /// Add the list of facilities that were incompttible to this CompatibilityData.
        /// This method is only valid for Fully or Partially Incompatible CompatibilityData.
        /// For these two status', the method returns true.
        /// For all other status', it does not do anything and returns false.
        /// </summary>
        /// <param name="incompFacilites"> the array of incompatible facilities to set
        /// for this object.</param>
        public bool SetIncompatibleFacilities(ArrayList incompFacilites)
        {
            if (this.m_status == CompatibilityStatus.Compatible)
                return false;

            for (int pos = 0; pos < incompFacilites.Count; pos++)
            {
                Facility facil = (Facility)incompFacilites[pos];

                if (!(this.m_incompatibleFacilities.Contains(facil)))
                    this.m_incompatibleFacilities.Add(facil);
            }

            return true;
        }

        /// <summary>
        /// Add the compatibility data form another object to this objects incompatible lists.
        /// The method will do nothing and return false if the status of the object passed in does
        /// not match or if their status is Compatibile.  Otheriwse, they will add the lists of Products
        /// and Facilities and return true;
        /// </summary>
        /// <param name="additionalData">the second database's CompatibilityData (from which to borrow it's lists 
        /// and add to the first.</param>
        public bool AddCompatibilityData(CompatibilityData additionalData)
        {
            // Merging happens only between objects with the same non-Compatible status.
            if (this.m_status != additionalData.Status)
                return false;

            if (additionalData.Status == CompatibilityStatus.Compatible)
                return false;

            this.SetIncompatibleProducts(additionalData.m_incompatibleProducts);
            this.SetIncompatibleFacilities(additionalData.m_incompatibleFacilities);

            return true;
        }

        private Product[] ToProductArray(ArrayList products)
        {
            // An empty list yields null rather than an empty array, so callers must check for
            // null.
            if (products.Count == 0)
                return null;

            Product[] prods = new Product[products.Count];
            for (int pos = 0; pos < products.Count; pos++)
            {
                prods[pos] = (Product)products[pos];
            }

            return prods;
        }

        private Facility[] ToFacilityArray(ArrayList facilities)
        {
            if (facilities.Count == 0)
                return null;

            Facility[] facils = new Facility[facilities.Count];
            for (int pos = 0; pos < facilities.Count; pos++)
            {
                facils[pos] = (Facility)facilities[pos];
            }

            return facils;
        }
    }
}
