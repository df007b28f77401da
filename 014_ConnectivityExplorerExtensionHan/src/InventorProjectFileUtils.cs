using System;
using System.Text;
using System.Collections;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;
using Connectivity.Common.Utils;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    /// <summary>
    /// Builds dependency lists that include the project file, and rewrites the .ipj library and
    /// workspace paths so they resolve under the local download root.
    /// </summary>
    public class InventorProjectFileUtils
    {
        private EnhancedHierarchyItem m_projectFile = null;
        /// <summary>
        /// Holds the active .ipj path that was replaced, so ResetIpjFile can put it back. Empty
        /// means there is nothing to restore.
        /// </summary>
        private string m_prevIpjFile = String.Empty;

        public InventorProjectFileUtils()
        {
        }
        public EnhancedHierarchyItem ProjectFile
        {
            get
            {
                return m_projectFile;
            }
        }
        public ArrayList GetDependents(FileVersion fv, FileVersion.DependencyRelationEnum relations,
                                       bool packAndGo, bool getLatest, File.Attributes fileAttribs)
        {
            ArrayList deps;
            if (packAndGo)
            {
                deps = GetPackAndGoDependencyList(fv, relations, getLatest, fileAttribs);
            }
            else
            {
                deps = EnhancedHierarchyItem.GetDependencyList(fv, relations, false, true, true, fileAttribs);
            }

            // A project file has no project file of its own. For any other file, the .ipj is found
            // from the file's folder and added to the list.
            if (!Path.HasExtension(fv.Name, ".ipj"))
            {
                // determine the project file name
                EnhancedHierarchyItem ehi;
                if (EnhancedHierarchyItem.FindMatchingFileInList(deps, fv, out ehi) != -1)
                {
                    string childPath = ((VaultHierarchyItem)ehi).VirtualPath;
                    string parentPath = childPath.Substring(0, childPath.LastIndexOf('/'));

                    Folder parentFolder = Folders.GetFolderByPath(parentPath);

                    // retrieve the project file
                    FileVersion projFileVersion;
                    Folder parentFolderOfProject;
                    ProjectFileTools.FindProjectFileVersion(fv, parentFolder,
                                                            out projFileVersion, out parentFolderOfProject);

                    if (projFileVersion != null && parentFolderOfProject != null)
                    {
                        // initialize the project file
                        m_projectFile = new EnhancedHierarchyItem(parentFolderOfProject.FullName + '/' + projFileVersion.Name.ToString(), projFileVersion);
                        deps.Add(m_projectFile);
                    }
                }
            }

            return deps;
        }

        /// <summary>
        /// Makes sure everying is processed correctly.
        /// </summary>
        /// <param name="vp"></param>
        /// <param name="ehiList"></param>
        /// <param name="processedFiles"></param>
        private void ProcessDependency(FileVersion.Path vp, ArrayList ehiList, Hashtable processedFiles)
        {
            System.Collections.Generic.List<EnhancedHierarchyItem> copies = processedFiles[vp.File] as System.Collections.Generic.List<EnhancedHierarchyItem>;
            if (copies == null)
            {
                EnhancedHierarchyItem ehi = new EnhancedHierarchyItem(vp.VirtualPath,
                                                                      vp.FileVersion);
                ehiList.Add(ehi);

                copies = new System.Collections.Generic.List<EnhancedHierarchyItem>();
                copies.Add(ehi);
                processedFiles[vp.File] = copies;
            }
            else
            {
                bool pathIsNew = true;
                foreach (EnhancedHierarchyItem copy in copies)
                {
                    // check version and update
                    if (vp.FileVersion.VersionNumber > copy.FileVersion.VersionNumber)
                    {
                        copy.FileVersion = vp.FileVersion;
                    }

                    // check path and send off new ehi if something came up that wasn't on the list
                    if (String.Compare(vp.VirtualPath, ((VaultHierarchyItem)copy).VirtualPath, true) == 0)
                    {
                        pathIsNew = false;
                    }

                }

                if (pathIsNew)
                {
                    EnhancedHierarchyItem ehi = new EnhancedHierarchyItem
                        (vp.VirtualPath, copies[0].FileVersion);
                    ehiList.Add(ehi);
                    copies.Add(ehi);
                }
            }
        }

        /// <summary>
        /// Gets the pack and go dependency list. This will return a list that has the top level assembly
        /// dependents, all drawings, and AutoCAD DWGs, just one level deep.
        /// </summary>
        /// <param name="fileVersion"></param>
        /// <param name="relations"></param>
        /// <param name="getLatest"></param>
        /// <param name="fileAttribs"></param>
        /// <returns></returns>
        private ArrayList GetPackAndGoDependencyList(FileVersion fileVersion, FileVersion.DependencyRelationEnum relations,
                                                           bool getLatest, File.Attributes fileAttribs)
        {
            // must include children and latest! if you don't the client and server get to fight
            // the issue of not-exactly-matching file lists.
            ArrayList ehiList = new ArrayList();
            Hashtable processedFile = new Hashtable();
            int ctr = 0;

            // foreach be warned:  things are gonna change in there
            ArrayList startingPaths = fileVersion.GetChildPaths(true, getLatest, fileAttribs);
            foreach (FileVersion.Path vp in startingPaths)
            {
                // Only the first path is kept when it belongs to the root file itself. Later
                // occurrences of the root are skipped.
                if (vp.File.MasterId != fileVersion.MasterId || (vp.File.MasterId == fileVersion.MasterId && ctr == 0))
                {
                    ProcessDependency(vp, ehiList, processedFile);
                }
                ctr++;
            }
            ctr = 0;
            // relations == 0 means only the children are wanted. Otherwise presentations and
            // drawings that use these files are collected, then the drawings of those
            // presentations, then one level of their children.
            if (relations != 0)
            {

                // fv.GetDependencyPaths will not get children.  Do iteratively.
                FileVersion[] tmpPaths = new FileVersion[ehiList.Count];
                foreach (EnhancedHierarchyItem ehi in ehiList)
                    tmpPaths[ctr++] = ehi.FileVersion;

                ArrayList[] inorParents = FileVersions.GetPathAssociations(tmpPaths,
                    FileVersion.DependencyRelationEnum.Parent, false, getLatest, fileAttribs);
                ArrayList assmBlobs = new ArrayList();

                ctr = 0;
                for (; ctr < inorParents.Length; ctr++)
                {
                    if (inorParents[ctr] != null)
                    {
                        foreach (FileVersion.Path vp in inorParents[ctr])
                        {
                            // "Inaccessible" entries are kept as well, so a parent the user cannot
                            // see still occupies a place in the list.
                            if (Path.HasExtension(vp.FileVersion.Name, new string[] { ".ipn", ".idw", ".dwg" }) ||
                                (String.Compare(vp.FileVersion.Name, "Inaccessible", true) == 0))
                                if (vp.File.Id != fileVersion.File.Id)
                                    ProcessDependency(vp, assmBlobs, processedFile);
                        }
                    }
                }


                ArrayList idwList = new ArrayList();
                ctr = 0;
                foreach (EnhancedHierarchyItem ehi in assmBlobs)
                    if (Path.HasExtension(ehi.FileVersion.Name, ".ipn"))
                        idwList.Add(ehi.FileVersion);

                inorParents = FileVersions.GetPathAssociations(
                    (FileVersion[])idwList.ToArray(typeof(FileVersion)), FileVersion.DependencyRelationEnum.Parent, false, getLatest, fileAttribs);

                ctr = 0;
                for (; ctr < inorParents.Length; ctr++)
                {
                    if (inorParents[ctr] != null)
                    {
                        foreach (FileVersion.Path vp in inorParents[ctr])
                        {
                            if (Path.HasExtension(vp.FileVersion.Name, new string[] { ".idw", ".dwg" }) ||
                                (String.Compare(vp.FileVersion.Name, "Inaccessible", true) == 0))
                                if (vp.File.Id != fileVersion.File.Id)
                                    ProcessDependency(vp, assmBlobs, processedFile);
                        }
                    }
                }

                ehiList.AddRange(assmBlobs);


                // Search for any drawings.
                ArrayList nonCloakedFiles = new ArrayList();
                foreach (EnhancedHierarchyItem ehi in assmBlobs)
                {
                    // Cloaked files are left out when searching for their children.
                    if (!ehi.File.Cloaked)
                        nonCloakedFiles.Add(ehi.FileVersion);
                }
                FileVersion[] tmpNonCloakedPaths = (FileVersion[])nonCloakedFiles.ToArray(typeof(FileVersion));

                inorParents = FileVersions.GetPathAssociations(tmpNonCloakedPaths,
                    FileVersion.DependencyRelationEnum.Child, false, getLatest, File.Attributes.Hidden);

                ctr = 0;
                for (; ctr < inorParents.Length; ctr++)
                {
                    if (inorParents[ctr] != null)
                    {
                        foreach (FileVersion.Path vp in inorParents[ctr])
                            if (vp.File.Id != fileVersion.File.Id)
                                ProcessDependency(vp, ehiList, processedFile);
                    }
                }
            }

            return ehiList;
        }



        /// <summary>
        /// Returns false, and changes nothing, if any argument is null. For the project file, the
        /// path built from the virtual path is also kept in Tag, which GetNewWorkspace later reads.
        /// </summary>
        public bool FormLocalPathsFromVirtualPaths(ArrayList ehItems, string virtualRoot, string localRoot)
        {
            if (ehItems == null || virtualRoot == null || localRoot == null)
                return false;

            System.Collections.IEnumerator enumerator = ehItems.GetEnumerator();
            while (enumerator.MoveNext())
            {
                EnhancedHierarchyItem ehi = enumerator.Current as EnhancedHierarchyItem;
                if (ehi != null)
                {
                    // store the local path of the ipj file in the Tag
                    if (IsProjectFile(ehi))
                    {
                        ((VaultHierarchyItem)ehi).Tag = VaultHierarchyItem.FormLocalPathFromVirtualPath(
                            ((VaultHierarchyItem)ehi).VirtualPath, virtualRoot, localRoot);
                    }

                    // set the EHI's local path
                    ehi.LocalPath = FormLocalPathFromVirtualPath(ehi, virtualRoot, localRoot);
                }
            }
            return true;
        }

        public string FormLocalPathFromVirtualPath(EnhancedHierarchyItem ehi, string virtualRoot, string localRoot)
        {
            // The project file is always placed directly in the local root, whatever its vault
            // folder is.
            if (IsProjectFile(ehi))
            {
                return localRoot + System.IO.Path.DirectorySeparatorChar + ((VaultHierarchyItem)ehi).Name;
            }

            return VaultHierarchyItem.FormLocalPathFromVirtualPath(((VaultHierarchyItem)ehi).VirtualPath, virtualRoot, localRoot);
        }

        /// <summary>
        /// Returns the local folders of the project's libraries, joined by ";". Returns empty if
        /// there is no project file or it does not exist locally.
        /// </summary>
        public string GetXREFPath()
        {
            StringBuilder retString = new StringBuilder(String.Empty);
            if (m_projectFile == null || m_projectFile.LocalPath == String.Empty)
                return retString.ToString();

            System.IO.FileInfo projectFileInfo = new System.IO.FileInfo(m_projectFile.LocalPath);
            if (!projectFileInfo.Exists)
                return retString.ToString();

            Inventor.ApprenticeServerComponent apprentice = new Inventor.ApprenticeServerComponentClass();
            Inventor.FileLocations fileLocations = apprentice.FileLocations;

            // Set the Ipj file to our file
            m_prevIpjFile = fileLocations.FileLocationsFile;
            fileLocations.FileLocationsFile = m_projectFile.LocalPath;

            // NOTE:  This needs to be set otherwise this will affect the way XRef are resolved
            try
            {
                // A failure to set the workspace is ignored here, because only library paths are
                // read.
                fileLocations.Workspace = GetNewWorkspace(fileLocations.Workspace);
            }
            catch (Exception)
            {
            }

            int numLibs = 0;
            System.Array oLibNames = new string[0];
            System.Array oPaths = new string[0];
            fileLocations.Libraries(out numLibs, ref oLibNames, ref oPaths);

            bool firstPass = true;

            for (int i = 0; i < numLibs; i++)
            {
                string libname = oLibNames.GetValue(i).ToString();

                string partialPath;
                string fullPath;

                if (libname == "Content Center Components" || libname == "Content Center Files")
                {
                    // The ContentEnt components are stored in a different place so we don't need to do a relative to absolute path conversion
                    fullPath = fileLocations._GetLibraryVault(libname);
                    partialPath = GetPathRelativeToProjectFile(fullPath, "/");
                    partialPath = partialPath.Replace("/", "\\");
                }
                else
                {
                    fullPath = fileLocations._GetLibraryVault(libname);
                    partialPath = GetPathRelativeToProjectFile(fullPath, "/");                  
                }

                string newFullPath = projectFileInfo.DirectoryName + "\\" + partialPath;

                // Since we are combining to Path together we can get a pattern
                // of [...]\$/MODELS/IPJTest/IPJTest_Data\IPJTest_Data\IPJTest_Data\$/MODELS
                // thus we need to clean this up
                newFullPath = newFullPath.Replace("/", "\\");
                newFullPath = newFullPath.Replace("\\.\\", "\\");

                if (!firstPass)
                    retString.Append(";");

                firstPass = false;

                retString.Append(newFullPath);
            }

            ResetIpjFile();

            if (System.Runtime.InteropServices.Marshal.IsComObject(apprentice)) System.Runtime.InteropServices.Marshal.ReleaseComObject(apprentice);
            apprentice = null;
            // The COM object is released and finalizers are forced, so the Apprentice server lets
            // go of the .ipj before the caller uses the file.
            GC.Collect();
            GC.WaitForPendingFinalizers();

            return retString.ToString();
        }

        /// <summary>
        /// Updates the paths in the .ipj file so they can function on the local machine. This is needed
        /// for any plugin supporting Vault where the local path is different than the virtual path
        /// </summary>
        public void PostProcess()
        {
            // Rewrites each library in the local .ipj as a path relative to the project file. The
            // original vault path is kept for each library so it still maps back to the vault.
            if (m_projectFile == null || m_projectFile.LocalPath == "")
                return;

            // Check for ipj file existence before calling GC
            System.IO.FileInfo projectFileInfo = new System.IO.FileInfo(m_projectFile.LocalPath);
            if (!projectFileInfo.Exists)
                return;

            Inventor.ApprenticeServerComponent apprentice = new Inventor.ApprenticeServerComponentClass();

            // fails to update the ipj file if the ipj file is read-only
            System.IO.File.SetAttributes(m_projectFile.LocalPath, System.IO.FileAttributes.Normal);

            Inventor.FileLocations fileLocations = apprentice.FileLocations;

            m_prevIpjFile = fileLocations.FileLocationsFile;
            fileLocations.FileLocationsFile = m_projectFile.LocalPath;

            // set the workspace or replace() will be off the mark
            fileLocations.Workspace = GetNewWorkspace(fileLocations.Workspace);

            apprentice.MultiUserMode = Inventor.MultiUserModeEnum.kSingleUserMode;

            int numLibs = 0;
            System.Array oLibNames = new string[0];
            string[] libPaths;
            System.Array oPaths = new string[0];
            fileLocations.Libraries(out numLibs, ref oLibNames, ref oPaths);

            libPaths = new string[numLibs];

            for (int i = 0; i < numLibs; i++)
            {
                string libname = oLibNames.GetValue(i).ToString();

                // Handle Content Center Components
                if (libname == "Content Center Components" || libname == "Content Center Files")
                {
                    // Save the paths to be re-inserted later
                    libPaths[i] = fileLocations._GetLibraryVault(libname);

                    // The Content Center components are stored in a different place so we don't need to do a relative to absolute path conversion
                    string path = GetPathRelativeToProjectFile(libPaths[i], "/");

                    // Convert to the platform's path separator
                    path = path.Replace('/', System.IO.Path.DirectorySeparatorChar);

                    // Set the new content center path
                    fileLocations.ContentCenterPath = path;

                    // NOTE: If the library is empty, we need to make sure empty folders don't exist
                    System.IO.DirectoryInfo newDir = new System.IO.DirectoryInfo(fileLocations.ContentCenterPath);
                    // Delete(false) works only on an empty folder. The check keeps a missing or
                    // populated content folder from being removed or throwing.
                    if (newDir.Exists && (newDir.GetFiles().Length == 0) && (newDir.GetDirectories().Length == 0))
                    {
                        newDir.Delete(false);
                    }
                }
                else
                {
                    // Save the paths to be re-inserted later
                    libPaths[i] = fileLocations._GetLibraryVault(libname);

                    string fullPath = GetPathRelativeToProjectFile(libPaths[i], "/");

                    // The library is removed and added again to change its path. After that, its
                    // vault mapping is restored from the saved libPaths entry.
                    fileLocations.RemoveLibrary(libname);
                    fileLocations.AddLibrary(libname, fullPath);

                    fileLocations._SetLibraryVault(libname, libPaths[i]);
                }             
            }

            // This has to run before the release below, because it restores the user's previously
            // active project file.
            ResetIpjFile();

            if (System.Runtime.InteropServices.Marshal.IsComObject(apprentice)) System.Runtime.InteropServices.Marshal.ReleaseComObject(apprentice);
            apprentice = null;
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }   

        /// <summary>
        /// Strips the leading folders that fullPath shares with the project file's vault folder and
        /// returns the rest as "./rest" with no trailing delimiter. Example: project "$/A/B/x.ipj"
        /// and library "$/A/B/Lib" give "./Lib". The project file must be set.
        /// </summary>
        private string GetPathRelativeToProjectFile(string fullPath, string delimiter)
        {
            bool found = false;

            fullPath = fullPath.Trim();

            if (!fullPath.EndsWith(delimiter))
                fullPath = fullPath.Insert(fullPath.Length, delimiter);

            // Replace removes every occurrence of the name, not only the trailing one.
            string projectFilePath = ((VaultHierarchyItem)m_projectFile).VirtualPath.Replace(((VaultHierarchyItem)m_projectFile).Name, String.Empty);

            // Replace Vault paths with local paths
            while (!found)
            {
                int idxProjPath = projectFilePath.IndexOf(delimiter);
                int idxFullPath = fullPath.IndexOf(delimiter);

                if ((projectFilePath.Length > 1) && (fullPath.Length > 1) &&
                    (projectFilePath.Substring(0, idxProjPath).Equals(fullPath.Substring(0, idxFullPath))))
                {
                    projectFilePath = projectFilePath.Remove(0, idxProjPath + 1);
                    fullPath = fullPath.Remove(0, idxFullPath + 1);
                }
                else
                {
                    found = true;
                }
            }

            fullPath = fullPath.Insert(0, "./");
            if (fullPath.EndsWith(delimiter))
                fullPath = fullPath.Remove(fullPath.Length - delimiter.Length, delimiter.Length);

            return fullPath;
        }

        /// <summary>
        /// Maps the old workspace to the new
        /// </summary>
        /// <param name="oldWorkspace"></param>
        /// <returns></returns>
        private string GetNewWorkspace(string oldWorkspace)
        {
            // see if the project file has been previously fixed and contains
            // workspace settings that we need to override
            string tag;
            string newWorkspace = String.Empty;

            if (((VaultHierarchyItem)m_projectFile).Tag != null)
            {
                tag = ((VaultHierarchyItem)m_projectFile).Tag as String;

                if (tag.EndsWith(((VaultHierarchyItem)m_projectFile).Name))
                {
                    tag = tag.Remove(tag.LastIndexOf(((VaultHierarchyItem)m_projectFile).Name), ((VaultHierarchyItem)m_projectFile).Name.Length);

                    // Remove last backslash
                    tag = tag.Remove(tag.Length - 1, 1);
                }

                if (oldWorkspace.StartsWith(tag))
                    newWorkspace = oldWorkspace.Remove(0, tag.Length);

                // -- Inventor wants a leading dot ("."), not forward-slash ("/") in the workspace.
                // xref workspace/ or workspace/blah is invalid and causes crashes.
                newWorkspace = newWorkspace.Insert(0, ".");
            }
            else
            {
                newWorkspace = ".";
            }
            return newWorkspace;
        }

        /// <summary>
        /// Determines if an item is the same as the project file
        /// </summary>
        /// <param name="ehi"></param>
        /// <returns></returns>
        private bool IsProjectFile(EnhancedHierarchyItem ehi)
        {
            // All three must match: file id, version id and virtual path. Another version or copy
            // of the .ipj does not count.
            return m_projectFile != null &&
                ehi.File.Id == m_projectFile.File.Id &&
                ehi.FileVersion.Id == m_projectFile.FileVersion.Id &&
                ((VaultHierarchyItem)ehi).VirtualPath.Equals(((VaultHierarchyItem)m_projectFile).VirtualPath);
        }

        /// <summary>
        /// Make sure that the we get back the project file we started with
        /// </summary>
        public void ResetIpjFile()
        {
            // Does nothing unless a project file was swapped in. It clears the saved path after
            // restoring it, so a second call does nothing.
            if (m_prevIpjFile != String.Empty)
            {
                Inventor.ApprenticeServerComponent apprentice = new Inventor.ApprenticeServerComponentClass();

                Inventor.FileLocations fileLocations = apprentice.FileLocations;

                fileLocations.FileLocationsFile = m_prevIpjFile;

                if (System.Runtime.InteropServices.Marshal.IsComObject(apprentice)) System.Runtime.InteropServices.Marshal.ReleaseComObject(apprentice);

                apprentice = null;
                GC.Collect();
                GC.WaitForPendingFinalizers();


                m_prevIpjFile = String.Empty;
            }
        }
    }
}
