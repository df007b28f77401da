/*
 * Handles the edit command for drawings. It fetches and downloads dependents, checks the file out,
 * and opens it briefly through DwgDatabase to read its file type and owner-GUID flag. Files with
 * an owner GUID go straight to the shell. Otherwise each file type ranks the installed
 * applications; a matching product already running takes the file through COM automation, and
 * failing that a new process is started with a profile switch in front of the quoted path. When no
 * product is found the shell opens the file.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Management;                                    // System.Management.4.0.0.0.dll
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;

using Connectivity.Common;
using Connectivity.Explorer.Document;
using Connectivity.Common.Utils;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    /// <summary>
    /// This class provides the edit command  handler
    /// </summary>
    public class EditExtensionHandler : IEditExtensionHandler
    {
        /// <summary>
        /// Profile switches are prefixed to the quoted file path on the command line; the leading
        /// and trailing spaces keep them apart from the executable and the path.
        /// </summary>
        public const string ACE_PROFILE = " /p \"<<ACADE>>\" ";
        public const string ACM_PROFILE = " /p \"<<ACADMPP>>\" ";
        public const string MDT_PROFILE = " /p \"<<MCADPP>>\" ";
        public const string CIVIL3D_PROFILE = " /p \"<<Unnamed Profile>>\" ";
        public const string ACAD_PROFILE = " /p \"<<VANILLA>>\" ";

        // Instance variables
        private AcadApplication     m_acadApp = null;
        /// <summary>
        /// Reset from the opened file on every OnExecute and read only later in that same call.
        /// </summary>
        private bool                m_bHasOwnerId;
        /// <summary>
        /// Built on first use by FindProcess and reused for every later search.
        /// </summary>
        private ManagementObjectSearcher m_searcher = null;
        /// <summary>
        /// Process snapshot taken the first time the WMI search fails and reused on every later
        /// fallback, so processes started afterwards are not in it.
        /// </summary>
        private Process[]            m_acadProcesses = null;

        public EditExtensionHandler()
        {
        }

        /// <summary>
        /// Attaches to the AutoCAD instance registered as active and caches it while it stays
        /// reachable. Returns null when none is running or the attach fails, and a later call tries
        /// again.
        /// </summary>
        private AcadApplication App
        {
            // OnExecute reads App twice per open, and each read re-runs this check.
            get
            {
                // Test for this id an existing instance case
                if (m_acadApp != null)
                {
                    try
                    {
                        // Touch the cached instance to make sure it is still running.
                        bool visible = m_acadApp.Visible;
                        // Reading Visible throws once the COM server has gone away, so the catch
                        // drops the stale reference and a fresh attach is tried.
                        return m_acadApp;
                    }
                    catch
                    {
                        m_acadApp = null;
                    }
                }

                try
                {
                    // Lets see if there is already an instance running.
                    m_acadApp = (AcadApplication)System.Runtime.InteropServices.Marshal.GetActiveObject("AutoCAD.Application");

                    // Check to see if Acad is the minimized state.
                    if (m_acadApp.WindowState == AcWindowState.acMin)
                    {
                        // Restores a minimized window so the opened document can be seen.
                        m_acadApp.WindowState = AcWindowState.acNorm;
                    }

                    return m_acadApp;
                }
                catch
                {
                    m_acadApp = null;
                    return null;
                }
            }
        }

        public string GetEditorName()
        {
            // Localized display name for the editor, taken from the resource table.
            return Utilities.ResourceUtil.GetString("extHandlerEditACADDisplay");
        }

        #region Utility Methods
        /// <summary>
        /// Opens the file through its shell association with the "open" verb; no executable is
        /// chosen here.
        /// </summary>
        private void OpenFileUsingShell(string fileToEdit)
        {
            ProcessStartInfo info = new ProcessStartInfo();
            info.FileName = fileToEdit;
            info.Verb = "open";

            Process.Start(info);
        }

        /// <summary>
        /// This method is used to find a specific version of autocad based on having a path to the executable.
        /// </summary>
        /// <param name="usePath"></param>
        /// <returns></returns>
        private bool FindProcess(string usePath)
        {
            // Compares full executable paths ignoring case: WMI is tried first, a process-name
            // snapshot second, and false is returned when both fail.
            bool bIsFound = false;

            // executable path for autocad is not correct when the autocad process is evoked from a
            // different autocad frontend (see path = "C:\\Program Files\\Common Files\\Autodesk Shared\\CleanUp.exe")
            // therefore wrapped with try-catch.
            try
            {
                // The LIKE pattern matches any executable path ending in acad.exe, whatever folder
                // it is in.
                if (m_searcher == null)
                    m_searcher = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_Process WHERE ExecutablePath like '%acad.exe'");

                // Get all the acad processes that are running.
                foreach (ManagementObject obj in m_searcher.Get())
                {
                    // retrieve the exe for each process
                    string exePath = (string)obj["ExecutablePath"];

                    // strip off the exe part of it. - if the file does not exist too
                    FileInfo exFileInfo = new FileInfo(exePath);

                    // Only executables that still exist on disk are compared.
                    if (exFileInfo.Exists)
                    {
                        // see if it matches the version we are trying to open
                        if (String.Compare(exFileInfo.FullName, usePath, true) == 0)
                        {
                            bIsFound = true;
                            break;
                        }
                    }
                }
            }
            catch (Exception)
            {
                try
                {
                    if (m_acadProcesses == null)
                        m_acadProcesses = Process.GetProcessesByName("acad");

                    foreach (Process proc in m_acadProcesses)
                    {
                        // Reading MainModule can throw for processes that cannot be inspected or
                        // have exited; the inner catch then returns whatever was found so far.
                        if (String.Compare(proc.MainModule.FileName, usePath, true) == 0)
                        {
                            bIsFound = true;
                            break;
                        }
                    }
                }
                catch (Exception)
                {
                    return bIsFound;
                }
            }
            return bIsFound;
        }
        #endregion
        #region IEditExtensionHandler Members

        /// <summary>
        /// The steps run in order and each failure stops further work: dependents are fetched, then
        /// downloaded, and only then is the file checked out.
        /// </summary>
        void IEditExtensionHandler.OnExecute(EditCommandHelper editCmdHelper)
        {
            bool editRunning = editCmdHelper.GetDependents();
            if (!editRunning)
            {
                return;
            }

            editRunning = editCmdHelper.DownloadDependents();
            if (!editRunning)
            {
                return;
            }

            // Checkout comes before the type check, so a failure to read the file undoes it below.
            editCmdHelper.CheckoutEditFile();

            string fileToEdit = editCmdHelper.EditFileLocalPath;
            // An empty local path ends the command with the file still checked out and nothing
            // opened.
            if (fileToEdit != string.Empty)
            {
                DwgFileType fileType = DwgFileType.Acad;
                try
                {
                    // Opened only to read the file type and owner-GUID flag, then closed before
                    // any editor is launched; a DGN file reports Acad and no owner GUID.
                    DwgDatabase db = new DwgDatabase(fileToEdit, FileShare.ReadWrite);
                    fileType = db.GetDwgFileType();
                    m_bHasOwnerId = db.GetDwgHasOwnerGuid();
                    db.Close();
                }
                catch (System.Exception ex)
                {
                    CommonMessageBox.Show(ex);
                    // Undoes the checkout so a file that cannot be read does not stay checked out.
                    editCmdHelper.UndoCheckoutEditFile();
                    return;
                }

                // files with owner GUIDs can only be opened using the shell
                if (m_bHasOwnerId)
                {
                    OpenFileUsingShell(fileToEdit);
                    return;
                }

                // Quoted so a path containing spaces reaches the launched process as one argument.
                string        dwgToOpen    = "\"" + fileToEdit + "\"";
                // Each lookup returns null when the product is not found, which is what every
                // branch below tests.
                string        civil3dPath          = ApplicationLocations.GetAutoCADCivil3dPath();
                string        autocadElectricalPath= ApplicationLocations.GetAutoCADElectricalPath();
                string        autocadMechanicalPath= ApplicationLocations.GetAutoCADMechanicalPath();
                string        mdtPath              = ApplicationLocations.GetMechanicalDesktopPath();
                string        autocadPath          = ApplicationLocations.GetAutoCADPath();
                // Used only for plain drawings, when no standard AutoCAD path is found.
                string        searchAnyAcadPath    = ApplicationLocations.GetAnyAvailableAutoCADPath();

                // Each product case ranks executables. The matching product comes first with its
                // own profile and a running-instance check, and plain AutoCAD, without a profile,
                // is also checked for a running instance. Other products get ACAD_PROFILE and no
                // check, so they always start a new process.
                switch (fileType)
                {
                    // Any other file type leaves the switch with nothing opened.
                    default:
                        break;
                    case DwgFileType.Ace:
                        {
                            string exePath = null;
                            // Stays false for the fallback products, so those skip FindProcess and
                            // always launch a new process.
                            bool useDirectXcontrol = false;
                            string profileString = string.Empty;
                            if (autocadElectricalPath != null)
                            {
                                exePath = autocadElectricalPath;
                                profileString = ACE_PROFILE;
                                useDirectXcontrol = true;
                            }
                            else if (autocadPath != null)
                            {
                                exePath = autocadPath;
                                useDirectXcontrol = true;
                            }
                            else if (civil3dPath != null)
                            {
                                exePath = civil3dPath;
                                profileString = ACAD_PROFILE;
                            }
                            else if (mdtPath != null)
                            {
                                exePath = mdtPath;
                                profileString = ACAD_PROFILE;
                            }
                            else if (autocadMechanicalPath != null)
                            {
                                exePath = autocadMechanicalPath;
                                profileString = ACAD_PROFILE;
                            }
                            if (exePath != null)
                            {
                                bool bFoundProcess = false;

                                if (useDirectXcontrol)
                                    bFoundProcess = FindProcess(exePath);

                                // A matching process was found, so the file goes to the active
                                // instance through COM; if attaching fails, Process.Start on the
                                // file path uses its shell association instead.
                                if (bFoundProcess)
                                {
                                    if (App != null)
                                    {
                                        App.Documents.Open(fileToEdit, false, null);
                                    }
                                    else
                                    {
                                        Process.Start(fileToEdit);
                                    }
                                    return;
                                }

                                // With Electrical found, this gives the ACE_PROFILE switch
                                // followed by the quoted path, for example ` /p "<<ACADE>>"
                                // "x.dwg"`; with plain AutoCAD the profile is empty and only the
                                // quoted path is passed.
                                string exeString = profileString + dwgToOpen;
                                Process.Start(exePath, exeString);
                                return;
                            }
                            else
                            {
                                // None of the five products is installed, so the shell association
                                // decides.
                                OpenFileUsingShell(fileToEdit);
                                return;
                            }
                        }
                    // Order: Civil 3D with CIVIL3D_PROFILE, then plain AutoCAD, then Electrical,
                    // MDT and Mechanical, each of the last three with ACAD_PROFILE.
                    case DwgFileType.Civil3d:
                        {
                            string exePath = null;
                            bool useDirectXcontrol = false;
                            string profileString = string.Empty;
                            if (civil3dPath != null)
                            {
                                exePath = civil3dPath;
                                profileString = CIVIL3D_PROFILE;
                                useDirectXcontrol = true;
                            }
                            else if (autocadPath != null)
                            {
                                exePath = autocadPath;
                                useDirectXcontrol = true;
                            }
                            else if (autocadElectricalPath != null)
                            {
                                exePath = autocadElectricalPath;
                                profileString = ACAD_PROFILE;
                            }
                            else if (mdtPath != null)
                            {
                                exePath = mdtPath;
                                profileString = ACAD_PROFILE;
                            }
                            else if (autocadMechanicalPath != null)
                            {
                                exePath = autocadMechanicalPath;
                                profileString = ACAD_PROFILE;
                            }
                            if (exePath != null)
                            {
                                bool bFoundProcess = false;

                                if (useDirectXcontrol)
                                    bFoundProcess = FindProcess(exePath);

                                if (bFoundProcess)
                                {
                                    if (App != null)
                                    {
                                        App.Documents.Open(fileToEdit, false, null);
                                    }
                                    else
                                    {
                                        Process.Start(fileToEdit);
                                    }
                                    return;
                                }

                                string exeString = profileString + dwgToOpen;
                                Process.Start(exePath, exeString);
                                return;
                            }
                            else
                            {
                                OpenFileUsingShell(fileToEdit);
                                return;
                            }
                        }
                    // Order: Mechanical with ACM_PROFILE, then MDT, also with ACM_PROFILE but
                    // without a running-instance check, then plain AutoCAD, then Electrical and
                    // Civil 3D with ACAD_PROFILE.
                    case DwgFileType.Acm:
                        {
                            string exePath = null;
                            string profileString = string.Empty;
                            bool useDirectXcontrol = false;
                            if (autocadMechanicalPath != null)
                            {
                                exePath = autocadMechanicalPath;
                                profileString = ACM_PROFILE;
                                useDirectXcontrol = true;
                            }
                            else if (mdtPath != null)
                            {
                                exePath = mdtPath;
                                profileString = ACM_PROFILE;
                            }
                            else if (autocadPath != null)
                            {
                                exePath = autocadPath;
                                useDirectXcontrol = true;
                            }
                            else if (autocadElectricalPath != null)
                            {
                                exePath = autocadElectricalPath;
                                profileString = ACAD_PROFILE;
                            }
                            else if (civil3dPath != null)
                            {
                                exePath = civil3dPath;
                                profileString = ACAD_PROFILE;
                            }
                            if (exePath != null)
                            {
                                bool bFoundProcess = false;
                                if (useDirectXcontrol)
                                    bFoundProcess = FindProcess(exePath);
                                if (bFoundProcess)
                                {
                                    if (App != null)
                                    {
                                        App.Documents.Open(fileToEdit, false, null);
                                    }
                                    else
                                    {
                                        Process.Start(fileToEdit);
                                    }
                                    return;
                                }
                                string exeString = profileString + dwgToOpen;
                                Process.Start(exePath, exeString);
                                return;
                            }
                            else
                            {
                                OpenFileUsingShell(fileToEdit);
                                return;
                            }
                        }
                    // Order: MDT with MDT_PROFILE, then plain AutoCAD, then Electrical, Mechanical
                    // and Civil 3D with ACAD_PROFILE.
                    case DwgFileType.Mdt:
                        {
                            string exePath = null;
                            bool useDirectXcontrol = false;
                            string profileString = string.Empty;
                            if (mdtPath != null)
                            {
                                exePath = mdtPath;
                                profileString = MDT_PROFILE;
                                useDirectXcontrol = true;
                            }
                            else if (autocadPath != null)
                            {
                                exePath = autocadPath;
                                useDirectXcontrol = true;
                            }
                            else if (autocadElectricalPath != null)
                            {
                                exePath = autocadElectricalPath;
                                profileString = ACAD_PROFILE;
                            }
                            else if (autocadMechanicalPath != null)
                            {
                                exePath = autocadMechanicalPath;
                                profileString = ACAD_PROFILE;
                            }
                            else if (civil3dPath != null)
                            {
                                exePath = civil3dPath;
                                profileString = ACAD_PROFILE;
                            }
                            if (exePath != null)
                            {
                                bool bFoundProcess = false;
                                if (useDirectXcontrol)
                                    bFoundProcess = FindProcess(exePath);
                                if (bFoundProcess)
                                {
                                    if (App != null)
                                    {
                                        App.Documents.Open(fileToEdit, false, null);
                                    }
                                    else
                                    {
                                        Process.Start(fileToEdit);
                                    }
                                    return;
                                }
                                string exeString = profileString + dwgToOpen;
                                Process.Start(exePath, exeString);
                                return;
                            }
                            else
                            {
                                OpenFileUsingShell(fileToEdit);
                                return;
                            }
                        }
                    // Plain drawings check for a running instance whichever executable is chosen.
                    case DwgFileType.Acad:
                        {
                            string exePath = null;
                            string profileString = string.Empty;
                            bool useDirectXcontrol = true;
                            if (autocadPath != null)
                            {
                                exePath = autocadPath;
                            }
                            else if (searchAnyAcadPath != null)
                            {
                                exePath = searchAnyAcadPath;
                                // If the fallback path is one of the product executables, for
                                // example the Civil 3D path, the plain profile is forced;
                                // comparing against a product path that is null never matches,
                                // because a non-null string sorts after null.
                                if (String.Compare(exePath, autocadElectricalPath, true) == 0 ||
                                    String.Compare(exePath, autocadMechanicalPath, true) == 0 ||
                                    String.Compare(exePath, mdtPath, true) == 0 ||
                                    String.Compare(exePath, civil3dPath, true) == 0)
                                {
                                    profileString = ACAD_PROFILE;
                                }
                            }

                            // Null only when neither the AutoCAD path nor any fallback was found.
                            if (exePath != null)
                            {
                                bool bFoundProcess = false;
                                if (useDirectXcontrol)
                                    bFoundProcess = FindProcess(exePath);
                                if (bFoundProcess)
                                {
                                    if (App != null)
                                    {
                                        App.Documents.Open(fileToEdit, false, null);
                                    }
                                    else
                                    {
                                        Process.Start(fileToEdit);
                                    }
                                    return;
                                }
                                string exeString = profileString + dwgToOpen;
                                Process.Start(exePath, exeString);
                                return;
                            }
                            else
                            {
                                OpenFileUsingShell(fileToEdit);
                                return;
                            }
                        }
                }
            }
        }

        #endregion
    }
}
