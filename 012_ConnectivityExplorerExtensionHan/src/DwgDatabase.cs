/*
 * Wraps a native drawing library, reached through P/Invoke, that opens one drawing per instance
 * and edits its references and properties through an opaque handle. A static flag starts the
 * native host once per process and stops it when the WinForms application exits. Each constructor
 * starts the host, then opens the file: DWG files get a handle and DGN files are only flagged.
 * Instance methods act only while a handle is held and otherwise return a default. Callers
 * construct, query or edit, optionally Save or SaveAs, then Close to release the handle and unload
 * any reference DLLs this instance loaded.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Connectivity.Common;
using PathUtils = Connectivity.Common.Utils.Path;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    /// <summary>
    /// Helper class to edit AutoCAD dwgs
    /// </summary>
    public sealed class DwgDatabase
    {
        /// <summary>
        /// Shared by every instance: InitializeHost runs only while this is false, and
        /// UnInitializeDbx sets it back so a later InitializeDbx starts the host again.
        /// </summary>
        private static bool m_bHostInitialized = false;

        /// <summary>
        /// Native database handle; zero means nothing is open, which is the case for DGN files,
        /// files that are neither DWG nor DGN, and closed instances, and every wrapper method
        /// checks it first.
        /// </summary>
        private IntPtr m_db = IntPtr.Zero;
        /// <summary>
        /// Path the database was opened from; Save writes back to it, and NewRepairRelativePaths
        /// passes it to the native engine as the new parent file name.
        /// </summary>
        private string m_fileName = string.Empty;
        /// <summary>
        /// True only when this instance loaded the reference-update DLLs, so Close unloads them
        /// only in that case.
        /// </summary>
        private bool m_refDllsLoaded;
        /// <summary>
        /// Set by the repair and xref-removal methods and never cleared; the property-update
        /// methods and Save leave it unchanged.
        /// </summary>
        private bool m_bIsEdited;
        /// <summary>
        /// Set instead of opening a handle, so DGN instances keep m_db at zero yet still pass
        /// NewRepairRelativePaths and count as a supported version.
        /// </summary>
        private bool m_bIsDgnFile;
        /// <summary>
        /// Extensions NewRepairRelativePaths treats as image references, selecting
        /// FileExtType.Image.
        /// </summary>
        private static readonly string[] ImageFileExtensions =
           {  ".bmp", ".rle", ".dib", ".rst",
              ".gp4", ".mil", ".cal", ".cg4",
              ".flc", ".fli",
              ".bil", ".gif", ".ig4",
              ".igs", ".jpg",
              ".pcx", ".pct", ".png",
              ".rlc", ".tga", ".tif", ".tiff"
           };

        #region Entry Points in the managed DLL

        /// <summary>
        /// Every native entry point takes its strings as UTF-16 (CharSet.Unicode), and most act on
        /// the handle returned by Open.
        /// </summary>
        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern void InitializeHost();

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern void UnInitializeHost();

        /// <summary>
        /// Returns a zero handle on failure and reports the reason in errorStatus; openMode
        /// receives the FileShare value cast to int.
        /// </summary>
        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr Open(string fullFileName, int openMode, out int errorStatus);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        public static extern bool LoadDllsToUpdateRefs();
        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        public static extern void UnloadUpdateRefDlls();

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool CheckForAcadEBlock(IntPtr db);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern void RepairRelativePaths(IntPtr db, string oldChildFileName, string newChildFileName);

        /// <summary>
        /// Returns whether the paths were repaired and separately reports through bDbEdited whether
        /// the database was changed.
        /// </summary>
        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool FixPathsUsingDbxEngine(IntPtr db, string oldParentFileName, string newParentFileName, string oldChildFileName, string newChildFileName, int extType, ref bool bDbEdited);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool RemoveXrefBlock(IntPtr db, string childFileName);

        /// <summary>
        /// The int result is cast straight to DwgFileType by the wrapper.
        /// </summary>
        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern int GetDwgFileType(IntPtr db);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool IsSupportedFileVersion(IntPtr db);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern void Save(IntPtr db, string fullFileName, bool bSaveToLatestVer);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern void Close(IntPtr db);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool UpdateProperty(IntPtr db, string blockName, string propertyName, string updateValue, bool prompt);

        /// <summary>
        /// pInfo is the pointer obtained from GetSummaryInfo for the same handle.
        /// </summary>
        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool UpdateSummaryProperty(IntPtr db, IntPtr pInfo, string propertyId, string updateValue);


        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool UpdateCustomProperty(IntPtr db, IntPtr pInfo, string propertyId, string updateValue);
        
        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool UpdateDwgHeaderProperty(IntPtr db, string propertyId, string updateValue);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr GetSummaryInfo(IntPtr db);

        [DllImport("DwgLibrary.dll", CharSet = CharSet.Unicode)]
        private static extern bool GetDwgHasOwnerGuid(IntPtr db);
        #endregion

        #region Constructors, Destructor

        /// <summary>
        /// constructors
        /// </summary>        
        public DwgDatabase(string dwgFileName)
        {
            // Defaults to FileShare.ReadWrite.
            InitializeDatabase(dwgFileName, FileShare.ReadWrite);
        }
        /// <summary>
        /// constructors
        /// </summary>        
        public DwgDatabase(string dwgFileName, FileShare fileShare)
        {
            InitializeDatabase(dwgFileName, fileShare);
        }

        /// <summary>
        /// constructors
        /// </summary>        
        public DwgDatabase(string dwgFileName, FileShare fileShare, out int errorStatus)
        {
            // A failed open throws from the constructor, so the caller only reads errorStatus
            // after construction succeeds.
            InitializeDatabase(dwgFileName, fileShare, out errorStatus);
        }
        #endregion

        /// <summary>
        /// Starts the native host once and registers for application exit so it is stopped then.
        /// Any exception is shown in a message box and swallowed, leaving the flag false so the
        /// next call tries again.
        /// </summary>
        public static void InitializeDbx()
        {
            try
            {
                if (!m_bHostInitialized)
                {
                    InitializeHost();
                    // Registered inside the guard, so one handler is added per start of the host.
                    System.Windows.Forms.Application.ApplicationExit += new EventHandler(OnApplicationExit);
                    m_bHostInitialized = true;
                }
            }
            catch (Exception ex)
            {
                CommonMessageBox.Show(ex);
            }
        }

        /// <summary>
        /// Stops the host when the WinForms application exits.
        /// </summary>
        private static void OnApplicationExit(object sender, EventArgs e)
        {
            UnInitializeDbx();
        }

        /// <summary>
        /// Can be called directly; the flag makes a second call a no-op, and a later InitializeDbx
        /// restarts the host and adds another exit handler.
        /// </summary>
        public static void UnInitializeDbx()
        {
            if (m_bHostInitialized)
            {
                UnInitializeHost();
                m_bHostInitialized = false;
            }
        }

        #region Common methods
        /// <summary>
        /// Overload for callers that do not need the native error status.
        /// </summary>
        private void InitializeDatabase(string dwgFileName, FileShare fileShare)
        {
            int errorStatus;
            InitializeDatabase(dwgFileName, fileShare, out errorStatus);
        }
        private void InitializeDatabase(string dwgFileName, FileShare fileShare, out int errorStatus)
        {
            // Stays 0 for DGN files and for files that are neither DWG nor DGN, since neither path
            // calls Open.
            errorStatus = 0;

            // The host must be running before Open is called.
            InitializeDbx();

            m_fileName = dwgFileName;
            // DGN files get no native handle; only the name and the flag are recorded.
            if( FixReferenceUtils.IsDgnFile( dwgFileName ) )
            {
                m_bIsDgnFile = true;
                return;
            }
            // open up the autocad file
            if( FixReferenceUtils.IsDwgFile( dwgFileName ) )
            {
                // Files failing both extension checks are left unopened with no error, so every
                // later call returns its default.
                m_db = Open(m_fileName, (int)fileShare, out errorStatus);

                if (m_db == IntPtr.Zero)
                {
                    // A password-protected file gets its own localized message; every other
                    // failure gets the generic open-failure message.
                    if (errorStatus == (int)ObjectDbxErrors.FileIsProtectedByPassword)
                    {
                        Exception ex = new Exception(Utilities.ResourceUtil.GetString("FileIsProtectedByPassword"));
                        throw ex;
                    }
                    else
                    {
                        Exception ex = new Exception(Utilities.ResourceUtil.GetString("ObjectDbxOpenFailure"));
                        throw ex;
                    }
                }
            }
        }
        /// <summary>
        /// Close the database
        /// </summary>
        public void Close()
        {
            // close the database and in the dll
            // if it has already been cleared then this wont do anything
            if (m_db != IntPtr.Zero)
            {
                // The handle is zeroed after closing, so a second Close does nothing, and the
                // reference DLLs are unloaded only on the close that actually released a handle.
                Close(m_db);
                m_db = IntPtr.Zero;

                if (m_refDllsLoaded)
                {
                    UnloadUpdateRefDlls();
                    m_refDllsLoaded = false;
                }
            }
        }

        /// <summary>
        /// Repair the relative path
        /// </summary>
        /// <param name="childFileName"></param>
        public bool RepairRelativePaths(string oldChildFileName, string newChildFileName)
        {
            // call managed dll
            if (m_db != IntPtr.Zero)
            {
                // Load all the up dated reference dlls
                if (m_refDllsLoaded == false)
                {
                    // One load attempt per call until it succeeds; if it fails the flag stays
                    // false and the repair below still runs.
                    if (LoadDllsToUpdateRefs())
                        m_refDllsLoaded = true;
                }
                // The native call returns nothing, so any call made with an open handle is marked
                // edited and reported as repaired.
                RepairRelativePaths(m_db, oldChildFileName, newChildFileName);
                m_bIsEdited = true;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Repairs relative paths for AutoCad databases using the DBX engine.
        /// </summary>
        /// <param name="oldChildFileName"></param>
        /// <param name="newChildFileName"></param>
        public bool NewRepairRelativePaths(string oldParentFileName, string oldChildFileName, string newChildFileName)
        {
            // Stays false unless the native engine reports a change, so IsEdited is set only when
            // something actually changed.
            bool bDatabaseEdited = false;
            bool wasRepaired = false;
            // DGN parents pass this check with m_db still zero, and that zero handle is handed to
            // the native engine.
            if (m_db != IntPtr.Zero || m_bIsDgnFile)
            {
                FileExtType extType;

                // Figure out what type of xref file we have.
                string childExt = Path.GetExtension(oldChildFileName);
                // Extension match ignores case: "Site.DWG" gives Xref, a ".dwf" child gives Dwf,
                // and a ".txt" child returns false before any DLLs are loaded.
                if (String.Compare(childExt, ".dwg", true) == 0)
                {
                    extType = FileExtType.Xref;
                }
                else if (String.Compare(childExt, ".dwf", true) == 0)
                {
                    extType = FileExtType.Dwf;
                }
                else if (String.Compare(childExt, ".dgn", true) == 0)
                {
                    extType = FileExtType.Dgn;
                }
                else if (PathUtils.HasExtension(oldChildFileName, ImageFileExtensions))
                {
                    extType = FileExtType.Image;
                }
                else
                {
                    return wasRepaired;
                }

                // Load all the up dated reference dlls
                if (m_refDllsLoaded == false)
                {
                    if (LoadDllsToUpdateRefs())
                        m_refDllsLoaded = true;
                }

                // The caller supplies the old parent name, while the new parent name is always the
                // file this instance opened.
                wasRepaired = FixPathsUsingDbxEngine(m_db, oldParentFileName, m_fileName, oldChildFileName, newChildFileName, (int)extType, ref bDatabaseEdited);

                // Only ever switches the edit flag on; a call that changes nothing leaves an
                // earlier true in place.
                if (bDatabaseEdited)
                {
                    m_bIsEdited = true;
                }
            }
            return wasRepaired;
        }

        public bool IsEdited
        {
            get { return m_bIsEdited; }
        }

        public bool IsDgnFile
        {
            get { return m_bIsDgnFile; }
        }
        /// <summary>
        /// Saves the database
        /// </summary>
        public void Save( bool bSaveToLatestVer )
        {
            // Writes back to the opened path and does nothing for DGN or closed instances; the
            // edit flag is not cleared.
            if (m_db != IntPtr.Zero)
            {
                Save(m_db, m_fileName, bSaveToLatestVer);
            }
        }
        /// <summary>
        /// Saves the database to the given file
        /// </summary>
        /// <param name="fullFileName"></param>
        public void SaveAs(string fullFileName, bool bSaveToLatestVer)
        {
            if (m_db != IntPtr.Zero)
            {
                // Writes to the given path but keeps m_fileName, so a later Save still targets the
                // original file.
                Save(m_db, fullFileName, bSaveToLatestVer);
            }
        }


        /// <summary>
        /// Remove the xref block
        /// </summary>
        public bool RemoveXrefBlock(string childFile)
        {
            if (m_db != IntPtr.Zero)
            {
                // Only a successful removal marks the database edited.
                if (RemoveXrefBlock(m_db, childFile) == true)
                {
                    m_bIsEdited = true;
                    return true;
                }
            }

            return false;
        }

        public bool CheckForAcadEBlock()
        {
            if (m_db != IntPtr.Zero)
            {
                // Returns false whenever no handle is open.
                return CheckForAcadEBlock(m_db);
            }
            return false;
        }

        /// <summary>
        /// Returns the DWG file type.
        /// </summary>
        /// <returns></returns>
        public DwgFileType GetDwgFileType()
        {
            // Without a handle (DGN, unopened or closed) the result is Acad.
            DwgFileType retVal = DwgFileType.Acad;

            if (m_db != IntPtr.Zero)
            {
                retVal = (DwgFileType)GetDwgFileType(m_db);
            }

            return retVal;
        }

        /// <summary>
        /// Returns whether or not the DWG file version is supported.
        /// </summary>
        /// <returns></returns>
        public bool IsSupportedFileVersion()
        {
            // An open DWG defers to the native version check; DGN counts as supported; anything
            // else is unsupported.
            if (m_db != IntPtr.Zero)
            {
                return IsSupportedFileVersion(m_db);
            }

            if ( m_bIsDgnFile )
            {
                return true;
            }
 
            return false;
        }

        /// <summary>
        /// Update properties
        /// </summary>
        /// <param name="blockName"></param>
        /// <param name="propertyName"></param>
        /// <param name="updateValue"></param>
        /// <param name="prompt"></param>
        /// <returns></returns>
        public bool UpdateProperty(string blockName, string propertyName, string updateValue, bool prompt)
        {
            if (m_db != IntPtr.Zero)
            {
                // Unlike the repair methods, a successful update does not set IsEdited.
                return UpdateProperty(m_db, blockName, propertyName, updateValue, prompt);
            }
            return false;
        }
        /// <summary>
        /// Updates summary property for  dwg file
        /// </summary>
        /// <param name="propertyId"></param>
        /// <param name="updateValue"></param>
        /// <returns></returns>
        public bool UpdateSummaryProperty(string propertyId, string updateValue)
        {
            if (m_db != IntPtr.Zero)
            {
                // Summary info is fetched again on every call and passed with the same handle.
                IntPtr pInfo = GetSummaryInfo(m_db);
                return UpdateSummaryProperty(m_db, pInfo, propertyId, updateValue);
            }
            return false;
        }
        /// <summary>
        /// Updates custom property for the dwg file
        /// </summary>
        /// <param name="propertyId"></param>
        /// <param name="updateValue"></param>
        /// <returns></returns>
        public bool UpdateCustomProperty(string propertyId, string updateValue)
        {
            if (m_db != IntPtr.Zero)
            {
                // Custom properties use the same summary-info pointer as summary properties.
                IntPtr pInfo = GetSummaryInfo(m_db);
                return UpdateCustomProperty(m_db, pInfo, propertyId, updateValue);
            }
            return false;
        }
        /// <summary>
        /// Updates the database header variable strings like the GUID strings are updated
        /// </summary>
        /// <param name="propertyId"></param>
        /// <param name="updateValue"></param>
        /// <returns></returns>
        public bool UpdateDwgHeaderProperty(string propertyId, string updateValue)
        {
            if (m_db != IntPtr.Zero)
            {
                // Returns false without a handle; IsEdited is not touched.
                return UpdateDwgHeaderProperty(m_db, propertyId, updateValue);
            }
            return false;
        }
        #endregion

        public bool GetDwgHasOwnerGuid()
        {
            if (m_db != IntPtr.Zero)
            {
                // Returns false without a handle, so DGN files never report an owner GUID.
                return GetDwgHasOwnerGuid(m_db);
            }
            return false;
        }
    }
}
