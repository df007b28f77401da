/*
 * Plain record of one past backup: its id, folder name, time and post-backup state id, all set
 * through properties after parameterless construction.
 */
using System;
using System.Xml.Serialization;

namespace Connectivity.Core.Objects
{
    public class BackupHistory
    {
        #region Private Variables

        private long backupId;
        private DateTime backupDateTime;
        private Guid postStateId;
        private string backupFolderName;

        #endregion

        #region Public Class Methods

        #region Constructor

        public BackupHistory()
        { }

        #endregion

        #endregion

        #region Public Properties

        public long BackupID
        {
            get { return backupId; }
            set { backupId = value; }
        }

        public string BackupFolder
        {
            get { return backupFolderName; }
            set { backupFolderName = value; }
        }

        /// <summary>
        /// Nothing here converts or checks the DateTime Kind, so the value is UTC only if the
        /// caller stores it that way.
        /// </summary>
        public DateTime BackupDateTimeUTC
        {
            get { return backupDateTime; }
            set { backupDateTime = value; }
        }

        public Guid PostBackupStateId
        {
            get { return postStateId; }
            set { postStateId = value; }
        }

        #endregion

    }
}
