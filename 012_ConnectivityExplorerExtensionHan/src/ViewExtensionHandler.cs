/*
 * Opens a file version in a viewer from a local temporary copy. View prepares the version's temp
 * folder, then lets PreProcess gather the selected version with its child dependencies and map
 * their paths under that folder. PreProcess downloads them only when the folder is new. View then
 * passes the selected file's local path to the launcher. If PreProcess fails or throws on a newly
 * created folder, View deletes that folder; a launch failure is shown in a message box.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Windows.Forms;

using Connectivity.Common;
using Connectivity.Common.Utils;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    public class ViewExtensionHandler : IViewExtensionHandler
    {
        public ViewExtensionHandler()
        {
        }

        public void View(FileVersion selectedFileVersion, IViewLauncherExtensionHandler iViewLauncherExtHandler)
        {
            // A null version does nothing.
            if (selectedFileVersion == null)
                return;

            string viewerTempDir = ViewUtils.GetViewerTempDir(selectedFileVersion);
            DirectoryInfo viewerTempDirInfo = new DirectoryInfo(viewerTempDir);
            bool download = !viewerTempDirInfo.Exists;
            if (download)
                viewerTempDirInfo.Create();

            string fileToView;
            // The folder was just created if missing, so download reflects the state read
            // before Create, and download is true only when the folder was new; files in an
            // existing folder are reused.
            bool retVal = false;
            try
            {
                // PreProcess can return true with fileToView still null when no entry shares the
                // selected version's MasterId.
                retVal = PreProcess(download, viewerTempDir, selectedFileVersion, out fileToView);
            }
            finally
            {
                if (download && !retVal)
                    DeleteTempDir(viewerTempDirInfo);
            }
            if (retVal)
            {
                try
                {
                    iViewLauncherExtHandler.LaunchViewer(fileToView, null);
                }
                catch (Exception e)
                {
                    CommonMessageBox.Show(e.Message, Utilities.ResourceUtil.GetString("viewError"));
                    return;
                }
            }
        }

        private bool PreProcess(bool download, string downloadToDir, FileVersion selectedFileVersion, out string fileToView)
        {
            fileToView = null;
            ArrayList entryVersions = EnhancedHierarchyItem.GetDependencyList(selectedFileVersion, FileVersion.DependencyRelationEnum.Children, false, true, true,
                                                                        Connectivity.Services.Document.File.Attributes.None);

            FileInfo fileName = new FileInfo(selectedFileVersion.Name);
            string fileExtention = fileName.Extension;

            // Local paths are laid out relative to the common root of all entries, so their folder
            // structure is kept under downloadToDir.
            string moveCommonRoot = VaultHierarchyItem.FindCommonRootPath(entryVersions);
            EnhancedHierarchyItem.FormLocalPathsFromVirtualPaths(entryVersions, moveCommonRoot, downloadToDir);

            // Existing folders are reused without downloading; a failed download pass makes
            // PreProcess return false.
            if (download)
                if (!EnhancedHierarchyItem.DownloadDirCreationHelper(entryVersions, MyDownloadDelegate))
                    return false;

            EnhancedHierarchyItem ehiDirectParent = null;
            foreach (EnhancedHierarchyItem ehi in entryVersions)
            {
                if (ehi.FileVersion.MasterId == selectedFileVersion.MasterId)
                {
                    ehiDirectParent = ehi;
                    break;
                }
            }
            if (ehiDirectParent != null)
                fileToView = ehiDirectParent.LocalPath;

            return true;
        }

        /// <summary>
        /// Read-only flags, which MyDownloadDelegate sets on downloaded files, are cleared first
        /// because a recursive delete can fail on read-only files. IO and access errors are
        /// swallowed, which leaves the folder in place.
        /// </summary>
        private static void DeleteTempDir(DirectoryInfo dir)
        {
            try
            {
                foreach (FileInfo file in dir.GetFiles("*", SearchOption.AllDirectories))
                    file.Attributes &= ~FileAttributes.ReadOnly;
                dir.Delete(true);
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
        }

        private void View(string fileToView)
        {

        }

        /// <summary>
        /// Downloads one entry to the folder and file name of its LocalPath and marks the copy
        /// read-only. A MultiSyncException returns false, while other exceptions propagate to the
        /// caller.
        /// </summary>
        private bool MyDownloadDelegate(EnhancedHierarchyItem ehi)
        {
            try
            {
                ehi.FileVersion.DownloadFileVersion(System.IO.Path.GetDirectoryName(ehi.LocalPath), System.IO.Path.GetFileName(ehi.LocalPath), VaultUtils.CommandMultiSiteSyncProvider);
                FileInfo localFileInfo = new FileInfo(ehi.LocalPath);
                if (localFileInfo.Exists)
                    localFileInfo.Attributes |= FileAttributes.ReadOnly;
                return true;
            }
            catch (MultiSyncException)
            {
                return false;
            }
        }
    }
}
