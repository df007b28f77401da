/*
 * Rewrites the references inside design files through an Apprentice session when vault files are
 * copied, moved or added. SetupReferenceReplacements runs first: under the project file, it points
 * libraries at their old folders and records each qualifying node's referenced file list in
 * oldRefMap, keyed by local path. UpdateAllReferences then opens each new file and, through
 * UpdateReferences, redirects every recorded reference whose dependency now has a different path.
 * UpdateAllProjectReferences resets the vault folder of moved project files. Each loop polls the
 * progress notifier and returns true once the user cancels.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Collections;
using Connectivity.Common.Utils;
using DocumentServiceProxy = Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Common;
using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;
using System.Security.Cryptography;
using System.Text;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using Connectivity.Proxies.Document;
using Path = System.IO.Path;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    public class FixReferenceUtils
    {
        /// <summary>
        /// FilterChildrenOnInventorLink keeps only dependencies with this link type or with none.
        /// </summary>
        public const string INVENTOR_LINK_TYPE = "INVENTOR";

        public static bool IsProjectFile(string fileName)
        {
            // Only the .ipj extension identifies a project file.
            if (Connectivity.Common.Utils.Path.HasExtension(fileName, ".ipj"))
                return true;
            return false;
        }

        /// <summary>
        /// Unlike the validator list, this one includes .dwg and omits .ipj. A .dwg file is also
        /// checked with IsInventorDWG before it is opened.
        /// </summary>
        static readonly string[] inventorExtensions = new string[] { ".iam", ".ipn", ".ipt", ".idw", ".dwg" };

        public static bool SetupReferenceReplacements(Hashtable oldRefMap, ArrayList opNodes, ArrayList results, IProgressNotifier progressNotifier, PluginOperationNode projectNode)
        {
            bool cancelCopy = false;
            using (Apprentice apprentice = new Apprentice())
            {
                // The apprentice's current project is saved here and restored in finally, so the
                // switch to projectNode's project does not outlast the call.
                string oldProjectPath = apprentice.ProjectFile;
                apprentice.ProjectFile = projectNode.LocalPath;
                // For example, workspace C:\w becomes C:\w\, so C:\w2\lib is not taken to be
                // inside it.
                string localWorkSpace = apprentice.WorkSpace + '\\';					//ending slash insures we avoid partial directory matches

                try
                {

                    int libraryCount = 0;
                    string[] libraryVaultPaths = new string[0];
                    string[] libraries = new string[0];
                    string[] vaults = new string[0];
                    Array oLibraries = libraries;
                    Array oVaults = vaults;

                    // Libraries fills in the names and the count through the ref arrays; each name
                    // is then mapped to its vault path.
                    apprentice.Libraries(out libraryCount, ref oLibraries, ref oVaults);
                    libraryVaultPaths = new string[libraryCount];

                    for (int i = 0; i < libraryCount; i++)
                    {
                        string currLib = oLibraries.GetValue(i).ToString();
                        libraryVaultPaths[i] = apprentice.GetLibraryVault(currLib);
                    }

                    foreach (PluginOperationNode opNode in opNodes)			//Find any library references...
                    {
                        int bestMatch = -1;
                        int bestLength = 0;

                        // Favor the longest (most specific) match to resolve conflicting wild-card library matches
                        for (int i = 0; i < libraryCount; i++)
                        {
                            string libVaultPath = libraryVaultPaths[i].ToLower();
                            string opNodeVirtualPath = opNode.VirtualPath.ToLower();
                            int libVaultPathLength = libVaultPath.Length;
                            int opNodeVirtualPathLength = opNodeVirtualPath.Length;

                            // A library matches when its vault path is a case-insensitive prefix
                            // of the node's virtual path. Only a strictly longer prefix replaces
                            // the best so far, so on a tie the first library wins. For example,
                            // $/lib and $/lib/std both match $/lib/std/a.ipt, and $/lib/std is
                            // chosen.
                            if ((libVaultPathLength > bestLength) && (opNodeVirtualPathLength >= libVaultPathLength) && (opNodeVirtualPath.Substring(0, libVaultPathLength) == libVaultPath))
                            {
                                bestLength = libVaultPathLength;
                                bestMatch = i;
                            }
                        }

                        if (bestMatch != -1)
                        {
                            string oldLibDirectory = opNode.FullyQualifiedNewFile.ToLower();

                            //			get rid of the virtual path minus library
                            string formattedVirtualPath = opNode.VirtualPath.Substring(0, bestLength).ToLower();
                            string oldLibPath = string.Empty;
                            // For example, vault path $/Lib/Std becomes lib\std, the form it takes
                            // at the end of a local directory.
                            formattedVirtualPath = formattedVirtualPath.Substring(2);		// skip past $/
                            formattedVirtualPath = formattedVirtualPath.Replace('/', '\\');

                            // This finds the last occurrence, followed by a backslash, in the
                            // lower-cased new-file path. oldLibPath keeps everything up to the end
                            // of that folder; e.g. c:\old\lib\std\a.ipt gives c:\old\lib\std.
                            int startIndex = oldLibDirectory.LastIndexOf(formattedVirtualPath + '\\');
                            if (startIndex != -1)
                            {
                                oldLibPath = oldLibDirectory.Substring(0, startIndex + formattedVirtualPath.Length);
                            }

                            // A library whose old folder cannot be found, or lies inside the
                            // workspace, is reported as failed for the project. The break ends
                            // only the library loop; reference gathering below still runs.
                            if ((StringUtils.IsNullOrEmpty(oldLibPath)) || (oldLibPath.StartsWith(localWorkSpace, StringComparison.CurrentCultureIgnoreCase)))
                            {
                                string msg = string.Format(Utilities.ResourceUtil.GetString("LibraryInWorkspace"), oLibraries.GetValue(bestMatch).ToString());
                                results.Add(new PluginStatus(Path.GetFileName(apprentice.ProjectFile), PluginStatus.PluginStatusCode.Failed, msg));
                                break;
                            }

                            // The library name, its old local folder and its vault path are passed
                            // to SetLibrary before any document is opened below.
                            apprentice.SetLibrary(oLibraries.GetValue(bestMatch).ToString(), oldLibPath, libraryVaultPaths[bestMatch]);
                        }
                    }

                    if (!cancelCopy)
                    {
                        //	BROWSE THROUGH ALL PLUGIN NODES
                        foreach (PluginOperationNode opNode in opNodes)
                        {
                            if (progressNotifier.DialogCancelled)
                            {
                                cancelCopy = true;
                                break;
                            }
                            progressNotifier.IncrementProgress();

                            // A node qualifies when it is copied or moved, or added with at least
                            // one child that is not also being added. UpdateAllReferences uses the
                            // same operation test.
                            if ((((opNode.OperationType == PluginOperationNode.FileOperationType.AddNew) && (!CheckAllChildrenForOperation(opNode, PluginOperationNode.FileOperationType.AddNew))) || (opNode.OperationType == PluginOperationNode.FileOperationType.CopyNew) || (opNode.OperationType == PluginOperationNode.FileOperationType.MoveNew)))
                            {
                                progressNotifier.LabelText = string.Format(Utilities.ResourceUtil.GetString("copyGetReferencesLabel"), opNode.OriginalFileName);

                                if (Connectivity.Common.Utils.Path.HasExtension(opNode.LocalPath, inventorExtensions))
                                {
                                    // A .dwg file is opened only if IsInventorDWG accepts it, and
                                    // that check starts a separate Apprentice.
                                    if  (!Connectivity.Common.Utils.Path.HasExtension(opNode.LocalPath, ".dwg") || IsInventorDWG(opNode.LocalPath))
                                    {
                                        ArrayList references = new ArrayList();
                                        // OpenApprenticeDoc returns null on success, so the null
                                        // check is the success path.
                                        PluginStatus failedStatus = OpenApprenticeDoc(apprentice, opNode.LocalPath);
                                        if (failedStatus == null || failedStatus.Success)
                                        {
                                            references.AddRange(apprentice.GetCacheReferencedFiles());

                                            //	CLOSE CURRENT APPRENTICE DOC
                                            apprentice.CloseDoc();
                                        }
                                        else
                                        {
                                            results.Add(failedStatus);
                                        }

                                        string fullLocalPath = opNode.LocalPath;
                                        // The entry is written even when opening failed, with an
                                        // empty list, so UpdateReferences later finds a list
                                        // rather than null for this node.
                                        oldRefMap[fullLocalPath] = references;
                                    }
                                }
                            }
                        }
                    }
                }
                finally
                {
                    apprentice.ProjectFile = oldProjectPath;
                }
            }

            return cancelCopy;
        }

        public static ArrayList FilterChildrenOnInventorLink(ArrayList children)
        {
            ArrayList retval = new ArrayList();
            // A null list gives an empty result. A dependency with a null or empty link type is
            // kept; any other type except the constant is dropped.
            if (children != null)
            {
                foreach (PluginVersionDependency dep in children)
                {
                    if ((StringUtils.IsNullOrEmpty(dep.LinkType)) || dep.LinkType == INVENTOR_LINK_TYPE)
                    {
                        retval.Add(dep);
                    }
                }
            }
            return retval;
        }

        public static bool UpdateAllProjectReferences(ArrayList opNodes, IProgressNotifier progressNotifier, ArrayList copyResults)
        {
            bool cancelCopy = false;
            using (Apprentice apprentice = new Apprentice())
            {

                //	UPDATE ANY PROJECT REFERENCES
                foreach (PluginOperationNode opNode in opNodes)
                {
                    if (progressNotifier.DialogCancelled)
                    {
                        cancelCopy = true;
                        break;
                    }
                    progressNotifier.IncrementProgress();

                    // Only project files that are being moved are handled; their vault folder
                    // becomes the parent folder of the new virtual path.
                    if ((IsProjectFile(opNode.FileVersion.Name)) && (opNode.OperationType == PluginOperationNode.FileOperationType.MoveNew))
                    {
                        // The project is switched only to read and set its vault folder, and then
                        // the previous one is put back.
                        string oldProjectPath = apprentice.ProjectFile;
                        apprentice.ProjectFile = opNode.FullyQualifiedNewFile;
                        string oldVaultFolder = apprentice.GetProjectVaultFolder();

                        string newVaultFolder = opNode.NewVirtualPath;
                        // For example, $/Designs/A/p.ipj gives $/Designs/A.
                        newVaultFolder = newVaultFolder.Substring(0, opNode.NewVirtualPath.LastIndexOf('/'));
                        apprentice.SetProjectVaultFolder(newVaultFolder);

                        apprentice.ProjectFile = oldProjectPath;

                        string msg = Utilities.ResourceUtil.Format("ReferenceUpdated", Path.GetFileName(opNode.FileVersion.Name), Path.GetFileName(oldVaultFolder), Path.GetFileName(opNode.NewVirtualPath));
                        copyResults.Add(new PluginStatus(opNode.FileVersion.Name, PluginStatus.PluginStatusCode.Success, msg));
                    }
                }
            }

            return cancelCopy;
        }

        public static bool UpdateAllReferences(Hashtable oldRefMap, ArrayList opNodes, bool updatePartNumber, ArrayList copyResults, IProgressNotifier progressNotifier, PluginOperationNode projectNode)
        {
            bool cancelCopy = false;
            using (Apprentice apprentice = new Apprentice())
            {
                string oldProjectPath = apprentice.ProjectFile;
                // A moved project is opened from its new location; otherwise it is opened from its
                // local path, which is where SetupReferenceReplacements read it.
                if (projectNode.OperationType == PluginOperationNode.FileOperationType.MoveNew)
                {
                    apprentice.ProjectFile = projectNode.FullyQualifiedNewFile;
                }
                else
                {
                    apprentice.ProjectFile = projectNode.LocalPath;
                }

                foreach (PluginOperationNode opNode in opNodes)
                {
                    if (progressNotifier.DialogCancelled)
                    {
                        cancelCopy = true;
                        break;
                    }
                    progressNotifier.IncrementProgress();

                    // Non-Inventor .dwg files are skipped before the operation test is applied.
                    if (Connectivity.Common.Utils.Path.HasExtension(opNode.LocalPath, ".dwg") && !IsInventorDWG(opNode.LocalPath))
                    {
                        continue;
                    }

                    if ((((opNode.OperationType == PluginOperationNode.FileOperationType.AddNew) && (!CheckAllChildrenForOperation(opNode, PluginOperationNode.FileOperationType.AddNew))) || (opNode.OperationType == PluginOperationNode.FileOperationType.CopyNew) || (opNode.OperationType == PluginOperationNode.FileOperationType.MoveNew)))
                    {
                        progressNotifier.LabelText = string.Format(Utilities.ResourceUtil.GetString("copyUpdateReferencesLabel"), opNode.NewFileName);

                        // oldRefMap is looked up by local path, the same key
                        // SetupReferenceReplacements used; a node missing from the map passes
                        // null. cancelCopy takes the value returned by each call.
                        ArrayList results = UpdateReferences(apprentice, opNode, oldRefMap[opNode.LocalPath] as ArrayList, updatePartNumber, out cancelCopy, progressNotifier);
                        if (results != null)
                        {
                            copyResults.AddRange(results);
                        }
                    }
                }
                apprentice.ProjectFile = oldProjectPath;
            }
            return cancelCopy;
        }

        public static ArrayList UpdateReferences(Apprentice apprentice, PluginOperationNode parent, ArrayList oldRefList, bool updatePartNumber, out bool cancelCopy, IProgressNotifier progressNotifier)
        {
            cancelCopy = false;
            ArrayList children = parent.ChildDependencies;
            // Only children that pass the link-type filter are matched against the old references.
            children = FilterChildrenOnInventorLink(children);

            // With nothing to redirect, a copied file with a listed extension is still opened so
            // that its part number is set and, for a config member, its link is broken. The method
            // then returns null rather than a list.
            if (children.Count <= 0 || oldRefList == null)
            {
                if (Connectivity.Common.Utils.Path.HasExtension(parent.FileVersion.Name, inventorExtensions) && parent.OperationType == PluginOperationNode.FileOperationType.CopyNew)
                {
                    PluginStatus failedStatus = OpenApprenticeDoc(apprentice, parent.FullyQualifiedNewFile);
                    if (failedStatus == null || failedStatus.Success)
                    {
                        if (parent.OperationType == PluginOperationNode.FileOperationType.CopyNew)
                        {
                            UpdatePartNumber(apprentice, Path.GetFileNameWithoutExtension(parent.NewFileName), updatePartNumber);
                            if ((parent.FileVersion.FileClass == DocumentServiceProxy.FileClassification.ConfigMember))
                            {
                                BreakConfigMemberLink(apprentice, parent, ref children);
                            }
                        }
                        apprentice.SaveRedirectionInfo();
                        apprentice.CloseDoc();
                    }
                }
                return null;
            }

            ArrayList results = new ArrayList();
            // References are rewritten in the new copy, not in the source file.
            string doc = parent.FullyQualifiedNewFile;

            PluginStatus failed = OpenApprenticeDoc(apprentice, doc);
            if (failed == null || failed.Success)
            {
                if (parent.OperationType == PluginOperationNode.FileOperationType.CopyNew)
                {
                    UpdatePartNumber(apprentice, Path.GetFileNameWithoutExtension(doc), updatePartNumber);
                    if ((parent.FileVersion.FileClass == DocumentServiceProxy.FileClassification.ConfigMember))
                    {
                        BreakConfigMemberLink(apprentice, parent, ref children);
                    }
                }
                int oldRefCount = oldRefList.Count;
                // Reference slots k start at 1, while oldRefList is read at k - 1; e.g. slot 1 is
                // oldRefList[0]. This relies on oldRefList keeping the order in which
                // GetCacheReferencedFiles returned it.
                for (int k = 1; k <= oldRefCount; k++)		//Apprentice is 1 based array
                {
                    if (progressNotifier.DialogCancelled)
                    {
                        cancelCopy = true;
                        break;
                    }

                    string oldRefName = (oldRefList[k - 1]) as string;
                    foreach (PluginVersionDependency pvd in children)
                    {
                        // A child matches when its old local path equals the recorded name,
                        // ignoring case. A matched child that is being added, or whose new path is
                        // empty or the same as its old one, leaves the reference unchanged. The
                        // inner loop always stops at the first match.
                        if (string.Compare(pvd.OperationNode.LocalPath, oldRefName, true) == 0)
                        {
                            if (pvd.OperationNode.OperationType == PluginOperationNode.FileOperationType.AddNew)
                            {
                                break;
                            }
                            string newRefPath = pvd.OperationNode.FullyQualifiedNewFile;
                            if (newRefPath.Length > 0 && string.Compare(newRefPath, pvd.OperationNode.LocalPath, true) != 0)
                            {
                                progressNotifier.LabelText = string.Format(Utilities.ResourceUtil.GetString("copyUpdateReferenceFileLabel"), Path.GetFileName(doc), Path.GetFileName(newRefPath));
                                apprentice.SetCacheReferencedFileName(k, newRefPath);
                                string msg = Utilities.ResourceUtil.Format("ReferenceUpdated", Path.GetFileName(parent.FileVersion.Name), Path.GetFileName(pvd.OperationNode.LocalPath), Path.GetFileName(newRefPath));
                                results.Add(new PluginStatus(parent.FileVersion.Name, PluginStatus.PluginStatusCode.Success, msg));
                            }

                            break;
                        }
                    }
                }
                // Redirection info is saved while the document is still open, before CloseDoc.
                apprentice.SaveRedirectionInfo();
                apprentice.CloseDoc();
            }
            else
            {
                results.Add(failed);
            }

            return results;
        }


        /// <summary>
        /// This calls BreakConfigMemberLink on the open document, drops the first ConfigMaster
        /// child from the filtered list, and searches parent.ChildDependencies for that same
        /// object, because the filtered list is a separate copy. It then sets the parent's file
        /// class to None.
        /// </summary>
        private static void BreakConfigMemberLink(Apprentice apprentice, PluginOperationNode parent, ref ArrayList children)
        {
            apprentice.BreakConfigMemberLink();

            // also remove dependency from config master ipt
            for (int i = 0; i < children.Count; i++)
            {
                PluginVersionDependency childDep = children[i] as PluginVersionDependency;
                if (childDep.OperationNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.ConfigMaster)
                {
                    children.RemoveAt(i);

                    int j = 0;
                    while (i < parent.ChildDependencies.Count)
                    {
                        PluginVersionDependency parentDep = parent.ChildDependencies[j] as PluginVersionDependency;
                        if (parentDep == childDep)
                        {
                            parent.ChildDependencies.RemoveAt(j);
                            break;
                        }
                        ++j;
                    }
                    break;
                }
            }
            parent.FileVersion.FileClass = DocumentServiceProxy.FileClassification.None;
        }

        /// <summary>
        /// Returns null when the document opened normally. It returns a Failed status when OpenDoc
        /// throws, when DocFileName is null, or when the document needs migrating; in that last
        /// case the document is closed first. The migration status names only the file; the other
        /// two name the full path.
        /// </summary>
        public static PluginStatus OpenApprenticeDoc(Apprentice apprentice, string filename)
        {
            try
            {
                apprentice.OpenDoc(filename);
            }
            catch (Exception ex)
            {
                return new PluginStatus(filename, PluginStatus.PluginStatusCode.Failed, ex.Message);
            }

            if (apprentice.DocFileName == null)
            {
                return new PluginStatus(filename, PluginStatus.PluginStatusCode.Failed, Utilities.ResourceUtil.GetString("copyCannotOpenFile"));
            }

            if (apprentice.DocNeedsMigrating)
            {
                apprentice.CloseDoc();

                return new PluginStatus(Path.GetFileName(filename), PluginStatus.PluginStatusCode.Failed, Utilities.ResourceUtil.GetString("copyFileNeedsToBeMigrated"));
            }

            return null;
        }

        /// <summary>
        /// With updatePartNumber set, the part number becomes the name without its extension;
        /// otherwise ResetPartNumber gets an empty string. Any exception is ignored.
        /// </summary>
        private static void UpdatePartNumber(Apprentice apprentice, string newPartNumber, bool updatePartNumber)
        {
            try
            {
                if (updatePartNumber)
                {
                    apprentice.UpdatePartNumber(Path.GetFileNameWithoutExtension(newPartNumber));
                }
                else
                {
                    apprentice.ResetPartNumber(string.Empty);
                }
            }
            catch (Exception)
            {
                //	it is ok if this fails...only delived files have a part number
            }
        }


        /// <summary>
        /// Returns true when the node has no children or when every child has opType. For example,
        /// an added assembly whose two children are also being added returns true, so the callers
        /// skip it.
        /// </summary>
        private static bool CheckAllChildrenForOperation(PluginOperationNode opNode, PluginOperationNode.FileOperationType opType)
        {
            bool result = true;
            if (opNode.ChildDependencies.Count > 0)
            {
                foreach (PluginVersionDependency pvd in opNode.ChildDependencies)
                {
                    if (pvd.OperationNode.OperationType != opType)
                    {
                        result = false;
                        break;
                    }
                }
            }
            return result;
        }

        // Returns a warning message when the source and destination vault files do not share the same
        // database id, or an empty string otherwise.
        public static string CheckDatabaseId(Connectivity.Services.Document.File origFile, Connectivity.Services.Document.File newFile)
        {
            string msg = string.Empty;

            string fieldSetId = "d861fb30-3136-11d1-9e92-0060b03c1ca6";
            string displayName = "Database Id";
            string dataType = "uniqueidentifier";
            // The definition is found by field-set id, display name and data type together; if
            // there is none, no check is made and an empty string is returned.
            Connectivity.Services.Document.File.Property.Definition dbIdDef = Files.FindPropertyDefinition(fieldSetId, displayName, dataType);
            if (dbIdDef == null)
            {
                return msg;
            }

            long id = dbIdDef.Id;
            object origId = origFile.GetPropertyValue(id);
            object newId = newFile.GetPropertyValue(id);
            
            // A missing id on the original gives no warning. A present id that differs from the
            // new file's value, including a null new value, does.
            if ((origId != null) && !origId.Equals(newId))
            {
                msg = Utilities.ResourceUtil.Format("replaceNoCommonId", newFile.FileVersion.Name, dbIdDef.DisplayName, origId.ToString());
            }

            return msg;
        }

        public static string GetCommonCOI(ArrayList deps)
        {
	        // This starts from $ and keeps the longest project virtual path while each path and
	        // the current result are prefixes of one another; nodes without a project file are
	        // ignored. For example, $/A then $/A/B gives $/A/B, and $/A then $/C gives an empty
	        // string. With no project files the result stays $.
	        string commonCOI = "$";
            foreach(PluginOperationNode pon in deps)
            {
                if(pon.ProjectFile != null)
                {
                    string currCOI = pon.ProjectFile.VirtualPath;                
                    if(currCOI.StartsWith(commonCOI))
		            {
			            commonCOI = currCOI;
		            }
		            else if(!commonCOI.StartsWith(currCOI))
		            {
			            commonCOI = string.Empty;        //One doesn't contain the other
			            break;
		            }
                }
            }
	        return commonCOI;
        }


		  public static string GetCommonVirtualPath(ArrayList deps, string additionalFolder)
        {
	        // FolderUtils.FindCommonPath is folded over every node's virtual path, starting from
	        // an empty string and stopping as soon as the result is empty. additionalFolder joins
	        // in only when both it and the result are non-empty. All trailing slashes are then
	        // trimmed, e.g. $/A/ becomes $/A.
	        string commonPath = String.Empty;

            foreach (PluginOperationNode pon in deps)
            {
                commonPath = FolderUtils.FindCommonPath(pon.VirtualPath,commonPath);
		        if(commonPath.Length == 0)
		        {
                    break;
                }
            }

	        if (additionalFolder.Length > 0 && commonPath.Length > 0)
	        {
		        commonPath = FolderUtils.FindCommonPath(additionalFolder,commonPath);
	        }

	        if (commonPath.EndsWith("/"))
	        {
                commonPath = commonPath.TrimEnd('/');
	        }

	        return commonPath;
        }

        /// <summary>
        /// Checks the file to determine its type.
        /// </summary>
        /// <param name="fullFileName">Name of the full file.</param>
        /// <returns></returns>
        public static bool IsInventorDWG(string fullFileName)
        {
            // Each call creates and disposes its own Apprentice, separate from any instance the
            // caller holds.
            using(Apprentice apprentice = new Apprentice())
            {
                return apprentice.IsInventorDWG(fullFileName);
            }
        }
	}
}
