/*
 * Verifies each database backup recorded in a backup folder, starting with the master and then
 * every vault and library. Each file is read as "<name>_dbbak" under BackupSource's database
 * location. With a remote server, the file is first copied into a transient folder under
 * TransferLocation, overwriting any file of that name, and that copy is verified instead.
 */
using System;
using Connectivity.Core.Database;
using Connectivity.Core.Util;
using System.IO;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.DataAccess;
using System.Data.SqlClient;

namespace Connectivity.Core.Operations
{
	public class VerifyBackup
	{
        private BackupSource m_backupSource;
        private ProgressState m_progressState;
        public VerifyBackup(string backupPath)
        {
            m_backupSource = new BackupSource(backupPath);
        }
        /// <summary>
        /// Adds one step per database, 1 + vaults + libraries, so 3 vaults and 2 libraries add 6.
        /// </summary>
        public void SetProgressListener(ProgressState state)
        {
            m_progressState = state;
            m_progressState.Total += 1 + m_backupSource.VaultCollection.Count + m_backupSource.LibraryCollection.Count;
        }
        public void Execute()
        {
            VerifyDatabase(m_backupSource.VaultMasterName);
            foreach(KnowledgeVault vault in m_backupSource.VaultCollection)
            {
                VerifyDatabase(vault.DatabaseName);
            }
            foreach(KnowledgeLibrary library in m_backupSource.LibraryCollection)
            {
                VerifyDatabase(library.DatabaseName);
            }
        }
        private void VerifyDatabase(string databasename)
        {
            string backupPath = BackupPath(databasename);
            DatabaseConfiguration dbconfig = DatabaseConfiguration.Instance();
            if(dbconfig.RemoteServer.Enabled)
            {
                using (IOUtil.TransientFolder transientStore =
                    new IOUtil.TransientFolder(new DirectoryInfo(dbconfig.RemoteServer.TransferLocation)))
                {
                    FileInfo file = new FileInfo(backupPath);
                    FileInfo newFile = file.CopyTo(Path.Combine(transientStore.FullName, file.Name), true);
                    KnowledgeMasters.VerifyDBBackup(newFile.FullName);
                }
            }
            else
            {
                KnowledgeMasters.VerifyDBBackup(backupPath);
            }

            // Progress advances only after a verification returns; one that throws leaves the
            // count unchanged.
            if(m_progressState != null)
            {
                m_progressState.IncrementAndNotify();
            }
        }
        private string BackupPath(string databasename)
        {
            return Path.Combine(m_backupSource.DatabaseLocation.FullName, databasename + "_dbbak");
        }
	}
}
