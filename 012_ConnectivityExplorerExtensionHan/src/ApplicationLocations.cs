/*
 * Finds where applications are installed by reading subkeys under HKEY_LOCAL_MACHINE. Each public
 * method builds a Hashtable that maps a registry root or release name to one or more subkey-name
 * prefixes, then hands it to a search helper. Both helpers end in
 * GetAppPathByRootNameAndSubKeyStarts, which scans the children of one root for a name starting
 * with a prefix and returns that child's "Location" value. The first match ends the search and the
 * executable name is appended to the folder. Null comes back when nothing matches.
 */
using System;
using System.Collections;
using Microsoft.Win32;

// To get the installation path for a particular AutoCAD version, 
// follow the format:
//     string AcadPath = ApplicationLocations.GetAutoCADPath();

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    /// <summary>
    /// Get application locations.
    /// </summary>
    public class ApplicationLocations
    {
        /// <summary>
        /// Tries the four viewer roots in the map first and appends DWGViewr.exe to a found folder.
        /// Only when none of them yields a Location does it search the R1 root again with a
        /// different prefix, and then it appends view.exe instead. Hashtable enumeration does not
        /// follow the Add order, so which of the four roots is probed first is not fixed.
        /// </summary>
        public static string GetDwgViewerPath()
        {
            Hashtable releaseMap = new Hashtable(3);
            releaseMap.Add(@"Software\Autodesk\Dwg TrueView\R4\", new string[] { "DWGVIEWR-6001:" });
            releaseMap.Add(@"Software\Autodesk\Dwg TrueView\R3\", new string[] { "DWGVIEWR-5001:" });
            releaseMap.Add(@"Software\Autodesk\Dwg TrueView\R2\", new string[] { "DWGV-4001:" });
            releaseMap.Add(@"Software\Autodesk\Autodesk DWG Viewer\R1", new string[] { "DWGV-4001:" });
            string DwgViewerPath = GetDwgViewerPathBySubKeyStarts(releaseMap);
            if (DwgViewerPath != null) return DwgViewerPath + "\\DWGViewr.exe";

            DwgViewerPath = GetAppPathByRootNameAndSubKeyStarts(@"Software\Autodesk\Autodesk DWG Viewer\R1", "view-301:");
            if (DwgViewerPath != null) return DwgViewerPath + "\\view.exe";

            return null;
        }

        /// <summary>
        /// Tries every prefix listed for a root before moving to the next root, and stops at the
        /// first non-null Location. An empty map or no match at all returns null.
        /// </summary>
        private static string GetDwgViewerPathBySubKeyStarts(Hashtable releaseMap)
        {
            string appPath = null;
            foreach (string subKeyRootName in releaseMap.Keys)
            {
                string[] subKeyStarts = releaseMap[subKeyRootName] as string[];
                foreach (string subKeyStart in subKeyStarts) 
                {
                    appPath = GetAppPathByRootNameAndSubKeyStarts(subKeyRootName, subKeyStart);
                    if (appPath != null)
                        break;
                }
                if (appPath != null)
                    break;
            }
            return appPath;
        }

        /// <summary>
        /// Opens subKeyRootName under HKEY_LOCAL_MACHINE and walks its child keys. A child whose
        /// name starts with subKeyStartsWith, ignoring case under the invariant culture, is opened
        /// and its "Location" value is read. Example: with prefix "ACAD-5001:" a child named
        /// "acad-5001:x" matches.
        /// </summary>
        private static string GetAppPathByRootNameAndSubKeyStarts(string subKeyRootName, string subKeyStartsWith)
        {
            string appPath = null;
            RegistryKey localMachine = Registry.LocalMachine;
            RegistryKey rootKey = localMachine.OpenSubKey(subKeyRootName);
            // A missing root, or a root with no children, gives null without any scan.
            if (rootKey == null)
                return null;
            string[] subKeys = rootKey.GetSubKeyNames();
            if (subKeys == null || subKeys.Length == 0)
                return null;

            foreach(string subKey in subKeys) 
            {
                if (subKey.StartsWith(subKeyStartsWith, true,
                    System.Globalization.CultureInfo.InvariantCulture))
                {
                    RegistryKey AcadKey;
                    try
                    {
                        AcadKey = rootKey.OpenSubKey(subKey);
                        appPath = (string)AcadKey.GetValue("Location");
                    }
                    catch
                    {
                        // Any exception while opening or reading skips this child and keeps
                        // scanning, such as a null key from OpenSubKey or a Location value that is
                        // not a string.
                        appPath = null;
                        continue;
                    }
                    // A matching child without a Location value yields null, and the scan goes on
                    // to later children.
                    if (appPath != null)
                        break;
                }
            }
            return appPath;
        }


        /// <summary>
        /// Scans the children of Software\Autodesk\AutoCAD from the last array element to the
        /// first. For each release folder name, it tries the prefixes of every map entry whose
        /// release name is at or below that folder name by string CompareTo, and always those of
        /// the R15.0 entry. Example: folder "R17.0" skips "R17.1", which compares higher, but tries
        /// "R17.0", "R16.2" and "R15.0"; folder "R14.0" tries only "R15.0".
        /// </summary>
        private static string GetAutoCADPathBySubKeyStarts(Hashtable releaseMap)
        {
            string appPath = null;
            RegistryKey localMachine = Registry.LocalMachine;
            RegistryKey rootKey = localMachine.OpenSubKey(@"Software\Autodesk\AutoCAD");
            if (rootKey == null)
                return null;
            string[] subKeys = rootKey.GetSubKeyNames();
            if (subKeys == null || subKeys.Length == 0)
                return null;

            for (int i=subKeys.Length; i>0; i--) 
            {
                string subKey = subKeys[i-1];

                string releaseSubKeyName = @"Software\Autodesk\AutoCAD\" + subKey;
                foreach (string releaseSubKey in releaseMap.Keys)
                {
                    if ((subKey.CompareTo(releaseSubKey) >= 0) ||
                        (releaseSubKey.CompareTo("R15.0") == 0))
                    {
                        string[] subKeysStarts = releaseMap[releaseSubKey] as string[];
                        foreach(string subKeyStart in subKeysStarts)
                        {
                            appPath = GetAppPathByRootNameAndSubKeyStarts(releaseSubKeyName, subKeyStart);
                            if (appPath != null)
                                break;
                        }
                        if (appPath != null)
                            break;
                    }
                }
                if (appPath != null)
                    break;
            }
            // Only a found folder gets acad.exe appended, so null still means no match.
            if (appPath != null)
                appPath += @"\acad.exe";

            return appPath;
        }

        public static string GetAutoCADCivil3dPath()
        {
            Hashtable releaseMap = new Hashtable();
            releaseMap.Add("R17.1", new string[] {"ACAD-6000:"});
            releaseMap.Add("R17.0", new string[] { "ACAD-5000:" });
            releaseMap.Add("R16.2", new string[] { "ACAD-4000:" });
            releaseMap.Add("R15.0", new string[] { "ACAD-300:" });
            string acadPath = GetAutoCADPathBySubKeyStarts(releaseMap);

            return acadPath;
        }

        public static string GetAutoCADElectricalPath()
        {
            Hashtable releaseMap = new Hashtable();
            releaseMap.Add("R17.1", new string[] { "ACAD-6007:" });
            releaseMap.Add("R17.0", new string[] { "ACAD-5007:" });
            releaseMap.Add("R16.2", new string[] { "ACAD-4007:" });
            releaseMap.Add("R15.0", new string[] { "ACAD-307:" });
            string acadPath = GetAutoCADPathBySubKeyStarts(releaseMap);

            return acadPath;
        }

        public static string GetAutoCADMechanicalPath()
        {
            Hashtable releaseMap = new Hashtable();
            // Prefixes are tried in array order, and each prefix scans all children of the release
            // folder before the next is tried. So when several product entries share a release
            // folder, the first listed prefix wins.
            releaseMap.Add("R17.1", new string[] { "ACAD-6005:", "ACAD-6013:", "ACAD-6003:" });
            releaseMap.Add("R17.0", new string[] { "ACAD-5005:", "ACAD-5013:", "ACAD-5003:" });
            releaseMap.Add("R16.2", new string[] { "ACAD-4005:", "ACAD-4013:", "ACAD-4003:" });
            releaseMap.Add("R15.0", new string[] { "ACAD-305:" , "ACAD-313:" , "ACAD-303:" });
            string acadPath = GetAutoCADPathBySubKeyStarts(releaseMap);

            return acadPath;
        }

        public static string GetMechanicalDesktopPath()
        {
            Hashtable releaseMap = new Hashtable();
            releaseMap.Add("R17.1", new string[] { "ACAD-6013:", "ACAD-6003:" });
            releaseMap.Add("R17.0", new string[] { "ACAD-5013:", "ACAD-5003:" });
            releaseMap.Add("R16.2", new string[] { "ACAD-4013:", "ACAD-4003:" });
            releaseMap.Add("R15.0", new string[] { "ACAD-313:", "ACAD-303:" });
            string acadPath = GetAutoCADPathBySubKeyStarts(releaseMap);

            return acadPath;
        }


        public static string GetAutoCADPath()
        {
            Hashtable releaseMap = new Hashtable();
            releaseMap.Add("R17.1", new string[] { "ACAD-6001:" });
            releaseMap.Add("R17.0", new string[] { "ACAD-5001:" });
            releaseMap.Add("R16.2", new string[] { "ACAD-4001:" });
            releaseMap.Add("R15.0", new string[] { "ACAD-301:" });
            string acadPath = GetAutoCADPathBySubKeyStarts(releaseMap);

            return acadPath;
        }

        public static string GetAnyAvailableAutoCADPath()
        {
            Hashtable releaseMap = new Hashtable();
            // Every release uses the bare prefix "ACAD-", so any child of a release folder whose
            // name begins with it can supply the Location.
            releaseMap.Add("R17.1", new string[] { "ACAD-" });
            releaseMap.Add("R17.0", new string[] { "ACAD-" });
            releaseMap.Add("R16.2", new string[] { "ACAD-" });
            releaseMap.Add("R15.0", new string[] { "ACAD-" });
            string acadPath = GetAutoCADPathBySubKeyStarts(releaseMap);

            return acadPath;
        }
    }
}
