/*
 * Holds static state for a shared prompt manager taken from InventorVaultPromptMgr, plus a
 * PS-server flag. Setting the flag initializes the manager once, then refreshes the PS prompts
 * only when the value changes.
 */
using Connectivity.Common;
using Connectivity.Explorer.Framework;
using Connectivity.CVC.Forms;

namespace c
{
    partial class PrefPrMgr : PromptManager
    {
        static PromptManager m_PrefPrMgr = InventorVaultPromptMgr.PromptManager;
        static bool m_bIsPSServer = false;

        static bool m_bInitialized = false;

        public PrefPrMgr()
            : base("VaultClient", ExplorerApp.GlobalPreferences)
        { 
        }

        public static PromptManager Instance()
        {
            return m_PrefPrMgr;
        }

        public static bool GetIsPSServer()
        {
            return m_bIsPSServer;
        }

        public static void SetIsPSServer(bool bPSServer)
        {
            // The first call to the setter initializes the manager, whatever value it passes.
            if (!m_bInitialized)
            {
                m_PrefPrMgr.InitializePromptManager();
                m_bInitialized = true;
            }

            // Passing the current value again skips the prompt refresh.
            if (m_bIsPSServer != bPSServer)
            {
                m_bIsPSServer = bPSServer;
                if (m_PrefPrMgr != null)
                {
                    ShowOrHidePSPrompts();
                }
            }           
        }
    }
}
