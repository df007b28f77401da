/*
 * Supplies a prompt manager for the "InventorVault" prompts, backed by the explorer's global
 * preferences.
 */
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.Inventor.Forms;

namespace InventorVault.Prompts {
    internal class PrefPrMgr : PromptManager
    {
        private static PromptManager m_PrefPrMgr = InventorVaultPromptMgr.PromptManager;

        public PrefPrMgr() : base("InventorVault", ExplorerApp.GlobalPreferences)
        {
        }

        public static PromptManager Instance()
        {
            // Instance builds nothing; it returns the static field copied from
            // InventorVaultPromptMgr.PromptManager during type initialization.
            return m_PrefPrMgr;
        }
    }
}
