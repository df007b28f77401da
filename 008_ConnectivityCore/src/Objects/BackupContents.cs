/*
 * Mutable description of one backup: its path, date text, version, the vault and library databases
 * it holds, a master name, and optional state ids from before and after the backup. Most fields
 * start with non-null defaults, so an object whose properties were never set can still be read
 * without null checks on those members.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;

namespace Connectivity.Core.Objects
{
    public sealed class BackupContents
    {
        /// <summary>
        /// The date is held as text, not DateTime, and defaults to an empty string rather than
        /// null.
        /// </summary>
        private string m_date = string.Empty;
        private string m_path;
        /// <summary>
        /// An unset Version reads as 0.0.0 rather than null.
        /// </summary>
        private VaultVersion m_version = new VaultVersion(0,0,0);
        /// <summary>
        /// The getters return the live lists, so adding to KnowledgeVaults changes this object; the
        /// setters replace a list outright and also accept null.
        /// </summary>
        private List<KnowledgeVault> m_vaultDatabases = new List<KnowledgeVault>();
        private List<KnowledgeLibrary> m_libraryDatabases = new List<KnowledgeLibrary>();
        private string m_master;
        /// <summary>
        /// Null means no state id was recorded; Guid.Empty is not used as a placeholder.
        /// </summary>
        private Guid? m_preBackupStateID = null;
        private Guid? m_postBackupStateID = null;

        public string FullPath
        {
            get
            {
                return m_path;
            }

            set
            {
                m_path = value;
            }
        }

        public string BackupDate
        {
            get
            {
                return m_date;
            }

            set
            {
                m_date = value;
            }
        }

        public VaultVersion Version
        {
            get
            {
                return m_version;
            }

            set
            {
                m_version = value;
            }
        }

        public List<KnowledgeVault> KnowledgeVaults
        {
            get
            {
                return m_vaultDatabases;
            }

            set
            {
                m_vaultDatabases = value;
            }
        }

        public List<KnowledgeLibrary> KnowledgeLibraries
        {
            get
            {
                return m_libraryDatabases;
            }

            set
            {
                m_libraryDatabases = value;
            }
        }

        public string KnowledgeVaultMasterName
        {
            get
            {
                return m_master;
            }

            set
            {
                m_master = value;
            }
        }

        public Guid? PreBackupStateID
        {
            get
            {
                return m_preBackupStateID;
            }

            set
            {
                m_preBackupStateID = value;
            }
        }

        public Guid? PostBackupStateID
        {
            get
            {
                return m_postBackupStateID;
            }

            set
            {
                m_postBackupStateID = value;
            }
        }
    }
}
