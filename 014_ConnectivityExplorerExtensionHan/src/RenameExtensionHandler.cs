/*
 * Handles renaming of Inventor files for the explorer. GetDependents and GetAdditionalDependents
 * build the operation-node lists and attach a project-file node to each valid Inventor parent;
 * those project nodes are not checked out. They also set default operation types. AcquireRename
 * records work in a shared InventorRenameCache: reference replacements in parents, project-file
 * and library mappings, or a plain rename. DoRename carries out that work, OnRenameSucceeded
 * updates part numbers, and PostProcess updates factory folders and then discards the cache. The
 * cache is created on first need by AcquireRename or GetDependents, so the rename steps act only
 * on what was acquired since the last PostProcess.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;
using Connectivity.Common.Utils;
using static Connectivity.Explorer.ExtensionHandlerInventor.Utilities;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    public class RenameExtensionHandler : IRenameExtensionHandler
    {
        /// <summary>
        /// .dwg counts as a valid parent only when the server classifies it as a Drawing;
        /// IsValidParent checks this.
        /// </summary>
        private static readonly string[] inventorExtensions =
        new string[] {
												".iam",
												".ipn",
												".ipt",
                                                ".idw",
                                                ".dwg"};
        /// <summary>
        /// This state is shared by the acquire, rename, success and post-process calls, and is null
        /// until something is acquired.
        /// </summary>
        private InventorRenameCache m_renameCache = null;
        private GetFileVersionDependentsHelper m_fvdh = new GetFileVersionDependentsHelper();

        public RenameExtensionHandler()
        {
        }

        /// <summary>
        /// With nothing acquired, the method reports failure and hands back null results instead of
        /// an empty list.
        /// </summary>
        public bool DoRename(Connectivity.Explorer.Document.IProgressNotifier progressNotifier, out ArrayList renameResults)
        {
            if (m_renameCache != null)
            {
                bool renamedOK = m_renameCache.PerformRename(progressNotifier, out renameResults);
                return renamedOK;
            }

            renameResults = null;
            return false;
        }

        /// <summary>
        /// The method returns false on both branches. Setting the cache to null means the next
        /// AcquireRename starts with a new, empty cache.
        /// </summary>
        public bool PostProcess(Connectivity.Explorer.Document.IProgressNotifier progressNotifier, out ArrayList renameResults)
        {
            if (m_renameCache != null)
            {
                renameResults = m_renameCache.UpdateFactoryFolders();
                m_renameCache = null;
            }
            else
            {
                renameResults = new ArrayList();
            }
            return false;
        }

        /// <summary>
        /// Determines whether the passed file name (a short name, sans path) is
        /// restricted from being set as a new name for a file being renamed.  This is
        /// used to prevent the illegal reserved filenames (e.g. CON or AUX) from being
        /// used to form file paths.  If the file name passed is valid, this function
        /// must return null.  If it is restricted from being set as a new name, this
        /// function must return the contents of the message to be displayed to the user,
        /// explaining why the name is not a valid new name.
        /// </summary>
        /// <param name="fileName">The short file name, sans path.</param>
        /// <returns></returns>
        public string GetRenameFileRestriction(string fileName)
        {
            // No name is ever restricted, so every proposed new name is accepted.
            return null;
        }

        public bool IsPrecheckRequired(FileVersion fileVersion)
        {
            return false;
        }

        public bool SupportsPartNumber()
        {
            return true;
        }

        public bool IsProjectFile(string fileName)
        {
            return Path.HasExtension(fileName, ".ipj");
        }

        /// <summary>
        /// Returns true only when the parent has a child dependency whose OperationNode is this
        /// exact node object and that is flagged ManualAdd. AcquireRename skips such parents, so it
        /// records no reference replacement in them.
        /// </summary>
        private bool IsManualAttachment(PluginOperationNode parent, PluginOperationNode child)
        {
            foreach (PluginVersionDependency pvd in parent.ChildDependencies)
                if (pvd.OperationNode == child)
                    if (pvd.ManualAdd)
                        return true;

            return false;
        }

        public void AcquireRename(File childFile,
                                  string newName,
                                  bool updatePartNumber,
                                  ArrayList operationNodes)
        {
            if (m_renameCache == null)
                m_renameCache = new InventorRenameCache();

            using (Apprentice app = new Apprentice())
            {
                // Get the item we are going to rename
                PluginOperationNode childOpNode = null;
                // The first unprocessed node for the renamed file takes the new name. One such
                // node must exist, because childOpNode is dereferenced right after the loop.
                foreach (PluginOperationNode node in operationNodes)
                {
                    if (!node.Processed && (node.FileVersion.File.Id == childFile.Id))
                    {
                        node.NewFileName = newName;
                        childOpNode = node;
                        break;
                    }
                }

                System.IO.FileInfo fi = new System.IO.FileInfo(childOpNode.LocalPath);
                // Only the file name changes and the directory is kept. For example, C:\w\a.ipt
                // renamed to b.ipt gives C:\w\b.ipt.
                string newPath = System.IO.Path.Combine(fi.DirectoryName, newName);

                // The part-number record is keyed on the node's own UpdatePartNumber flag. The
                // updatePartNumber argument is passed only to the reference-replace and rename
                // records.
                if (childOpNode.UpdatePartNumber)
                {
                    ReferenceReplace partReferenceReplace = new ReferenceReplace(fi.FullName, newPath,
                        childOpNode.UpdatePartNumber);
                    m_renameCache.AddUpdatePartNumberInfo(partReferenceReplace);
                }

                bool processed = false;

                // Every node is registered with the cache as a factory member (when it has a
                // factory) and as a shared file, before the filtering below decides which nodes
                // are parents to update.
                foreach (PluginOperationNode node in operationNodes)
                {
                    if (node.Factory != null)
                    {
                        m_renameCache.AddMember(node);
                    }
                    m_renameCache.AddSharedFiles(node);

                    // The case-insensitive path comparison leaves out the renamed file itself.
                    // Manually attached parents are skipped as well.
                    if ((string.Compare(node.LocalPath, childOpNode.LocalPath, true) != 0) &&
                        (!IsManualAttachment(node, childOpNode)))
                    {
                        fi = new System.IO.FileInfo(node.LocalPath);
                        if (Path.HasExtension(fi.FullName, inventorExtensions) && IsValidParent(node.FileVersion) && node.CheckoutAllowed)
                        {
                            // A parent without a project file is accepted only when its folder is
                            // a library; its mapping then records a null project path. Any other
                            // parent without a project file aborts the whole acquisition with the
                            // noProjectFile message.
                            if (node.ProjectFile == null)
                            {
                                string virtualFolderPath = node.VirtualPath.Substring(0, node.VirtualPath.LastIndexOf('/'));
                                Folder libCandidate = Folders.GetFolderByPath(virtualFolderPath);

                                if (libCandidate.IsLibrary)
                                {
                                    m_renameCache.AddProjectFileMapping(node.LocalPath, null);
                                }
                                else
                                {
                                    throw new Exception(ResourceUtil.GetString("noProjectFile"));
                                }
                            }
                            else
                            {
                                m_renameCache.AddProjectFileMapping(node.LocalPath, node.ProjectFile.LocalPath);
                            }
                            int numLibs = 0;
                            string[] libStr = new string[0];
                            string[] libPathStr = new string[0];
                            string[] virtualPathStr = new string[0];
                            Array oLibs = libPathStr;
                            Array oVirtualPaths = virtualPathStr;

                            // The Apprentice project file is switched to the parent's project only
                            // long enough to read its libraries, and the old setting is restored
                            // afterwards.
                            if (node.ProjectFile != null)
                            {
                                string oldProjectFile = app.ProjectFile;
                                app.ProjectFile = node.ProjectFile.LocalPath;

                                m_renameCache.AddProjectFileMapping(node.LocalPath, node.ProjectFile.LocalPath);

                                app.Libraries(out numLibs, ref oLibs, ref oVirtualPaths);

                                // Make a mapping between library names and fixed up vault paths
                                libStr = new string[numLibs];
                                // libStr[i] holds the vault path of the library named at oLibs[i].
                                // The two arrays share an index, which the lookup below relies on.
                                for (int i = 0; i < numLibs; i++)
                                {
                                    string libName = oLibs.GetValue(i).ToString();
                                    libStr[i] = app.GetLibraryVault(libName);
                                }
                                app.ProjectFile = oldProjectFile;
                            }

                            // Determine which library the component is part of
                            int foundLibIdx = -1;
                            int prevVaultPathLength = 0;
                            // Picks the library whose vault path is the longest prefix of the
                            // renamed file's virtual path. For example, with "$/Lib" and
                            // "$/Lib/Std" and the path "$/Lib/Std/bolt.ipt", the second wins
                            // because 9 > 5. The strict > keeps the earlier library on a tie.
                            for (int libNum = 0; libNum < numLibs; libNum++)
                            {
                                string library = libStr[libNum];
                                string vaultName = childOpNode.VirtualPath;
                                int libStrLength = library.Length;
                                int vaultNameLength = vaultName.Length;

                                if ((libStrLength > prevVaultPathLength) &&
                                    (vaultNameLength >= libStrLength) &&
                                    (vaultName.Substring(0,libStrLength) == library))
                                {
                                    prevVaultPathLength = libStrLength;
                                    foundLibIdx = libNum;

                                }
                            }

                            if (foundLibIdx != -1)
                            {
                                // Extract the folder structure that happened in Vault
                                string parentPath = childOpNode.LocalPath;
                                string vaultPath = childOpNode.VirtualPath.Substring(0, prevVaultPathLength);
                                string vaultRoot = string.Empty;

                                // Drops the first two characters and switches to backslashes, then
                                // looks for that folder chain in the local path. For example,
                                // "$/Lib/Std" becomes "Lib\Std"; in "C:\ws\Lib\Std\bolt.ipt" it is
                                // found at index 6, which gives vaultRoot "C:\ws\Lib\Std". If it
                                // is not found, vaultRoot stays empty.
                                vaultPath = vaultPath.Substring(2).Replace('/', '\\');
                                int ehiPath = parentPath.LastIndexOf(vaultPath + '\\');
                                if (ehiPath != -1)
                                {
                                    vaultRoot = parentPath.Substring(0, ehiPath + vaultPath.Length);
                                }

                                // foundLibIdx can be set only when libraries were read, and that
                                // requires node.ProjectFile. So this branch always has a project
                                // file.
                                m_renameCache.AddLibraryMapping(oLibs.GetValue(foundLibIdx).ToString(), vaultRoot,
                                    libStr[foundLibIdx], node.ProjectFile.LocalPath);
                            }

                            processed = true;
                            m_renameCache.AddReferenceReplace(childOpNode.LocalPath, newPath,
                                node.LocalPath, updatePartNumber);
                        }
                    }
                }

                // If no parent qualified for a reference replacement, the file is queued as a
                // stand-alone rename.
                if (!processed)
                    m_renameCache.AddRename(childOpNode.LocalPath, newPath, updatePartNumber);
            }
        }

        public void OnRenameSucceeded(ref ArrayList renameResults)
        {
            // Expects the cache to have been created by an earlier acquire or dependents call.
            m_renameCache.UpdatePartumber(ref renameResults);
        }


        /// <summary>
        /// Acquires all the additional dependents.
        /// </summary>
        /// <param name="parentOpNode">The parent operation node.</param>
        /// <returns></returns>
        public ArrayList GetAdditionalDependents(PluginOperationNode parentOpNode)
        {
            // Project files, and nodes that already have a project file, add no dependents.
            if (FixReferenceUtils.IsProjectFile(parentOpNode.FileVersion.Name))
                return new ArrayList();

            if (parentOpNode.ProjectFile != null)
                return new ArrayList();

            ArrayList childDeps = new ArrayList();
            childDeps.Add(parentOpNode);

            // Running the lookup on a one-item list sets parentOpNode.ProjectFile when it is a
            // valid parent, and returns its project node.
            ArrayList projectDeps = GetParentProjectFiles(childDeps);

            // Set Check out allowed for all the project files to false
            foreach (PluginOperationNode pvd in projectDeps)
            {
                pvd.CheckoutAllowed = false;
            }

            // Here the first project node in the list becomes CheckIn, and any later ones become
            // Export unless they match a DWF.
            SetDefaultOpTypes(projectDeps);

            return projectDeps;
        }

        /// <summary>
        /// Gets the Dependents for a given filename.
        /// This function return all the the dependents (file System ones and non pluggin ones) 
        /// only for the first level of dependents, It is to be overrided to get deeper dependents.
        /// </summary>
        /// <param name="fileVersion"></param>
        /// <param name="includeDwf"></param>
        /// <returns></returns>
        public ArrayList GetDependents(FileVersion fileVersion, bool includeDwf)
        {
            ArrayList parentDeps, refferenceChildVersions;
            ArrayList opNodes = RenameExtHandler.GetDependentOperationNodes(
                fileVersion,
                includeDwf,
                FilterParent,
                out refferenceChildVersions,
                out parentDeps);

            // For a presentation, each part-class referenced child is added and set as the Factory
            // of the first parent dependency; if there are several parts, the last one is kept. A
            // part itself is registered in the cache as a factory.
            if (fileVersion.FileClass == Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.Presentation &&
                refferenceChildVersions != null)
            {
                PluginOperationNode opChild = parentDeps[0] as PluginOperationNode;
                foreach (PluginOperationNode pvd in refferenceChildVersions)
                {
                    if (pvd.FileVersion.FileClass == Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.Part)
                    {
                        opNodes.Add(pvd);
                        if (m_renameCache == null)
                            m_renameCache = new InventorRenameCache();
                        opChild.Factory = pvd;
                    }
                }
            }
            else if (fileVersion.FileClass == Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.Part)
            {
                if (m_renameCache == null)
                    m_renameCache = new InventorRenameCache();
                m_renameCache.AddFactory(parentDeps[0] as PluginOperationNode);
            }

            // projFile
            PluginOperationNode pon = (PluginOperationNode)parentDeps[0];
            ArrayList pDeps = pon.ParentDependencies;
            if (pon.Factory != null)
                pDeps.Add(pon.Factory);

            m_fvdh.GetVirtualPaths(opNodes);

            ArrayList projectDeps = GetParentProjectFiles(pDeps);
            // Set Check out allowed for all tghe project files to false
            foreach (PluginOperationNode pvd in projectDeps)
            {
                pvd.CheckoutAllowed = false;
            }

            // Project nodes are appended after the dependents, so opNodes[0] stays the node that
            // SetDefaultOpTypes checks in.
            opNodes.AddRange(projectDeps);

            SetDefaultOpTypes(opNodes);

            return opNodes;
        }

        /// <summary>
        /// determines if the child in the plugin component is
        /// a fixable dependency. this won't be called unless 
        /// the plugin has already established that the child
        /// file is a plugin component. Thus a "true" return from 
        /// this method should be interpreted such that this function
        /// believes the plugin should be able to fix the reference
        /// if it has been disconnected.
        /// </summary>
        /// <param name="parent"></param>
        /// <param name="child"></param>
        /// <returns></returns>
        public bool IsFixableDependent(PluginOperationNode parent, PluginOperationNode child)
        {
            // Every dependent is treated as fixable.
            return true;
        }

        private bool FilterParent(FileVersion fv)
        {
            // No parent is filtered out.
            return true;
        }

        private bool IsValidParent(FileVersion fv)
        {
            if (Path.HasExtension(fv.Name, inventorExtensions))
            {
                if (Path.HasExtension(fv.Name, ".dwg"))
                {
                    if (fv.FileClass != Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.Drawing)
                        return false;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Parents that share a project File share one project node, because the Hashtable is keyed
        /// by File. Invalid parents are skipped and get no ProjectFile. The returned list follows
        /// Hashtable order, which is not defined.
        /// </summary>
        private ArrayList GetParentProjectFiles(ArrayList parentDeps)
        {
            Hashtable projFiles = new Hashtable();

            foreach (PluginOperationNode pvd in parentDeps)
            {
                if (IsValidParent(pvd.FileVersion))
                {
                    FileVersion projFileVersion = null;
                    Folder projFileParentFolder = null;

                    Folder parentFolder = Folders.GetFolderByPath(pvd.VirtualPath);
                    ProjectFileTools.FindProjectFileVersion(pvd.FileVersion, parentFolder,
                                                            out projFileVersion, out projFileParentFolder);

                    if (projFileVersion != null)
                    {
                        File projFile = projFileVersion.File;
                        // The node is built from the File's FileVersion read after the
                        // GetLatestFileVersion call, not from projFileVersion.
                        projFile.GetLatestFileVersion();

                        PluginOperationNode opNode = projFiles[projFile.FileVersion.File] as PluginOperationNode;
                        if (opNode == null)
                        {
                            opNode = new PluginOperationNode(projFile.FileVersion,
                                                             projFileParentFolder.FullName);
                            projFiles[projFile.FileVersion.File] = opNode;
                        }

                        pvd.ProjectFile = opNode;
                    }
                    else
                    {
                        // A valid Inventor parent with no project file found aborts the whole
                        // dependency build.
                        throw new Exception(ResourceUtil.GetString("noProjectFile"));
                    }
                }
            }
            return new ArrayList(projFiles.Values);
        }

        /// <summary>
        /// Sets the default Operation types.
        /// </summary>
        /// <param name="dependents">The dependents.</param>
        private void SetDefaultOpTypes(ArrayList dependents)
        {
            // An empty list is left untouched.
            if (dependents.Count == 0)
                return;

            // Check in the parent
            PluginOperationNode parent = dependents[0] as PluginOperationNode;

            parent.OperationType = PluginOperationNode.FileOperationType.CheckIn;

            // Get DWF and see if it is associated with the parent
            FileVersion dwf = parent.FileVersion.GetAssociatedDWFFileVersion();

            // Set operation types
            for (int i = 1; i < dependents.Count; i++)
            {
                PluginOperationNode node = dependents[i] as PluginOperationNode;
                // Nodes already set to CheckIn keep it. Any other node becomes CheckIn only when
                // it has the same MasterId as the first node's associated DWF, and Export
                // otherwise, including when there is no DWF.
                if (node.OperationType != PluginOperationNode.FileOperationType.CheckIn)
                {
                    if (dwf != null && dwf.MasterId == node.FileVersion.MasterId)
                    {
                        node.OperationType = PluginOperationNode.FileOperationType.CheckIn;
                    }
                    else
                    {
                        node.OperationType = PluginOperationNode.FileOperationType.Export;
                    }
                }
            }
        }
    }
}
