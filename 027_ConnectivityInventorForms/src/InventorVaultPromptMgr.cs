/*
 * Lazily builds a single static PromptManager named "InventorVault" from the explorer's global
 * preferences and hands that same instance to every caller.
 */
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Common;

namespace Connectivity.Inventor.Forms
{
    public class InventorVaultPromptMgr
    {
        //PromptManager object used by Connectivity Inventor Vault
        private static PromptManager m_instance;

        public static PromptManager PromptManager
        {
            get
            {
                if (m_instance == null)
                {
                    m_instance = new PromptManager("InventorVault", ExplorerApp.GlobalPreferences);
                    // Prompt setup runs right after construction, so later getter calls return the
                    // already configured manager without repeating it.
                    InitalizePrompts();
                }
                return m_instance;
            }
        }

        private static void InitalizePrompts()
        {

        }
    }
}
