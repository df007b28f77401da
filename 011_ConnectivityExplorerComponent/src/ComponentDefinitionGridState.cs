/*
 * Sets up the saved column layout for the component definition grid, built on the product
 * component grid state. Resetting replaces whatever columns exist with a fixed pair, then
 * reapplies the metadata and the default column properties.
 */
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Connectivity.Proxies.Component;
using Connectivity.Services.Component;

namespace Connectivity.Explorer.Component
{
    public class ComponentDefinitionGridState : ProductComponentGridState
    {
		#region Constructors

        public ComponentDefinitionGridState()
        {
            ResetMetaData();
        }

        #endregion

        #region Public methods

        public override void Reset()
        {
            base.Reset();

            // Clearing first leaves the two keys below as the only columns, with the relative path
            // first.
            Columns.Clear();
            {
                Columns.Add(ComponentDefinitionPropertyProvider.PROP_RELATIVEPATH_DEF_KEY);
                Columns.Add("Component!2!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar");

                ResetMetaData();
            }

            SetDefaultColumnProperties();
        }

        public override void ResetMetaData()
        {
            base.ResetMetaData();
        }

        #endregion
    }
}
