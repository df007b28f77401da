/*
 * Keeps one BOM extractor and its extraction templates and template folder in static fields, so
 * they are shared by every caller in the process. StartExtractor must be called first, because
 * GetAvailableTemplates returns null until an extractor exists. The template list and the folder
 * are each fetched once and then cached.
 */
using Connectivity.BOM.BOMBuilderTools;
using Connectivity.Services.Document;
using Connectivity.BOM.BOMInterfaces;
using Connectivity.Application.VaultBase;

namespace Connectivity.Explorer.Component
{
    /// <summary>
    /// Utility class to handle BomExtract
    /// </summary>
    public class BomExtractorUtils
    {
        private static IExtractionTemplate[] m_templates;
        private static Folder m_folder;
        private static BOMExtractor m_extractor;

        public BomExtractorUtils()
		{

        }

        /// <summary>
        /// Starts an extractor with the security context of the current vault connection. It clears
        /// both caches so the next getters fetch fresh data instead of returning results from an
        /// earlier extractor.
        /// </summary>
        public static void StartExtractor()
        {
            m_extractor =
                BOMExtractor.Start(null,
                    VaultExplorerAppBase.Instance.VaultManager.Connection.SecurityContext);

            // reset local data members for fetching new data
            m_templates = null;
            m_folder = null;
        }

        public static BOMExtractor GetExtractor()
        {
            return m_extractor;
        }

        /// <summary>
        /// If the lookup throws, the method returns null and leaves the field unset, so a later
        /// call tries again.
        /// </summary>
        public static Folder GetTemplateFolder()
        {
            try
            {
                if (m_folder == null)
                    m_folder = Components.GetExtractionTemplateFolder();
            }
            catch
            {
                return null;
            }
            return m_folder;
        }

        /// <summary>
        /// The fetch runs only when an extractor exists and nothing is cached. If the call throws,
        /// the error is swallowed and null is returned, and the next call retries the fetch.
        /// </summary>
        public static IExtractionTemplate[] GetAvailableTemplates()
        {
            if (m_extractor != null && m_templates == null)
            {
                try
                {
                    m_templates = (IExtractionTemplate[])m_extractor.GetAvailableTemplates(true);
                }
                catch { }
            }
            return m_templates;
        }
    }
}
