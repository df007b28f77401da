/*
 * Tunes a DevExpress tree list so it offers no context menu. Every other capability query is
 * passed through to the base customizer.
 */
using TreeList = DevExpress.XtraTreeList.TreeList;
using TreeDevExpressCustomizer = Connectivity.Explorer.Framework.TreeDevExpressCustomizer;
using Capability = Connectivity.Explorer.Framework.Capability;
using Connectivity.Common.Vault;
using Connectivity.Explorer.Framework;

namespace Connectivity.AutoCAD.Forms
{
    public class PVTreeDevExpressCustomizer : TreeDevExpressCustomizer
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="treeList"></param>
        /// <param name="contextName"></param>
        public PVTreeDevExpressCustomizer(TreeList treeList, string contextName) : base(treeList, contextName)
        {
        }

        /// <summary>
        /// Query a capability.
        /// </summary>
       public override bool HasCapability(Capability test)
        {
            // Capability.ContextMenu always yields false, so the tree gets no context menu even if
            // the base would grant one. Every other capability returns the base answer unchanged.
            switch (test)
            {
                case Capability.ContextMenu:
                    return false;
                default:
                    return base.HasCapability(test);
            }
        }
    }

}
