/*
 * Prepares and carries out reference repair after files are copied or moved.
 * SetupReferenceReplacements fills oldRefMap, keyed by each node's full new file name, with its
 * AutoCAD-linked child dependencies, and drops Exclude nodes from opNodes. It has to run before
 * the two update methods that read the map. UpdateAllProjectReferences rewrites .wdp projects
 * through AceCDProject, and UpdateAllReferences opens each .dwg or .dgn entry as a DwgDatabase to
 * repair or remove its xrefs. All three share one IProgressNotifier for cancellation and return
 * true when they stop early.
 */
using System;
using System.Text;
using System.Collections;
using System.IO;

using Connectivity.Common;
using StringUtils = Connectivity.Common.Utils.StringUtils;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;

using AceCopyDesign;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    /// <summary>
    /// FixReferenceUtils for Civil 3D
    /// </summary>
    public class FixReferenceUtils
    {
        /// <summary>
        /// Lists the extensions IsAceConfigFile accepts; the whole array is passed to
        /// Path.HasExtension in one call.
        /// </summary>
        private static readonly string[] aceConfigFileExtensions = new string[] { ".wdt", ".wdl", ".wdd", ".dat", ".wdw", ".loc", ".mst", ".inst", ".wdr", ".wdx", ".wdi", ".wdf", ".mdb", ".wdn", ".wda" };
        /// <summary>
        /// Non-drawing children with these extensions are not repaired inside a .dwg parent;
        /// IsFixableDependent applies this list.
        /// </summary>
        private static readonly string[] fixableDependentExtensions = new string[] { ".ipt", ".iam", ".xls" };
        /// <summary>
        /// Link type that FilterChildrenOnACADLink keeps, alongside dependencies that have no link
        /// type.
        /// </summary>
        public const string ACAD_LINK_TYPE = "AutoCAD";

        public static bool IsAceProjectFile(string fileName)
        {
            if (Connectivity.Common.Utils.Path.HasExtension(fileName, ".wdp"))
                return true;

            return false;
        }

        public static bool IsAceConfigFile(string fileName)
        {
            return Connectivity.Common.Utils.Path.HasExtension(fileName, FixReferenceUtils.aceConfigFileExtensions);
        }


        public static bool IsDwgFile(string fileName)
        {
            if (Connectivity.Common.Utils.Path.HasExtension(fileName, ".dwg"))
                return true;

            return false;
        }

        public static bool IsDgnFile(string fileName)
        {
            if (Connectivity.Common.Utils.Path.HasExtension(fileName, ".dgn"))
                return true;

            return false;
        }

        public static bool IsDwfFile(string fileName)
        {
            if (Connectivity.Common.Utils.Path.HasExtension(fileName, ".dwf"))
                return true;

            return false;
        }

        /// <summary>
        /// Returns false only when a .dwg parent has a child that is not a .dwg and has one of
        /// fixableDependentExtensions; every other pair counts as fixable. Example: parent "a.dwg"
        /// with child "b.xls" gives false, with child "b.dwg" gives true, and parent "p.wdp" with
        /// child "b.xls" gives true.
        /// </summary>
        public static bool IsFixableDependent(string parent, string child)
        {
            if (IsDwgFile(parent) && !IsDwgFile(child) && Connectivity.Common.Utils.Path.HasExtension(child, FixReferenceUtils.fixableDependentExtensions))
                return false;

            return true;
        }
        /// <summary>
        /// Returns a new list holding the dependencies whose LinkType is null, empty or exactly
        /// ACAD_LINK_TYPE, compared case-sensitively with ==. A null input gives an empty list.
        /// Every element must be a PluginVersionDependency, or the foreach cast throws.
        /// </summary>
        public static ArrayList FilterChildrenOnACADLink(ArrayList children)
        {
            ArrayList filteredChildren = new ArrayList();
            if (children != null)
            {
                foreach (PluginVersionDependency dependency in children)
                {
                    if (StringUtils.IsNullOrEmpty(dependency.LinkType) ||
                        dependency.LinkType == ACAD_LINK_TYPE)
                    {
                        filteredChildren.Add(dependency);
                    }
                }
            }
            return filteredChildren;
        }
        /// <summary>
        /// Fills oldRefMap for the update methods and returns true if the dialog was cancelled.
        /// After a cancel, nodes past that point get no map entry.
        /// </summary>
        public static bool SetupReferenceReplacements(Hashtable oldRefMap, ArrayList opNodes,
            ArrayList copyResults, IProgressNotifier progressNotifier)
        {
            bool cancelled = false;
            ArrayList removedOpNodes = new ArrayList();
            foreach (PluginOperationNode curOpNode in opNodes)
            {
                if (progressNotifier.DialogCancelled)
                {
                    cancelled = true;
                    break;
                }
                if (curOpNode.OperationType == PluginOperationNode.FileOperationType.Exclude)
                {
                    // Excluded nodes are only collected here and removed after the loop, because
                    // removing from opNodes while enumerating it would throw.
                    removedOpNodes.Add(curOpNode);
                    continue;
                }

                ArrayList children = curOpNode.ChildDependencies;
                children = FilterChildrenOnACADLink(children);

                // Nodes with no AutoCAD-linked children get no map entry at all.
                if (children.Count > 0)
                {
                    ArrayList xrefDependencies = new ArrayList();

                    // Only .dwg, .wdp and .dgn parents carry their children into the map; any
                    // other parent is still added, but with an empty list.
                    if (Connectivity.Common.Utils.Path.HasExtension(curOpNode.LocalPath, ".dwg", ".wdp", ".dgn"))
                        xrefDependencies = children;

                    string newDir = string.Empty;
                    string fullNewFileName;
                    // When NewFilePath ends with a separator it is used as is; otherwise one is
                    // appended. E.g. "C:\\a\\" and "C:\\a" both give "C:\\a\\".
                    if (curOpNode.NewFilePath.Length > 0 && curOpNode.NewFilePath[curOpNode.NewFilePath.Length - 1] == (char)Path.DirectorySeparatorChar)
                        newDir = curOpNode.NewFilePath;
                    else
                        newDir = curOpNode.NewFilePath + (char)Path.DirectorySeparatorChar;
                    // An empty NewFileName keeps the original name, so the key is the file's full
                    // path after the operation.
                    if (curOpNode.NewFileName.Length > 0)
                        fullNewFileName = newDir + curOpNode.NewFileName;
                    else
                        fullNewFileName = newDir + curOpNode.OriginalFileName;

                    // The indexer overwrites, so if two nodes resolve to the same new path only
                    // the later node's dependencies remain.
                    oldRefMap[(fullNewFileName)] = xrefDependencies;
                }
            }
            // Removal still runs after a cancel, for the Exclude nodes seen before it.
            foreach (PluginOperationNode curOpNode in removedOpNodes)
            {
                if (curOpNode != null)
                    opNodes.Remove(curOpNode);
            }

            return cancelled;
        }

        // Update all project files
        public static bool UpdateAllProjectReferences(Hashtable oldRefMap, ArrayList opNodes,
            ArrayList copyResults, IProgressNotifier progressNotifier)
        {
            bool cancelled = false;
            AceCDProject acecdProject = new AceCDProject();

            // Hashtable enumeration does not follow insertion order, so the order in which
            // projects are processed is not fixed.
            IDictionaryEnumerator refEnum = oldRefMap.GetEnumerator();
            while (refEnum.MoveNext())
            {
                if (progressNotifier.DialogCancelled)
                {
                    cancelled = true;
                    break;
                }
                // Progress advances once per map entry, including entries that are not project
                // files.
                progressNotifier.IncrementProgress();

                String fileName = refEnum.Key as string;
                ArrayList xrefs = refEnum.Value as ArrayList;

                // only do .wdp project files
                if (Connectivity.Common.Utils.Path.HasExtension(fileName, ".wdp"))
                {
                    PluginOperationNode parentOpNode = null;   // store parent op node
                    // Matches on the full new file name, the same key built in
                    // SetupReferenceReplacements; if no node matches, the project is skipped.
                    foreach (PluginOperationNode opNode in opNodes)
                    {
                        if (opNode.FullyQualifiedNewFile == fileName)
                        {
                            parentOpNode = opNode;
                            break;
                        }
                    }
                    if (parentOpNode == null)
                        continue;

                    // build list of new xref paths from xrefs
                    ArrayList newXrefInfo = new ArrayList();
                    // The project's own node comes first in the array handed to UpdateProject,
                    // followed by one node per .dwg xref.
                    AceOperationNode projectOpNode = new AceOperationNode(parentOpNode.LocalPath, parentOpNode.NewFileName, parentOpNode.NewFilePath, AceOperationNode.FileOperationType.Copy);
                    newXrefInfo.Add(projectOpNode);

                    foreach (PluginVersionDependency xref in xrefs)
                    {
                        PluginOperationNode xrefNode = xref.OperationNode;
                        // The label names each xref as it is visited, including ones that are not
                        // added to the update.
                        progressNotifier.LabelText = String.Format(Utilities.ResourceUtil.GetString("copyUpdateReferencesLabel"), xrefNode.NewFileName);
                        // Copied .dwg references are passed as Copy and excluded ones as Modify;
                        // references with any other operation type or extension are left out of
                        // the update.
                        if ((xrefNode.OperationType == PluginOperationNode.FileOperationType.Copy) && (Connectivity.Common.Utils.Path.HasExtension(xrefNode.NewFileName, ".dwg")))
                        {
                            AceOperationNode xrefOpNode = new AceOperationNode(xrefNode.LocalPath, xrefNode.NewFileName, xrefNode.NewFilePath, AceOperationNode.FileOperationType.Copy);
                            newXrefInfo.Add(xrefOpNode);
                        }
                        //AceCopyDesign supports modify type for .dwgs, so also update project
                        //references to dwgs that were already publish at the target project directory
                        else if ((xrefNode.OperationType == PluginOperationNode.FileOperationType.Exclude) && (Connectivity.Common.Utils.Path.HasExtension(xrefNode.NewFileName, ".dwg")))
                        {
                            AceOperationNode xrefOpNode = new AceOperationNode(xrefNode.LocalPath, xrefNode.NewFileName, xrefNode.NewFilePath, AceOperationNode.FileOperationType.Modify);
                            newXrefInfo.Add(xrefOpNode);
                        }
                    }

                    // call UpdateProject op to newXrefInfo
                    AceCDProject.Error err = acecdProject.UpdateProject(fileName, (AceOperationNode[])newXrefInfo.ToArray(typeof(AceOperationNode)));
                    // The first failing project adds an error status and ends the loop, returning
                    // true just like a cancel; later projects are not updated.
                    if (err != AceCDProject.Error.E_NO_ERROR)
                    {
                        copyResults.Add(new PluginStatus(Path.GetFileName(fileName), PluginStatus.PluginStatusCode.Error,
                            Utilities.ResourceUtil.Format("acadRepairError", Path.GetFileName(fileName))));
                        cancelled = true;
                        break;
                    }
                }
            }
            return cancelled;
        }

        // Update all references in dwg and wdp files
        public static bool UpdateAllReferences(Hashtable oldRefMap, ArrayList opNodes,
            ArrayList copyResults, IProgressNotifier progressNotifier)
        {
            bool cancelled = false;
            // One DwgDatabase variable is reused for each drawing; the unsupported-version branch
            // and the end of each drawing both call Close before the next entry.
            DwgDatabase myDB = null;
            // Run through the Hashmap of fully qualified (new filenames)
            // pointing to a list of PluginVersionDependencies
            IDictionaryEnumerator refEnum = oldRefMap.GetEnumerator();
            while (refEnum.MoveNext())
            {
                if (progressNotifier.DialogCancelled)
                {
                    cancelled = true;
                    break;
                }
                progressNotifier.IncrementProgress();
                string File = refEnum.Key as string;
                ArrayList xrefs = refEnum.Value as ArrayList;

                // Only .dwg and .dgn keys are opened here; .wdp keys and all others are skipped.
                if (IsDwgFile(File) || IsDgnFile(File))
                {
                    try
                    {
                        myDB = new DwgDatabase(File);
                    }
                    catch
                    {
                        copyResults.Add(new PluginStatus(Path.GetFileName(File), PluginStatus.PluginStatusCode.Error,
                            Utilities.ResourceUtil.Format("copyCannotOpenFile", Path.GetFileName(File))));
                        // The remaining files in the map are still repaired.
                        continue;
                    }

                    // A file in an unsupported version is reported and closed without any change
                    // to its references.
                    if (!myDB.IsSupportedFileVersion())
                    {
                        copyResults.Add(new PluginStatus(Path.GetFileName(File), PluginStatus.PluginStatusCode.Error,
                            Utilities.ResourceUtil.GetString("copyDesignACADOldVersion")));
                        myDB.Close();
                        continue;
                    }

                    // When no node has this new path, dwgOpNode stays null and every xref fails
                    // the check below, so nothing is repaired or saved.
                    PluginOperationNode dwgOpNode = null;   // store dwg op node
                    foreach (PluginOperationNode opNode in opNodes)
                    {
                        if (opNode.FullyQualifiedNewFile == File)
                        {
                            dwgOpNode = opNode;
                            break;
                        }
                    }

                    ArrayList externalRefs = new ArrayList();
                    bool foundDependent = false;
                    foreach (PluginVersionDependency xref in xrefs)
                    {
                        PluginOperationNode xrefNode = xref.OperationNode;
                        // Manually added references, and pairs that IsFixableDependent rejects,
                        // are left alone. foundDependent is set before the auto-publishing check,
                        // so a drawing whose only fixable references are auto-published still
                        // counts for the save test.
                        if (!xref.ManualAdd && dwgOpNode != null && IsFixableDependent(dwgOpNode.FullyQualifiedNewFile, xrefNode.FullyQualifiedNewFile))
                        {
                            foundDependent = true;
                            if (!xrefNode.IsAutoPublishingDocumentation())
                            {
                                progressNotifier.LabelText = String.Format(Utilities.ResourceUtil.GetString("copyUpdateReferencesLabel"), xrefNode.NewFileName);
                                // Copied, moved and replaced references are repointed from the
                                // xref's old local path to its new full path, resolved against the
                                // drawing's old location. The relative paths are computed only so
                                // that their last segment can go into the status message.
                                if ((xrefNode.OperationType == PluginOperationNode.FileOperationType.Copy) ||
                                    (xrefNode.OperationType == PluginOperationNode.FileOperationType.Move) ||
                                    (xrefNode.OperationType == PluginOperationNode.FileOperationType.UnchangedButReplacedDependent))
                                {
                                    try
                                    {
                                        String newFilePath = Path.GetDirectoryName(File);
                                        String relativeNewPath = Utilities.FindRelativePath(newFilePath, xrefNode.FullyQualifiedNewFile);

                                        String oldFilePath = Path.GetDirectoryName(dwgOpNode.LocalPath);
                                        String relativeOldPath = Utilities.FindRelativePath(oldFilePath, xrefNode.LocalPath);

                                        // move go through this same path, but should always succeed since the
                                        // load would fail earlier
                                        bool retVal = myDB.NewRepairRelativePaths(dwgOpNode.LocalPath, xrefNode.LocalPath, xrefNode.FullyQualifiedNewFile);
                                        if (retVal)
                                        {
                                            string outString = Utilities.ResourceUtil.Format("ReferenceUpdated", Path.GetFileName(dwgOpNode.FileVersion.Name), Path.GetFileName(relativeOldPath), Path.GetFileName(relativeNewPath));
                                            copyResults.Add(new PluginStatus(dwgOpNode.FileVersion.Name, PluginStatus.PluginStatusCode.Information, outString));
                                        }
                                        else
                                        {
                                            string outString = Utilities.ResourceUtil.Format("ReferenceUpdateFailed", Path.GetFileName(dwgOpNode.FileVersion.Name), Path.GetFileName(relativeOldPath), Path.GetFileName(relativeNewPath));
                                            copyResults.Add(new PluginStatus(dwgOpNode.FileVersion.Name, PluginStatus.PluginStatusCode.Error, outString));
                                        }
                                        // Either result ends handling of this xref, so the Exclude
                                        // and Modify branches are not reached for it.
                                        continue;
                                    }
                                    catch
                                    {
                                        copyResults.Add(new PluginStatus(xrefNode.NewFileName, PluginStatus.PluginStatusCode.Error,
                                            Utilities.ResourceUtil.Format("acadRepairError", Path.GetFileName(xrefNode.NewFileName))));
                                        continue;
                                    }
                                }
                                if (xrefNode.OperationType == PluginOperationNode.FileOperationType.Exclude)
                                {
                                    // An excluded reference is removed from the drawing by its
                                    // path relative to the drawing's old folder, and the removal
                                    // is reported as information.
                                    externalRefs.Add(xref);
                                    try
                                    {
                                        String newFilePath = Path.GetDirectoryName(dwgOpNode.LocalPath);
                                        String relativePath = Utilities.FindRelativePath(newFilePath, xrefNode.LocalPath);
                                        myDB.RemoveXrefBlock(relativePath);
                                        string outString = Utilities.ResourceUtil.Format("ReferenceRemoved", Path.GetFileName(dwgOpNode.FileVersion.Name), Path.GetFileName(relativePath));
                                        copyResults.Add(new PluginStatus(dwgOpNode.FileVersion.Name, PluginStatus.PluginStatusCode.Information, outString));
                                    }
                                    catch
                                    {
                                        copyResults.Add(new PluginStatus(xrefNode.OriginalFileName, PluginStatus.PluginStatusCode.Error,
                                            Utilities.ResourceUtil.Format("acadRepairError", Path.GetFileName(xrefNode.OriginalFileName))));
                                    }
                                    continue;
                                }
                                if (xrefNode.OperationType == PluginOperationNode.FileOperationType.Modify)
                                {
                                    // A Modify reference is repaired only when the drawing changed
                                    // folders. Example: old "C:\w\a.dwg" and new "D:\p\a.dwg" have
                                    // different folders, so the reference is repaired; the same
                                    // folder skips it.
                                    if (dwgOpNode != null && 
                                        Path.GetDirectoryName(dwgOpNode.LocalPath).Equals(Path.GetDirectoryName(File)) == false)
                                    {
                                        try
                                        {
                                            String newFilePath = Path.GetDirectoryName(File);
                                            String relativeNewPath = Utilities.FindRelativePath(newFilePath, xrefNode.FullyQualifiedNewFile);

                                            String oldFilePath = Path.GetDirectoryName(dwgOpNode.LocalPath);
                                            String relativeOldPath = Utilities.FindRelativePath(oldFilePath, xrefNode.LocalPath);

                                            // move go through this same path, but should always succeed since the
                                            // load would fail earlier
                                            bool retVal = myDB.NewRepairRelativePaths(dwgOpNode.LocalPath, xrefNode.LocalPath, xrefNode.FullyQualifiedNewFile);
                                            if (retVal)
                                            {
                                                string outString = Utilities.ResourceUtil.Format("ReferenceUpdated", Path.GetFileName(dwgOpNode.FileVersion.Name), Path.GetFileName(relativeOldPath), Path.GetFileName(relativeNewPath));
                                                copyResults.Add(new PluginStatus(dwgOpNode.FileVersion.Name, PluginStatus.PluginStatusCode.Information, outString));
                                            }
                                            else
                                            {
                                                string outString = Utilities.ResourceUtil.Format("ReferenceUpdateFailed", Path.GetFileName(dwgOpNode.FileVersion.Name), Path.GetFileName(relativeOldPath), Path.GetFileName(relativeNewPath));
                                                copyResults.Add(new PluginStatus(dwgOpNode.FileVersion.Name, PluginStatus.PluginStatusCode.Error, outString));
                                            }
                                        }
                                        catch
                                        {
                                            copyResults.Add(new PluginStatus(xrefNode.NewFileName, PluginStatus.PluginStatusCode.Error,
                                                Utilities.ResourceUtil.Format("acadRepairError", Path.GetFileName(xrefNode.NewFileName))));
                                        }
                                    }
                                }
                            }
                        }
                    }
                    try
                    {
                        // The drawing is saved only if at least one fixable reference was seen and
                        // the database reports an edit. A save failure is reported, and the file
                        // is still closed.
                        if (foundDependent && myDB.IsEdited)
                        {
                            myDB.Save(false);
                        }
                    }
                    catch { copyResults.Add(new PluginStatus(File, PluginStatus.PluginStatusCode.Error, Utilities.ResourceUtil.GetString("acadFileSaveError"))); }
                    myDB.Close();
                }
            }
            return cancelled;
        }
    }
}
