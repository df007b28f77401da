/*
 * Reads and changes full-text indexing for a knowledge vault by pairing its stored FullContentInfo
 * with a catalog in IndexingService. GetCurrentStatus only inspects. The constructor loads the
 * info and finds the catalog, then Execute creates, starts, stops or removes that catalog and
 * saves the info. Calls to the indexing service run under Windows admin impersonation, which is
 * undone in finally blocks.
 */
using System;
using System.Security.Principal;

using Connectivity.Core;
using Connectivity.Core.Security;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Util;
using Connectivity.Core.Exceptions;

namespace Connectivity.Core.Operations
{
    public class IndexingControl
    {
        /// <summary>
        /// Created lazily on first use of IndexServer and then reused for this object's life.
        /// </summary>
        private IndexingService m_indexServer;
        private VaultCatalog indexCatalog;
        private IndexingControl.Status desiredStatus;
        private KnowledgeVault knowledgeVault;
        /// <summary>
        /// Loaded in the constructor; Execute edits its CatalogName and Enabled, then writes it
        /// back with SetFullContentInfo.
        /// </summary>
        private FullContentInfo fullContentInfo;

        /// <summary>
        /// The stored Enabled flag is checked first, so a vault whose flag is false reports
        /// Disabled even if its catalog is gone. For example, after Execute with None the result is
        /// Disabled, not None.
        /// </summary>
        public static Status GetCurrentStatus(KnowledgeVault vault)
        {
            FullContentInfo fullContentInfo = KnowledgeVaults.GetFullContentInfo(vault);

            if (fullContentInfo.Enabled == false)
            {
                return (Status.Disabled);
            }

            WindowsImpersonationContext windowsImpersonationContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
            try
            {
                IndexingService service = new IndexingService();
                VaultCatalog catalog = service.GetVaultCatalog(fullContentInfo.CatalogName);
                if (catalog == null)
                {
                    return (Status.None);
                }
                if (catalog.Started == false)
                {
                    return (Status.Disabled);
                }
            }
            finally
            {
                windowsImpersonationContext.Undo();
            }
            return (Status.Enabled);
        }

        public IndexingService IndexServer
        {
            get
            {
                if (this.m_indexServer == null)
                {
                    this.m_indexServer = new IndexingService();
                }
                return (this.m_indexServer);
            }
        }

        public IndexingControl(KnowledgeVault vault, Status desired)
        {
            this.desiredStatus = desired;
            this.knowledgeVault = vault;
            fullContentInfo = KnowledgeVaults.GetFullContentInfo(vault);

            // impersonate as Windows Admin
            //
            WindowsImpersonationContext windowsImpersonationContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
            try
            {
                // With an empty name no lookup is made and indexCatalog stays null, so Execute
                // with Enabled will create a catalog.
                if (fullContentInfo.CatalogName != String.Empty)
                {
                    indexCatalog = IndexServer.GetVaultCatalog(fullContentInfo.CatalogName);
                }
            }
            finally
            {
                windowsImpersonationContext.Undo();
            }
        }

        public void Execute()
        {
            if (desiredStatus == Status.Enabled)
            {
                // Null covers both an empty catalog name and a name the service did not find. A
                // missing name is generated from the vault's database name before the catalog is
                // added and given the vault's NTFS root.
                if (indexCatalog == null)
                {
                    WindowsImpersonationContext windowsImpersonationContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
                    try
                    {
                        if (fullContentInfo.CatalogName == String.Empty)
                        {
                            fullContentInfo.CatalogName = IndexServer.GenerateCatalogName(this.knowledgeVault.DatabaseName);
                        }
                        indexCatalog = IndexServer.AddVaultCatalog(fullContentInfo.CatalogName, null);
                        indexCatalog.AddDirectory(this.knowledgeVault.NTFSRoot);
                    }
                    finally
                    {
                        windowsImpersonationContext.Undo();
                    }
                }
                else if (indexCatalog.Started == false)
                {
                    // Only a stopped existing catalog is started; a running one is left as is.
                    WindowsImpersonationContext windowsImpersonationContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
                    try
                    {
                        indexCatalog.Start();
                    }
                    finally
                    {
                        windowsImpersonationContext.Undo();
                    }
                }
                // Set and saved only after the catalog work succeeds; if AddVaultCatalog or Start
                // throws, nothing is written, including a newly generated name.
                fullContentInfo.Enabled = true;
                KnowledgeVaults.SetFullContentInfo(this.knowledgeVault, fullContentInfo);
            }
            else
            {
                if (indexCatalog != null)
                {
                    // impersonate as Windows Admin
                    //
                    WindowsImpersonationContext windowsImpersonationContext = SystemPrincipal.CurrentPrincipal.ImpersonateWindowsAdmin();
                    try
                    {
                        // None removes the catalog and clears the stored name, so a new
                        // IndexingControl asked for Enabled creates a fresh one. Disabled only
                        // stops the catalog and keeps the name.
                        if (this.desiredStatus == Status.None)
                        {
                            IndexServer.RemoveVaultCatalog(indexCatalog.Name);
                            fullContentInfo.CatalogName = String.Empty;
                        }
                        else
                        {
                            indexCatalog.Stop();
                        }
                    }
                    finally
                    {
                        windowsImpersonationContext.Undo();
                    }
                }
                fullContentInfo.Enabled = false;
                KnowledgeVaults.SetFullContentInfo(this.knowledgeVault, fullContentInfo);
            }
        }

        /// <summary>
        /// As GetCurrentStatus uses them: None is no catalog, Disabled is flag off or catalog
        /// stopped, and Enabled is a started catalog.
        /// </summary>
        public enum Status
        {
            Enabled,
            Disabled,
            None
        }
    }
}
