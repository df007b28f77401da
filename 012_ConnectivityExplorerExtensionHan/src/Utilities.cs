/*
 * Exposes the assembly's localized string table and computes a relative path from a directory to a
 * target path.
 */
using System;
using System.IO;
using System.Text;
using System.Reflection;

using Connectivity.Common;


namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    public class Utilities
    {
        /// <summary>
        /// Created once per process from the embedded Strings resources of this assembly.
        /// </summary>
        private static ResourceUtil m_resourceUtil = new ResourceUtil("Connectivity.Explorer.ExtensionHandlerAutocad.Strings", Assembly.GetExecutingAssembly());
        public static ResourceUtil ResourceUtil { get { return m_resourceUtil; } }
        /// <summary>
        /// Counts leading segments that match ignoring case, climbs out of the rest of fromDir,
        /// then descends into toPath. With separator \, "a\b\c" to "a\d\f.dwg" matches one segment,
        /// climbs two levels and returns "..\..\d\f.dwg"; "a\b" to "a\b\f" returns ".\f".
        /// </summary>
        public static string FindRelativePath(string fromDir, string toPath)
        {
            // A null input yields an empty string rather than an exception.
            if (fromDir == null || toPath == null)
            {
                return String.Empty;
            }
            // Exact, case-sensitive equality returns ".\" with the platform separator.
            if (fromDir == toPath)
            {
                return String.Format(".{0}", Path.DirectorySeparatorChar);
            }
            // A trailing separator on fromDir is trimmed so it does not produce an empty last
            // segment that would add an extra "..".
            string[] fromDirs = fromDir.TrimEnd(Path.DirectorySeparatorChar).Split(Path.DirectorySeparatorChar);
            string[] toDirs = toPath.Split(Path.DirectorySeparatorChar);
            if (fromDirs.Length == 0 || toDirs.Length == 0)
            {
                return string.Empty;
            }
            int minPathLen = fromDirs.Length < toDirs.Length ? fromDirs.Length : toDirs.Length;
            int matchIndex = 0;

            // Stops at the first segment that differs or at the end of the shorter path.
            for (; minPathLen > matchIndex && String.Compare(fromDirs[matchIndex], toDirs[matchIndex], true) == 0; matchIndex++) ;

            // Logic: need to walk from the up directory path to the matching index
            // then walk down to the toPath file
            StringBuilder relativePath = new StringBuilder(1024);
            // Each fromDir segment past the common prefix needs one ".." step.
            int walkUpCount = fromDirs.Length - matchIndex;
            for (int walkIndex = 0; walkIndex < walkUpCount; walkIndex++)
            {
                if (walkIndex == 0)
                {
                    relativePath.Append("..");
                }
                else
                {
                    relativePath.AppendFormat("{0}..", Path.DirectorySeparatorChar);
                }
            }
            // No climbing needed means toPath lies under fromDir, so the result starts with ".".
            if (relativePath.Length == 0)
            {
                relativePath.Append(".");
            }
            // Appends the remaining toPath segments, each preceded by a separator.
            for (int walkDownIndex = matchIndex; walkDownIndex < toDirs.Length; walkDownIndex++)
            {
                relativePath.AppendFormat("{0}{1}", Path.DirectorySeparatorChar, toDirs[walkDownIndex]);
            }
            return relativePath.ToString();
        }
    }
}
