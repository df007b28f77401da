using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	public class ApplicationLocations
	{
        #region "Inventor Apprentice Version"

        /// <summary>
        /// Zero marks "not read yet". The value is cached for the life of the process after the
        /// first read, which creates a temporary server.
        /// </summary>
        private static long inventorVersion = 0;

        public static long Version
        {
            get
            {
                //Initializes Apprentice to get the Inventor version.
                if (inventorVersion == 0)
                {
                    using (Apprentice apprentice = new Apprentice())
                    {
                        inventorVersion = apprentice.InventorVersion;
                    }
                }

                return inventorVersion;
            }
        }

        #endregion

        #region "Inventor Applications Locations"

        /// <summary>
        /// Returns null when the registry entry or its folder cannot be found.
        /// </summary>
        public static string GetInventorViewerPath()
        {
            string inventorDirectoryPath = GetInventorBinDirPath();

            if (inventorDirectoryPath != null)
                return inventorDirectoryPath + @"\InventorView.exe";
            else
                return null;
        }

        public static string GetInventorProjectEditorPath()
        {
            string inventorDirectoryPath = GetInventorBinDirPath();

            if (inventorDirectoryPath != null)
                return inventorDirectoryPath + @"\Ipj.exe";
            else
                return null;
        }

        #endregion

        #region "Volo View Application Locations"

        public static string GetVoloViewerPath()
        {
            string voloViewerDirectoryPath = GetVoloViewerBinDirPath();

            if (voloViewerDirectoryPath != null)
                return voloViewerDirectoryPath + @"\VoloView.exe";
            else
                return null;
        }

        #endregion

        /// <summary>
        /// Gets the path to the Volo View bin directory (by looking at the registry for VoloView).
        /// </summary>
        private static string GetVoloViewerBinDirPath()
        {
            // A missing key or value throws inside the try, so null is returned instead.
            try
            {
                //gets the location of VoloView from the registry
                string regKey = @"Software\Autodesk\Volo View\Installed";
                RegistryKey localMachine = Registry.LocalMachine;
                RegistryKey current = localMachine.OpenSubKey(regKey);
                string location = (string) current.GetValue("Location");
                int lastSlash = location.LastIndexOf("\\");
                if (lastSlash != -1)
                    return location.Substring(0, lastSlash);
                else
                    return null;
            }
            catch
            {
                return null;
            }
        }


        /// <summary>
        /// Gets the path to the Inventor bin directory (by looking at the registry for Inventor).
        /// </summary>
        private static string GetInventorBinDirPath()
        {
            try
            {
                //gets the location of inventor from the registry
                string regKey = @"Software\Autodesk\Inventor\Current Version";
                RegistryKey localMachine = Registry.LocalMachine;
                RegistryKey current = localMachine.OpenSubKey(regKey);
                string location = (string)current.GetValue("Executable");
                int lastSlash = location.LastIndexOf("\\");
                if (lastSlash != -1)
                    return location.Substring(0, lastSlash);
                else
                    return null;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Unlike the lookups above, this reads the current user's hive; with no host run yet
        /// (no key or no value) it gives an empty path.
        /// </summary>
        public static string GetLastRunInventorPath()
        {
            //gets the location of inventor from the registry
            string regKey = @"Software\Autodesk\Inventor\Current Version";
            RegistryKey currentUser = Registry.CurrentUser;
            RegistryKey current = currentUser.OpenSubKey(regKey);
            return current == null ? string.Empty : (string)current.GetValue("Executable", string.Empty);
        }
    }
}
