using System.Collections;
using Connectivity.Common;

namespace c
{
    partial class PrefPrMgr
    {
        /// <summary>
        /// Ids of the prompts that only apply on a PS server (the check-out properties prompt,
        /// as the CAD add-in's prompt manager has it).
        /// </summary>
        static readonly string[] m_PSPromptIds = new string[] { "chkOutProperties" };

        /// <summary>
        /// PS-only prompts taken out of the manager while the server is not a PS server, by id.
        /// </summary>
        static Hashtable m_hiddenPSPrompts = new Hashtable();

        /// <summary>
        /// Off a PS server the PS-only prompts are taken out of the manager and kept here; on a
        /// PS server the kept ones are registered again, with their stored answers.
        /// </summary>
        static void ShowOrHidePSPrompts()
        {
            foreach (string id in m_PSPromptIds)
            {
                if (m_bIsPSServer)
                {
                    PromptItem hidden = m_hiddenPSPrompts[id] as PromptItem;
                    if (hidden != null)
                    {
                        m_PrefPrMgr.RegisterPromptItem(hidden);
                        m_hiddenPSPrompts.Remove(id);
                    }
                }
                else
                {
                    PromptItem shown = m_PrefPrMgr.GetPromptItem(id);
                    if (shown != null)
                    {
                        m_hiddenPSPrompts[id] = shown;
                        m_PrefPrMgr.UnregisterPromptItem(id);
                    }
                }
            }
        }
    }
}
