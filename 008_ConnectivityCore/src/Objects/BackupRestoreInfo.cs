/*
 * Holds flags and text about backup and restore for one vault: whether a full backup was done,
 * whether admins or users made changes, and an incremental restore restriction.
 */
using System.Xml.Serialization;

namespace Connectivity.Core.Objects
{
    public class BackupRestoreInfo
    {
        #region Private Variables

        private bool fullBackup;
        private bool adminFlag;
        private bool userFlag;
        private string incRestoreRestriction;
        private string vaultName;

        #endregion

        #region Public Class Methods

        #region Constructor

        /// <summary>
        /// All three flags start false and both strings start null until set.
        /// </summary>
        public BackupRestoreInfo()
        { }

        #endregion

        #endregion

        #region Public Properties

        public bool IsFullBackupDone
        {
            get { return fullBackup; }
            set { fullBackup = value; }
        }

        public bool IsAdminMadeChanges
        {
            get { return adminFlag; }
            set { adminFlag = value; }
        }

        public bool IsUserMadeChanges
        {
            get { return userFlag; }
            set { userFlag = value; }
        }

        /// <summary>
        /// Kept as free text; nothing here parses or checks it.
        /// </summary>
        public string IncrementalRestoreRestriction
        {
            get { return incRestoreRestriction; }
            set { incRestoreRestriction = value; }
        }

        public string VaultName
        {
            get { return vaultName; }
            set { vaultName = value; }
        }
        #endregion

    }
}
