using TreeList = DevExpress.XtraTreeList.TreeList;
using BaseDevExpressCustomizer = Connectivity.Explorer.Framework.BaseDevExpressCustomizer;
using TreeListDriver = Connectivity.Explorer.Framework.TreeListDriver;

namespace Connectivity.AutoCAD.Forms
{
    /// <summary>
    /// Tree list driver for the product view whose only change is supplying a customizer that turns
    /// off context menus.
    /// </summary>
    public class PVTreeListDriver:TreeListDriver
    {
        //No additional properties are needed for this class

        #region Constructors

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="treeList">tree list to attach to.</param>
        public PVTreeListDriver(TreeList treeList, string contextName):
            base(treeList, contextName)
        {
            // CreateCustomizer runs inside the base constructor, so m_customizer is already set
            // here; the cast keeps it only if it is a PVTreeDevExpressCustomizer and otherwise
            // leaves null.
            m_customizer = m_customizer as PVTreeDevExpressCustomizer;

        }

        #endregion // Constructors

        #region Methods

        #region Creation

        /// <summary>
        /// Create a customizer.
        /// </summary>
        /// <returns>A customizer.</returns>
        /// <remarks>
        /// This method is called in the constructor. Due to this, sub-
        /// classes should take great care in placing any initialization
        /// code in this overridden method. Do not rely on anything being
        /// initialized before this is called.
        /// </remarks>
        public override BaseDevExpressCustomizer CreateCustomizer(string contextName)
        {
            // Called from the base constructor, so fields this class would set in its own
            // constructor are not yet assigned; use only the arguments and base state.
            PVTreeDevExpressCustomizer pvCust = new PVTreeDevExpressCustomizer(m_treeList, contextName);
          // Hooks the handler the base driver would otherwise attach, so column visibility changes
          // still reach the driver.
          pvCust.VisibleColumnsChanged += new Connectivity.Explorer.Framework.BaseDevExpressCustomizer.VisibleColumnsChangedEventHandler(customizer_VisibleColumnsChanged);
            return pvCust;
        }

        #endregion // Creation


        #endregion Methods
    }
}
