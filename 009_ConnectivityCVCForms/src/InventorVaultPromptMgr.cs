// using namespace
using Connectivity.Common;
using Connectivity.Explorer.Framework;

namespace Connectivity.CVC.Forms
{
    /// <summary>
    /// Manager class for the prompt manager
    /// </summary>
    public class InventorVaultPromptMgr
    {
        // Member Variables
        static private PromptManager m_instance;

        /// <summary>
        /// Constructor
        /// </summary>
        public InventorVaultPromptMgr()
        {

        }

        /// <summary>
        /// Returns the Prompt manager (singleton)
        /// </summary>
        static public PromptManager PromptManager
        {
            get
            {
                // Created lazily on first access and never reset; the null check has no locking,
                // so two threads arriving together could each create an instance.
                if (m_instance == null)
                {
                    // The prompt manager keeps its state under "VaultClient" in the same global
                    // preference store as the dialog settings.
                    m_instance = new PromptManager("VaultClient", ExplorerApp.GlobalPreferences);

                    // Need to register the prompts here
                    InitalizePrompts();
                }

                return m_instance;
            }
        }

        /// <summary>
        /// Register the Prompts ids here
        /// </summary>
        static private void InitalizePrompts()
        {

        }

    }
}
