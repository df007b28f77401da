// ReplaceExtension handler for Inventor files

using System;
using System.Collections;
using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	/// This class handles the replace extension finding and any special replace ext
    /// operations for Inventor files.
	/// </summary>
	public class ReplaceExtensionHandler : IReplaceExtensionHandler
	{

        #region Member Vars
        /// <summary>
        /// This helper is shared across calls and keeps a record of processed nodes. GetDependents
        /// clears that record before building, so results left over from an earlier call do not
        /// affect the new one.
        /// </summary>
        private GetFileVersionDependentsHelper m_fvdh = new GetFileVersionDependentsHelper();
        #endregion

        #region Constructor
        public ReplaceExtensionHandler()
        {

        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Builds a flat list in this order: the node for fileVersion, its filtered immediate
        /// head-file parents, the children of those parents, and the parents' project files.
        /// SetDefaultOpTypes treats element 0 as the root, so this order decides which node gets
        /// the root operation type.
        /// </summary>
        public ArrayList GetDependents(FileVersion fileVersion)
        {
            m_fvdh.ClearProcessed();
            
            // Build Operations Dependents Tree by finding immediate parents and children
            PluginOperationNode parent;
            parent = m_fvdh.BuildNode(fileVersion);
            ArrayList inputFiles = new ArrayList();
            // When BuildNode returns null, the list starts with the first parent, and that parent
            // becomes the root in SetDefaultOpTypes.
            if (parent != null)
                inputFiles.Add(parent);

            ArrayList opDeps;
			// Only parents that FilterParent accepts are kept, which leaves out the ContainerImage
			// class. Head files are requested.
			opDeps = m_fvdh.GetFilteredImmediateParents(inputFiles, new GetFileVersionDependentsHelper.FilterParentDelegate(FilterParent), 
				true, File.Attributes.HeadFile);
            inputFiles.AddRange(opDeps);
            foreach (PluginOperationNode opNode in opDeps)
            {
                // Parents may be checked out and are included with a warning.
                // TempCheckoutAllowedReset marks them so the child loop below leaves these
                // settings alone.
                opNode.CheckoutAllowed = true;
                opNode.IncludeInOperation = FileOperationAssistant.FileOpInclusionType.WARN;
                opNode.TempCheckoutAllowedReset = true;
            }

            ArrayList childDeps;
            // Children are gathered from the parents (opDeps), not from the original file.
            childDeps = m_fvdh.GetImmediateChildren(opDeps, true, File.Attributes.HeadFile);

            // Get the childDeps and set them to exclude with warning by default
            inputFiles.AddRange(childDeps);
            foreach (PluginOperationNode opNode in childDeps)
            {
                // A node that was already marked in the parent loop keeps its WARN inclusion.
                // Every other child is excluded and may not be checked out.
                if (!opNode.TempCheckoutAllowedReset)
                {
                    opNode.CheckoutAllowed = false;
                    opNode.IncludeInOperation = FileOperationAssistant.FileOpInclusionType.EXCLUDE;
                }
            }

            // Virtual paths must be filled in before GetParentProjectFiles, which looks up each
            // node's folder through opNode.VirtualPath.
            m_fvdh.GetVirtualPaths(inputFiles);

            // Only parents are searched for project files. The project files are added after the
            // children and are always excluded.
            ArrayList projectFiles = GetParentProjectFiles(opDeps);
            foreach (PluginOperationNode opNode in projectFiles)
            {
                opNode.CheckoutAllowed = false;
                opNode.IncludeInOperation = FileOperationAssistant.FileOpInclusionType.EXCLUDE;
            }
            inputFiles.AddRange(projectFiles);

            SetDefaultOpTypes(inputFiles);

            return inputFiles;
        }

        /// <summary>
        /// Get additional dependents specific to the parent op node.
        /// </summary>
        /// <param name="parentOpNode"></param>
        /// <returns></returns>
        public ArrayList GetAdditionalDependents(PluginOperationNode parentOpNode)
        {
            // Only get parent project file not already found by main method.
            if (FixReferenceUtils.IsProjectFile(parentOpNode.FileVersion.Name))
                return new ArrayList();
            // A node that already has ProjectFile set was linked during GetDependents, so nothing
            // further is returned for it.
            if (parentOpNode.ProjectFile != null)
                return new ArrayList();

            // Find the parent project file.
            ArrayList parentDeps = new ArrayList();
            parentDeps.Add(parentOpNode);
            ArrayList projDeps = GetParentProjectFiles(parentDeps);
            foreach (PluginOperationNode opNode in projDeps)
            {
                // Unlike in GetDependents, IncludeInOperation is not changed here.
                // SetDefaultOpTypes then gives the first project node the root operation type.
                opNode.CheckoutAllowed = false;
            }
            SetDefaultOpTypes(projDeps);

            return projDeps;
        }

        public bool IsFixableDependent(PluginOperationNode parent, PluginOperationNode child)
        {
            return true;
        }

        /// <summary>
        /// Returns false only for ContainerImage files, and true for every other file class.
        /// </summary>
        private bool FilterParent(FileVersion fv)
        {
            return fv.FileClass != Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.ContainerImage;
        }

        public ArrayList UpdateReferences(ArrayList opNodes, IProgressNotifier progressNotifier)
        {
            // Filled by FixReferenceUtils. Its count after the first step decides whether the
            // second step runs.
            ArrayList fixedNameFiles = new ArrayList(); // files deleted by Copy D or changed by RefSafe.

            // Build hash table from parent deps first,
            // then add children dependencies 
            Hashtable replacements = new Hashtable();

            // Assume a progress notifier.
            progressNotifier.NumFiles = opNodes.Count * 2;

            // Only the first node is read, so opNodes must be non-empty. If that node has no
            // ProjectFile, no update runs and an empty list is returned.
            PluginOperationNode op = opNodes[0] as PluginOperationNode;
            if (op.ProjectFile != null)
            {

                // Run Copy Design first.
                FixReferenceUtils.SetupReferenceReplacements(replacements, opNodes, fixedNameFiles, 
                                                progressNotifier, op.ProjectFile);                    
                
                // Copy Design will take care of everything, so
                // RefSafe won't need to run.
                if (fixedNameFiles.Count == 0)
                {
                    // Run RefSafe, Link Update and rename.
                    FixReferenceUtils.UpdateAllReferences(replacements, opNodes, false, fixedNameFiles,
                                        progressNotifier, op.ProjectFile);
                }
            }
            // The progress total is set to twice the node count (for example 10 for 5 nodes),
            // which covers one pass by each helper.
            return fixedNameFiles;
        }

        public string ValidateReplaceFile(File origFile, ArrayList deps, File newFile, Folder newFolder)
        {
            // An empty string means the replacement is valid. Each check below runs only while no
            // message has been set.
            string message = string.Empty;

            // Check if all in same database ID.
            message = FixReferenceUtils.CheckDatabaseId(origFile, newFile);
            if (message.Length == 0)
            {
                // Check if all in same COI.
                string commonCOI = FixReferenceUtils.GetCommonCOI(deps);
                // A folder outside the common COI path is still accepted when it matches one of
                // origFile's own parent folders, compared ignoring case. The StartsWith test, by
                // contrast, is case-sensitive.
                if (commonCOI.Length > 0)
                {
                    if (!newFolder.FullName.StartsWith(commonCOI))
                    {
                        bool isProjFileOriginalParent = false;
                        Folder[] origFolders = origFile.ParentFolders;
                        foreach (Folder folder in origFolders)
                        {
                            if (string.Compare(folder.FullName, newFolder.FullName, true) == 0)
                            {
                                isProjFileOriginalParent = true;
                                break;
                            }
                        }

                        if (!isProjFileOriginalParent)
                        {
                            // The message names the first dependent, so deps must be non-empty and
                            // hold PluginOperationNode items.
                            PluginOperationNode op = deps[0] as PluginOperationNode;
                            message = Utilities.ResourceUtil.Format("noCommonCOI", 
                                op.FileVersion.Name);
                        }
                    }
                }
                else
                {
                    // no common COI found.
                    message = Utilities.ResourceUtil.GetString("replaceNoCommonCOI");
                }
            }
            return message;
        }

        /// <summary>
        /// No restriction applies to any file name.
        /// </summary>
        public string GetReplaceFileRestriction(string fullFileName)
        {
            return string.Empty;
        }

        public bool IsPrecheckRequired(string fileName)
        {
            return false;
        }

        /// <summary>
        /// Always returns exactly one warning for parentName together with the question text. The
        /// caller receives both through the out list and the return value.
        /// </summary>
        public string GetDataLossWarnings(string parentName, out ArrayList warningsList)
        {
            warningsList = new ArrayList();
            warningsList.Add(new PluginStatus(parentName, PluginStatus.PluginStatusCode.WARNING, 
                Utilities.ResourceUtil.GetString("copyDesignDataLossWarning")));
            return Utilities.ResourceUtil.GetString("dataLossQuestion");
        }

        /// <summary>
        /// Replacing with a grandparent is never allowed.
        /// </summary>
        public bool IsReplaceWithGrandParentAllowed()
        {
            return false;
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Only nodes with a listed extension are searched. A node that has no project file stops
        /// the whole operation with an exception. The Hashtable, keyed by File, lets parents in the
        /// same project share one project node, and each parent's ProjectFile points to it.
        /// </summary>
        private ArrayList GetParentProjectFiles(ArrayList parentDeps)
        {
            Hashtable projDeps = new Hashtable();
            foreach (PluginOperationNode opNode in parentDeps)
            {

                if (Common.Utils.Path.HasExtension(opNode.FileVersion.Name, inventorExtensions))
                {
                    FileVersion pfv = null;
                    Folder virtFolder = Folders.GetFolderByPath(opNode.VirtualPath);
                    Folder pfvVirtDir = null;
                    ProjectFileTools.FindProjectFileVersion(opNode.FileVersion,
                        virtFolder, out pfv, out pfvVirtDir);
                    if (pfv != null)
                    {
                        File pftest = pfv.File;
                        // Moves to the latest version before the lookup, so both the key and the
                        // new node use pftest.FileVersion rather than pfv.
                        pftest.GetLatestFileVersion();
                        PluginOperationNode projOpNode = projDeps[pftest.FileVersion.File] as PluginOperationNode;
                        if (projOpNode == null)
                        {
                            projOpNode = new PluginOperationNode(pftest.FileVersion, pfvVirtDir.FullName);
                            projDeps[pftest.FileVersion.File] = projOpNode;
                        }
                        opNode.ProjectFile = projOpNode;
                    }
                    else
                        throw new Exception(Utilities.ResourceUtil.GetString("noProjectFile"));
                }
            }
            // Hashtable.Values has no defined order, so the order of project nodes is not
            // guaranteed.
            return new ArrayList(projDeps.Values);
        }

        private void SetDefaultOpTypes(ArrayList dependents)
        {
            // Returns early on an empty list, because element 0 is read next.
            if (dependents.Count == 0)
                return;

            PluginOperationNode parentNode = dependents[0] as PluginOperationNode;
            
            parentNode.OperationType = PluginOperationNode.FileOperationType.TEMP_DIR_CONTAINER_IN_ROOT;
            for (int d=1; d < dependents.Count; d++)
            {
                PluginOperationNode childNode = dependents[d] as PluginOperationNode;
                // A later node that already has the root type keeps it. Every other node gets the
                // separate folder-and-filename type.
                if (childNode.OperationType != PluginOperationNode.FileOperationType.TEMP_DIR_CONTAINER_IN_ROOT)
                    childNode.OperationType = PluginOperationNode.FileOperationType.SEPARATE_FOLDER_AND_FILENAME;
            }
        }

        #endregion

        #region Constants

        //IDW must be before IPT in all operations.
        private static readonly string[] inventorExtensions =
        {".iam", ".ipn", ".ipt", ".idw"} ;
        #endregion
    } // end class definition
}
