/*
 * Decides how Inventor-family files (.iam, .ipt, .ipn, .idw, .dwg) and their project file (.ipj)
 * take part in a copy-design operation. GetDependents builds the copy list: it gathers children,
 * then documentation parents, parents of presentation parents, and their siblings. It then locates
 * the project file, derives the project workspace as a virtual path, and sets the allowed and
 * default operation of each node. RemoveDocumentation and IncludeDocumentation are meant as a
 * pair: the first stashes documentation nodes and parent links in instance fields, and the second
 * puts them back and empties the stash. DoCopy must precede PostCopy, because DoCopy stores the
 * node list, reference map and progress notifier that PostCopy reuses. Most methods read
 * m_selectedFileVersion and m_projectNode, which GetDependents sets.
 */
using System;
using System.Collections;
using System.Windows.Forms;

using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using Connectivity.Common.Utils;
using static Connectivity.Explorer.ExtensionHandlerInventor.Utilities;
using DocumentServiceProxy = Connectivity.Proxies.Document.DocumentServiceProxy;
using Folder = Connectivity.Services.Document.Folder;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    /// <summary>
    /// Holds per-session state between the copy framework's calls, so one instance should serve one
    /// copy operation from GetDependents through PostCopy.
    /// </summary>
    public class CopyExtensionHandler : ICopyExtensionHandler
    {
        #region Variable Declaration
        /// <summary>
        /// Node for the project file found for the root file; when non-null it turns on reference
        /// replacement, workspace calculation and the REFERENCE-only treatment of the project node
        /// itself.
        /// </summary>
        private PluginOperationNode m_projectNode = null;
        private IProgressNotifier m_progressNotifier = null;
        /// <summary>
        /// Shown root folder; stays "$" unless GetDependents finds a project and recalculates it.
        /// </summary>
        private string m_rootFolder = "$";
        /// <summary>
        /// Project workspace as a virtual path with forward slashes; CalculateAvailableOperations
        /// only offers COPY to nodes whose virtual path lies under it.
        /// </summary>
        private string m_virtualCOI = string.Empty;
        /// <summary>
        /// Set by DoCopy and read again by PostCopy, so PostCopy works on the same node list.
        /// </summary>
        private ArrayList m_opNodes = null;
        /// <summary>
        /// Filled during DoCopy's reference setup and consumed by PostCopy's reference update.
        /// </summary>
        private Hashtable m_oldRefMap = null;
        /// <summary>
        /// The file version passed to GetDependents; RemoveDocumentation, CheckToIncludeIpn and
        /// CalculateAvailableOperations dereference it, so GetDependents has to run before them.
        /// </summary>
        private FileVersion m_selectedFileVersion = null;

        private bool m_updatePartNumber = false;
        /// <summary>
        /// Recomputed from scratch on every CalculateAvailableOperations pass.
        /// </summary>
        private bool m_hasCloakedFiles = false;

        /// <summary>
        /// Documentation nodes held back by RemoveDocumentation until IncludeDocumentation appends
        /// them again.
        /// </summary>
        private ArrayList m_docOpNodes = new ArrayList();
        /// <summary>
        /// Maps a node's FileVersion to the documentation parents detached from it, so
        /// IncludeDocumentation can reattach them.
        /// </summary>
        private Hashtable m_docDeps = new Hashtable();
        /// <summary>
        /// Extensions that count as Inventor files for parent lookup, project lookup and
        /// child-dependency handling; the project extension .ipj is not among them.
        /// </summary>
        private static readonly string [] inventorExtensions = new string[] { ".iam", ".ipn", ".ipt", ".idw", ".dwg" };
        #endregion
        #region ExtensionHandler Menu
        public ExplorerExtensionHandlerResult OnExecute()
        {
            return ExplorerExtensionHandlerResult.Visible;
        }

        /// <summary>
        /// Disables the command only for project files; a null file version leaves commandState
        /// untouched, and the method returns VisibleEnabled in every case.
        /// </summary>
        public ExplorerExtensionHandlerResult OnUpdate(FileVersion fv, ref ExplorerCommand.CommandState commandState)
        {
            if (fv!=null)
            {
                if (Connectivity.Common.Utils.Path.HasExtension( fv.Name, ".ipj"))
                {
                    commandState.Enabled = false;
                }
                else
                {
                    commandState.Enabled = true;
                }
            }
            return ExplorerExtensionHandlerResult.VisibleEnabled;
        }
        #endregion

        #region Perform Copy and Rename
        /// <summary>
        /// Returns true when the copy failed or was cancelled. Reference replacements are prepared
        /// only when a project node exists, and the file copy runs only if that step neither failed
        /// nor added any status to copyResults.
        /// </summary>
        public bool DoCopy(ArrayList opNodes, IProgressNotifier progressNotifier, out ArrayList copyResults)
        {
            bool operationFailedOrAborted = false;
            copyResults = new ArrayList();
            m_oldRefMap = new Hashtable();
            m_opNodes = opNodes;
            m_progressNotifier = progressNotifier;

            //set up reference replacements if copying from a project file                
            if (m_projectNode != null)
                operationFailedOrAborted = SetupReferenceReplacements(m_oldRefMap, m_opNodes, copyResults);

            //copy the design files
            if (copyResults.Count == 0 && !operationFailedOrAborted)
                operationFailedOrAborted = CopyFiles(m_opNodes, copyResults);

            return operationFailedOrAborted;
        }

        /// <summary>
        /// Relies on the map, node list and notifier that DoCopy stored. Without a project node it
        /// does nothing and returns false with an empty result list. UpdatePartNumber is passed
        /// through here to the reference update.
        /// </summary>
        public bool PostCopy(out ArrayList copyResults)
        {
            bool operationFailedOrAborted = false;
            copyResults = new ArrayList();

            if (m_projectNode != null)
                operationFailedOrAborted = FixReferenceUtils.UpdateAllReferences(m_oldRefMap, m_opNodes, 
                                                UpdatePartNumber, copyResults, m_progressNotifier, m_projectNode);

            return operationFailedOrAborted;
        }
        #endregion

        #region Show Copy Results
        /// <summary>
        /// Returns null when the change is allowed. Project files can never change state. A
        /// non-documentation file (anything but .idw, .dwg or .ipn) may not be set to NONE: an .ipt
        /// switched to NONE gets the "ignore" tooltip, while an .idw switched to NONE gets null.
        /// </summary>
        public string GetOperationStateRestriction(PluginOperationNode.FileOperationType newOpType, 
                                                    PluginOperationNode opNode)
        {
            string copyRestriction = null;
            if (Connectivity.Common.Utils.Path.HasExtension(opNode.OriginalFileName, ".ipj"))
                copyRestriction = ResourceUtil.GetString("toolTipCannotChangeIPJ");
            else if (!Connectivity.Common.Utils.Path.HasExtension(opNode.OriginalFileName, ".idw", ".dwg", ".ipn") &&
                    newOpType == PluginOperationNode.FileOperationType.NONE)
                copyRestriction = ResourceUtil.GetString("toolTipInventorIgnore");

            return copyRestriction;
        }
        #endregion
        #region Documentation Files
        public bool IsDocumentationAvailable()
        {
            return true;
        }

        /// <summary>
        /// True only for a .dwf of EngineeringRepresentation class whose parents are all .ipn, .idw
        /// or .dwg files. The first other parent returns false at once, and a .dwf with no parents
        /// also returns false. foundParentNode ends up as the last parent visited.
        /// </summary>
        private bool IsDocumentationDWFFile(string path, PluginOperationNode opNode, out PluginOperationNode foundParentNode)
        {
            foundParentNode = null;

            if (Connectivity.Common.Utils.Path.HasExtension( path, ".dwf") &&
                (opNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.EngineeringRepresentation))
            {
                foreach (PluginOperationNode parentNode in opNode.ParentDependencies)
                {
                    if (!Connectivity.Common.Utils.Path.HasExtension(parentNode.FileVersion.Name, ".ipn", ".idw", ".dwg"))
                        return false; // DWF has dependent that is not documentation
                    else
                       foundParentNode = parentNode;
                }
                return foundParentNode != null;
            }
            return false;
        }

        /// <summary>
        /// True when any direct parent has the same Id as the selected file version, that is, when
        /// the selected file uses this node.
        /// </summary>
        private bool CheckToIncludeIpn(PluginOperationNode node)
        {
            //Check if any of the parents is the selected file
            bool includeIpn = false;
            foreach(PluginOperationNode parentNode in node.ParentDependencies)
            {
                if (parentNode.FileVersion.Id == m_selectedFileVersion.Id)
                {
                    includeIpn = true;
                    break;
                } 
            }
            return includeIpn;
        }

        /// <summary>
        /// Requires both a documentation extension and the DesignRepresentation class, so a .dwg of
        /// any other class does not count.
        /// </summary>
        private bool HasDocumentationExtension(FileVersion fv)
        {
            if (Connectivity.Common.Utils.Path.HasExtension(fv.Name, ".ipn", ".idw", ".dwg") &&
                (fv.FileClass == DocumentServiceProxy.FileClassification.DesignRepresentation))
                return true;
            return false;
        }

        /// <summary>
        /// Splits copyList into nodes that stay and documentation that is held back in
        /// m_docOpNodes. It also detaches documentation parents from the nodes that stay, recording
        /// them in m_docDeps. The selected file itself always stays, as do documentation nodes the
        /// selected file directly feeds. Containment checks keep m_docOpNodes free of duplicates
        /// across repeated calls.
        /// </summary>
        public ArrayList RemoveDocumentation(ArrayList copyList)
        {
            ArrayList newCopyList = new ArrayList();
            foreach (PluginOperationNode opNode in copyList)
            {
                if (HasDocumentationExtension(opNode.FileVersion))
                {
                    // The selected file stays in the list even when it is documentation itself.
                    if (opNode.FileVersion.Id!=m_selectedFileVersion.Id)
                    {
                        // A presentation file whose parent is the selected file stays. Any other
                        // presentation, or one with no parents, is held back.
                        if (Connectivity.Common.Utils.Path.HasExtension(opNode.FileVersion.Name, ".ipn") &&
                            (opNode.ParentDependencies.Count>0))
                        {
                            bool includeIpn = CheckToIncludeIpn(opNode);
                            if (includeIpn)
                                newCopyList.Add(opNode);
                            else if (!m_docOpNodes.Contains(opNode))
                                m_docOpNodes.Add(opNode);                            
                        }
                        else
                        {
                            if (!m_docOpNodes.Contains(opNode))
                                m_docOpNodes.Add(opNode);
                        }
                    }
                    else
                        newCopyList.Add(opNode);
                }
                else 
                {
                    // Check if it is dwf documentation file
                    PluginOperationNode parentOPNode;
                    // A visualization .dwf follows the decision made for its documentation parent
                    // rather than for itself, so it stays or goes together with that parent.
                    if (IsDocumentationDWFFile(opNode.FileVersion.Name, opNode, out parentOPNode))
                    {
                        if (parentOPNode.FileVersion.Id != m_selectedFileVersion.Id)
                        {
                            if (Connectivity.Common.Utils.Path.HasExtension(parentOPNode.FileVersion.Name, ".ipn") &&
                                (parentOPNode.ParentDependencies.Count > 0))
                            {
                                bool includeIpn = CheckToIncludeIpn(parentOPNode);
                                if (includeIpn)
                                    newCopyList.Add(opNode);
                                else if (!m_docOpNodes.Contains(opNode))
                                    m_docOpNodes.Add(opNode);
                            }
                            else
                            {
                                if (!m_docOpNodes.Contains(opNode))
                                    m_docOpNodes.Add(opNode);
                            }
                        }
                        else
                            newCopyList.Add(opNode);
                    }
                    else
                    {
                        // we need to remove any doc files from being parents of non-doc files
                        newCopyList.Add(opNode);
                        // Parents are collected first and removed in a second loop, because
                        // removing from ParentDependencies while enumerating it would break the
                        // foreach.
                        ArrayList removeDocs = new ArrayList();
                        foreach (PluginOperationNode parOpNode in opNode.ParentDependencies)
                        {
                            if (HasDocumentationExtension(parOpNode.FileVersion))
                            {
                                // A documentation parent that is the selected file remains linked.
                                if (parOpNode.FileVersion.Id!=m_selectedFileVersion.Id)
                                    removeDocs.Add(parOpNode);
                            }
                        }
                        foreach (PluginOperationNode removeOpNode in removeDocs)
                        {
                            opNode.ParentDependencies.Remove(removeOpNode);
                        }
                        // Stored even when the list is empty; IncludeDocumentation then adds
                        // nothing for that node.
                        m_docDeps[opNode.FileVersion] = removeDocs;
                    }
                }
            }
            return newCopyList;
        }
        /// <summary>
        /// Undoes RemoveDocumentation. It re-adds the detached parent links of every node whose
        /// FileVersion key is in m_docDeps, then appends the held-back documentation nodes at the
        /// end of copyList. Clearing both stashes afterwards means a second call adds nothing.
        /// </summary>
        public ArrayList IncludeDocumentation(ArrayList copyList)
        {
            foreach (PluginOperationNode opNode in copyList)
            {
                ArrayList docDeps = m_docDeps[opNode.FileVersion] as ArrayList;
                if (docDeps != null)
                    opNode.ParentDependencies.AddRange(docDeps);
            }

            copyList.AddRange(m_docOpNodes);
            m_docOpNodes.Clear();
            m_docDeps.Clear();
            return copyList;
        }
        #endregion

        /// <summary>
        /// Also true for .ipn, .idw and .dwg, not only for parts and assemblies.
        /// </summary>
        private bool HasInventorExtension(string path)
        {
            return Connectivity.Common.Utils.Path.HasExtension(path, inventorExtensions);
        }

        /// <summary>
        /// Builds the ordered copy list for fileVersion. It holds the children first, then
        /// siblings, then documentation parents, and the project node last if one is found. It then
        /// computes virtual paths, available operations and defaults. With relation None only the
        /// child tree is used.
        /// </summary>
        public ArrayList GetDependents(FileVersion fileVersion, FileVersion.DependencyRelationEnum relation, bool getLatest)
        {
            GetFileVersionDependentsHelper gfvdHelper = new GetFileVersionDependentsHelper(fileVersion);

            //get children
            ArrayList dependents = gfvdHelper.GetChildDependents(true, getLatest, Connectivity.Services.Document.File.Attributes.None);
            // For a PhysicalRepresentation root, Documentation-class children are dropped. The
            // loop runs backwards to index 1 so RemoveAt does not shift entries still to be
            // visited, and entry 0, the node they are detached from, is kept.
            if (fileVersion.FileClass == DocumentServiceProxy.FileClassification.PhysicalRepresentation)
            {
                PluginOperationNode parNode = dependents[0] as PluginOperationNode;
                for (int i = dependents.Count - 1; i > 0; i--)
                {
                    PluginOperationNode opNode = dependents[i] as PluginOperationNode;
                    if (opNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.Documentation)
                    {
                        dependents.RemoveAt(i);
                        parNode.RemoveChildNode(opNode);
                    }
                }
            }

            // Recorded here because later steps (CalculateAvailableOperations,
            // RemoveDocumentation) compare nodes against it.
            m_selectedFileVersion = fileVersion;

            //get parents
            if (relation != FileVersion.DependencyRelationEnum.None)
            {
                // Only Inventor-type nodes are asked for parents; other children never pull in
                // parents.
                ArrayList iamParents = new ArrayList();
                foreach (PluginOperationNode opNode in dependents)
                {
                    if(HasInventorExtension(opNode.FileVersion.Name))
                        iamParents.Add(opNode);
                }

                // FilterParent limits the parent query to documentation design files (.ipn, .idw
                // or .dwg of DesignRepresentation class).
                ArrayList parents = gfvdHelper.GetFilteredImmediateParents(iamParents, new GetFileVersionDependentsHelper.FilterParentDelegate(this.FilterParent), getLatest, Connectivity.Services.Document.File.Attributes.None);                

                // A second round asks for the parents of presentation parents, for example a
                // drawing built on a presentation of the selected assembly.
                ArrayList ipnParents = new ArrayList();
                foreach (PluginOperationNode opNode in parents)
                    if (Connectivity.Common.Utils.Path.HasExtension(opNode.FileVersion.Name, ".ipn"))
                        ipnParents.Add(opNode);

                parents.AddRange(gfvdHelper.GetFilteredImmediateParents(ipnParents, new GetFileVersionDependentsHelper.FilterParentDelegate(this.FilterParent), getLatest, Connectivity.Services.Document.File.Attributes.None));
                                
                // Retrieve siblings
                ArrayList immediateSiblings = gfvdHelper.GetImmediateChildren(parents, getLatest , Connectivity.Services.Document.File.Attributes.None);

                // Siblings are appended before parents, after the original child tree.
                dependents.AddRange(immediateSiblings);
                dependents.AddRange(parents);
            }
            
            //Get virtual paths for each FV on the copy list
            gfvdHelper.GetVirtualPaths(dependents);

            // get project node
            if ((dependents != null) && (dependents.Count > 0))
            {
                // The project is searched from the folder of the first node's virtual path, and
                // only when that node has an Inventor extension.
                PluginOperationNode fvNode = dependents[0] as PluginOperationNode;
                if (HasInventorExtension(fvNode.FileVersion.Name) == true)
                {
                    FileVersion projectFV = null;
                    Connectivity.Services.Document.Folder projectFolder = null;
                    Connectivity.Services.Document.Folder rootFolder =
                        Connectivity.Explorer.Document.Folders.GetFolderByPath(fvNode.VirtualPath);
                    ProjectFileTools.FindProjectFileVersion(fvNode.FileVersion, rootFolder, out projectFV, out projectFolder);
                    if (projectFV != null)
                    {
                        Connectivity.Services.Document.File projectFile = projectFV.File;
                        // The latest version of the project file is used, not the version that was
                        // found.
                        projectFile.GetLatestFileVersion();
                        m_projectNode = new PluginOperationNode(projectFile.FileVersion, projectFolder.FullName);
                    }
                }
            }

            //Calculate the virtual cone of influence
            if (m_projectNode != null)
            {
                // The first node is linked to the project node before the workspace is calculated.
                PluginOperationNode opNode = dependents[0] as PluginOperationNode;
                opNode.ProjectFile = m_projectNode;
                CalculateVirtualConeOfInfluence();

                //Calculate the displayed Root Folder
                m_rootFolder = CopyUtils.CalculateRootFolder(dependents, m_virtualCOI);
                // The project node is appended last. CalculateAvailableOperations then gives it
                // REFERENCE only.
                dependents.Add(m_projectNode);
            }

            //Calculate avail operations for all nodes
            CalculateAvailableOperations(dependents);

            SetDefaultOpTypes(dependents);

            return dependents;
        }

        #region Override Dependency Methods

        /// <summary>
        /// Recomputes operations against a possibly different project node. projNode must be
        /// non-null because CalculateVirtualConeOfInfluence dereferences it, and GetDependents must
        /// already have set m_selectedFileVersion.
        /// </summary>
        public void RecalculateAvailableOperations(ArrayList copyFilesList, PluginOperationNode projNode)
        {
            m_projectNode = projNode;
            CalculateVirtualConeOfInfluence();
            CalculateAvailableOperations(copyFilesList);
        }

        /// <summary>
        /// Returns the operations the user may switch to, or null when none. Parts and assemblies
        /// (judged by LocalPath) get every supported operation other than the current one, in the
        /// order COPY, REFERENCE, NEW, NONE. Documentation design files get a fixed set that
        /// depends on their current operation, and all other files get null.
        /// </summary>
        public PluginOperationNode.FileOperationType[] GetAvailableOperations(PluginOperationNode opNode)
        {
            PluginOperationNode.FileOperationType[] operations = null;
            ArrayList availOps = new ArrayList();
            PluginOperationNode.FileOperationType[] listOfOps = { PluginOperationNode.FileOperationType.COPY,
                                                                  PluginOperationNode.FileOperationType.REFERENCE,
                                                                  PluginOperationNode.FileOperationType.NEW,
                                                                  PluginOperationNode.FileOperationType.NONE};

            if (Connectivity.Common.Utils.Path.HasExtension(opNode.LocalPath, ".ipt", ".iam"))
            {
                foreach (PluginOperationNode.FileOperationType newOp in listOfOps)
                {
                    if (opNode.IsOperationSupported(newOp, true, this) &&
                        opNode.OperationType != newOp)
                        availOps.Add(newOp);
                }
                // Copies the ArrayList into a typed array, keeping its order; for example an .ipt
                // currently on COPY that supports only COPY and REFERENCE yields { REFERENCE }.
                int i = 0;
                operations = new PluginOperationNode.FileOperationType[availOps.Count];
                foreach (PluginOperationNode.FileOperationType op in availOps)
                {
                    operations[i] = op;
                    i++;
                }
            }
            else if (HasDocumentationExtension(opNode.FileVersion))
                switch (opNode.OperationType)
                {
                    case PluginOperationNode.FileOperationType.COPY:
                        // When all children share this node's state, NONE and REFERENCE are
                        // offered. Otherwise NEW is added and REFERENCE is listed first.
                        if (CopyUtils.IsAllChildrenSameState(opNode, opNode.OperationType))
                            operations = new PluginOperationNode.FileOperationType[] 
                                { PluginOperationNode.FileOperationType.NONE, PluginOperationNode.FileOperationType.REFERENCE };
                        else
                            operations = new PluginOperationNode.FileOperationType[] 
                                { PluginOperationNode.FileOperationType.REFERENCE, PluginOperationNode.FileOperationType.NONE, PluginOperationNode.FileOperationType.NEW};

                        break;

                    case PluginOperationNode.FileOperationType.REFERENCE:
                        operations = new PluginOperationNode.FileOperationType[] 
                            { PluginOperationNode.FileOperationType.COPY, PluginOperationNode.FileOperationType.NONE };
                        break;

                    // NONE and NEW return null (no choices) when all children share the state, or
                    // when COPY is not supported.
                    case PluginOperationNode.FileOperationType.NONE:
                    case PluginOperationNode.FileOperationType.NEW:
                        if (!CopyUtils.IsAllChildrenSameState(opNode, opNode.OperationType))
                            if (opNode.IsOperationSupported(PluginOperationNode.FileOperationType.COPY, true, this))
                                operations = new PluginOperationNode.FileOperationType[] 
                                    { PluginOperationNode.FileOperationType.COPY, PluginOperationNode.FileOperationType.REFERENCE };
                        break;
                }
            return operations;
        }

        /// <summary>
        /// Gives documentation parents of a renamed part or assembly the same base name, but only
        /// for a documentation type that occurs exactly once among the parents. Example: with
        /// Bracket.ipt renamed to Bracket2.ipt and one .idw plus two .dwg parents, the .idw becomes
        /// Bracket2.idw and both .dwg names stay unchanged.
        /// </summary>
        public void MatchName(PluginOperationNode opNode)
        {
            string localPath = opNode.LocalPath;

            if (!Connectivity.Common.Utils.Path.HasExtension(localPath, ".iam", ".ipt"))
                return;

            // Counts are taken first so the second loop can tell whether a documentation type is
            // unique.
            int idwCount = 0;
            int dwgCount = 0;
            int ipnCount = 0;
            foreach (PluginOperationNode par_opNode in opNode.ParentDependencies)
            {
                if (Connectivity.Common.Utils.Path.HasExtension( par_opNode.LocalPath, ".idw"))
                    idwCount++;
                else if (Connectivity.Common.Utils.Path.HasExtension(par_opNode.LocalPath, ".dwg"))
                    dwgCount++;
                else if (Connectivity.Common.Utils.Path.HasExtension(par_opNode.LocalPath, ".ipn"))
                    ipnCount++;
            }

            foreach (PluginOperationNode par_opNode in opNode.ParentDependencies)
            {
                if ((Connectivity.Common.Utils.Path.HasExtension(par_opNode.LocalPath, ".idw") && idwCount == 1) ||
                    (Connectivity.Common.Utils.Path.HasExtension(par_opNode.LocalPath, ".dwg") && dwgCount == 1) ||
                    (Connectivity.Common.Utils.Path.HasExtension(par_opNode.LocalPath, ".ipn") && ipnCount == 1))
                {
                    string newDocEntry = System.IO.Path.GetFileNameWithoutExtension(opNode.NewFileName);
                    // The new base name is joined with the parent's own original extension.
                    par_opNode.NewFileName = newDocEntry + System.IO.Path.GetExtension(par_opNode.OriginalFileName);
                }
            }
        }

        /// <summary>
        /// Returns a message that blocks the copy, or null. Project files can never be copied.
        /// Without a project, only a standalone .ipt is allowed: one with no children that is
        /// neither Documentation nor PhysicalRepresentation class.
        /// </summary>
        public string GetCopyRestrictions(string fullFileName, PluginOperationNode rootOpNode)
        {
            if (Connectivity.Common.Utils.Path.HasExtension(rootOpNode.FileVersion.Name, ".ipj"))
                return ResourceUtil.GetString("CannotCopyProjectFile");
            if (m_projectNode == null)
            {
                if (!Connectivity.Common.Utils.Path.HasExtension(rootOpNode.FileVersion.Name, ".ipt"))
                    return ResourceUtil.GetString("noProjectFile");
                if ((rootOpNode.ChildDependencies.Count > 0) ||
                    (rootOpNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.Documentation) ||
                    (rootOpNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.PhysicalRepresentation))
                    return ResourceUtil.GetString("noProjectFile");
            }

            return null;
        }
        #endregion

        public bool IsFileAffectedByChildDeps(string fileName)
        {
            return HasInventorExtension(fileName);
        }

        /// <summary>
        /// Asks for a work-in-progress state when a presentation goes to NONE or COPY, or when a
        /// part or assembly goes to COPY or REFERENCE. Every other combination gives None.
        /// </summary>
        public PluginStateChangeAction GetStateChangeAction(PluginOperationNode.FileOperationType newOp,
                                                                  PluginOperationNode opNode)
        {
            PluginStateChangeAction stateChange = PluginStateChangeAction.None;
            if (Connectivity.Common.Utils.Path.HasExtension(opNode.OriginalFileName, ".ipn") &&
                (newOp == PluginOperationNode.FileOperationType.NONE ||
                 newOp == PluginOperationNode.FileOperationType.COPY))
                stateChange = PluginStateChangeAction.SetWIP;
            else if (Connectivity.Common.Utils.Path.HasExtension(opNode.OriginalFileName, ".iam", ".ipt") &&
                (newOp == PluginOperationNode.FileOperationType.COPY ||
                 newOp == PluginOperationNode.FileOperationType.REFERENCE))
                stateChange = PluginStateChangeAction.SetWIP;

            return stateChange;
        }

        public bool IsSupportingDocumentation(FileVersion fv)
        {
            return HasDocumentationExtension(fv);
        }

        public bool IsProjectFile(string fileName)
        {
            return Connectivity.Common.Utils.Path.HasExtension(fileName, ".ipj");
        }

        #region Join Folders
        /// <summary>
        /// With a project, the base folder is the workspace path computed by
        /// CalculateVirtualConeOfInfluence; without one it is the vault root "$".
        /// </summary>
        public string GetBaseFolderName()
        {
            return (m_projectNode != null) ? m_virtualCOI : "$";
        }

        public string GetRootFolderName()
        {
            return m_rootFolder;
        }

        public bool CopyToNewFolder()
        {
            return false;
        }
        #endregion

        /// <summary>
        /// Produces one data-loss warning per parent node and returns the question text shown with
        /// them.
        /// </summary>
        public string GetDataLossWarnings(ArrayList parentsList, out ArrayList  warningsList)
        {
            warningsList = new ArrayList();
            foreach (PluginOperationNode node in parentsList)
                warningsList.Add(new PluginStatus(node.OriginalFileName,
                    PluginStatus.PluginStatusCode.Warning, ResourceUtil.GetString("copyDesignDataLossWarning")));

            return ResourceUtil.GetString("dataLossQuestion");
        }

        /// <summary>
        /// Read by PostCopy and handed to the reference update.
        /// </summary>
        public bool UpdatePartNumber
        {
            get
            {
                return m_updatePartNumber;
            }
            set
            {
                m_updatePartNumber = value;
            }
        }

        public bool SupportsPartNumber()
        {
            return true;
        }

        /// <summary>
        /// Only meaningful after CalculateAvailableOperations has run, since that method resets and
        /// sets it.
        /// </summary>
        public bool HasCloakedFiles
        {
            get
            {
                return m_hasCloakedFiles;
            }
        }

        public bool ConifyChildren
        {
            get { return false; }
        }

        #region private methods
        /// <summary>
        /// Passed as the parent filter to GetFilteredImmediateParents; it returns true only for
        /// documentation design files.
        /// </summary>
        private bool FilterParent(FileVersion fv)
        {
            return HasDocumentationExtension(fv);
        }

        /// <summary>
        /// Forces every not-yet-processed descendant to REFERENCE only. Setting OperationProcessed
        /// stops the recursion from redoing a child reached through another path. It also makes
        /// CalculateAvailableOperations skip that child once, so the forced state is not
        /// overwritten.
        /// </summary>
        private void ResetChildrenOnSharedParent(PluginOperationNode opNode)
        {
            foreach (PluginVersionDependency verDep in opNode.ChildDependencies)
            {
                PluginOperationNode childOpNode = verDep.OperationNode;
                if (!childOpNode.OperationProcessed)
                {
                    childOpNode.AvailableOperations = 0;
                    childOpNode.SetOperationSupported(PluginOperationNode.FileOperationType.REFERENCE, true);
                    childOpNode.OperationType = PluginOperationNode.FileOperationType.REFERENCE;
                    childOpNode.OperationProcessed = true;
                    if (childOpNode.ChildDependencies.Count > 0)
                        ResetChildrenOnSharedParent(childOpNode);
                }
            }
        }

        /// <summary>
        /// Appends '/' unless already present, so a prefix test matches whole folder names. For
        /// example "$/Designs/" is not a prefix of "$/DesignsOld/a/", whereas "$/Designs" would be.
        /// An empty string stays empty.
        /// </summary>
        private string CopyVPWithTrailingSlash(string virtualPath)
        {
            string vp = virtualPath;
            if (vp.Length > 0 && vp[vp.Length - 1] != '/')
            {
                vp += '/';
            }
            return vp;
        }

        /// <summary>
        /// Rebuilds AvailableOperations for each node. Nodes that are shared, cloaked, the project
        /// node, or have unread children (unless auto-publishing documentation) get REFERENCE only,
        /// and so do all their descendants. Nodes under the project workspace get COPY, REFERENCE
        /// and, depending on type, NONE or NEW. All other nodes get REFERENCE only.
        /// </summary>
        public void CalculateAvailableOperations(ArrayList dependents)
        {
            string coi = string.Empty;
            bool rootFileIPN = false;

            // The first entry is taken as the root of the copy.
            if (((PluginOperationNode)dependents[0]).FileVersion.FileClass == DocumentServiceProxy.FileClassification.Documentation)
                rootFileIPN = true;

            // Without a project coi stays empty, and every virtual path starts with the empty
            // string, so every node passes the workspace test.
            if (m_projectNode != null)
                coi = CopyVPWithTrailingSlash(m_virtualCOI);

            m_hasCloakedFiles = false;
            int opCount = 0;
            //Calculate the available operations for all the dependent files
            foreach (PluginOperationNode opNode in dependents)
            {
                // Counted before the skip below, so opCount is 1 exactly for the first entry.
                opCount++;
                // A node already forced by ResetChildrenOnSharedParent keeps that state for this
                // pass. The flag is cleared so the next pass evaluates it again.
                if (opNode.OperationProcessed)
                {
                    opNode.OperationProcessed = false;
                    continue;
                }
                opNode.AvailableOperations = 0; //Clear the available ops
                if (opNode.FileVersion.File.Cloaked)
                    m_hasCloakedFiles = true;
                
                // Documentation, PhysicalRepresentation and cloaked files may not be checked out.
                if ( opNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.Documentation ||
                    opNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.PhysicalRepresentation ||
                    opNode.FileVersion.File.Cloaked)
                       opNode.CheckoutAllowed = false;

                // A node with several virtual paths is used in more than one place, so copying it
                // would affect the others. Such nodes, and the other listed cases, are pinned to
                // REFERENCE together with their children.
                if (opNode.VirtualPaths.Count > 1 ||
                    opNode == m_projectNode ||
                    ((opNode.RetrievedChildDeps == false) && (opNode.IsAutoPublishingDocumentation() == false)) ||
                    opNode.FileVersion.File.Cloaked)
                {
                    opNode.SetOperationSupported(PluginOperationNode.FileOperationType.REFERENCE, true);
                    opNode.OperationType = PluginOperationNode.FileOperationType.REFERENCE;
                    ResetChildrenOnSharedParent(opNode);
                }
                else
                {
                    string vp = CopyVPWithTrailingSlash(opNode.VirtualPath);
                    // Inside the workspace, or a .dwg that is not a design drawing, the node may
                    // be copied. The && binds tighter than ||, so the .dwg test stands as one
                    // alternative.
                    if (vp != null &&
                        (vp.StartsWith (coi,StringComparison.CurrentCultureIgnoreCase) ||
					    Connectivity.Common.Utils.Path.HasExtension (
                            opNode.FileVersion.Name, ".dwg") &&
                            opNode.FileVersion.FileClass != 
                                DocumentServiceProxy.FileClassification.DesignRepresentation))
                    {
                        bool ipnChild = (opNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.Documentation);
                        bool ipnParent = false;
                        foreach (PluginOperationNode parOpNode in opNode.ParentDependencies)
                        {
                            if (parOpNode.FileVersion.FileClass == DocumentServiceProxy.FileClassification.Documentation)
                            {
                                ipnParent = true;
                                break;
                            }
                        }
                        
                        // Documentation-class nodes get COPY only when they are the root of the
                        // list.
                        if (!ipnChild || opCount == 1)
                            opNode.SetOperationSupported(PluginOperationNode.FileOperationType.COPY, true);
                        // A node used by a Documentation-class parent loses COPY again, unless the
                        // root itself is Documentation class.
                        if (ipnParent && !rootFileIPN)
                            opNode.SetOperationSupported(PluginOperationNode.FileOperationType.COPY, false);

                        opNode.SetOperationSupported(PluginOperationNode.FileOperationType.REFERENCE, true);
                        // Documentation design files may be left out (NONE). Other nodes may
                        // become NEW only if they are not another version of the selected file,
                        // not auto-publishing documentation, and not tied to Documentation-class
                        // files in either direction.
                        if (HasDocumentationExtension(opNode.FileVersion))
							opNode.SetOperationSupported(PluginOperationNode.FileOperationType.NONE, true);
						else if (opNode.FileVersion.MasterId != m_selectedFileVersion.MasterId && 
                                !opNode.IsAutoPublishingDocumentation() &&
                                !ipnChild && !ipnParent)
							opNode.SetOperationSupported(PluginOperationNode.FileOperationType.NEW, true);

                        // Auto-published documentation keeps the same name as its source when
                        // copied.
                        if (opNode.IsAutoPublishingDocumentation())
                            opNode.CopyNameType = PluginOperationNode.GenCopyFileName.SAME;
                    }
                    else
						opNode.SetOperationSupported(PluginOperationNode.FileOperationType.REFERENCE, true);
                }
            }
        }

        /// <summary>
        /// Sets every node to REFERENCE. Auto-published documentation whose parent is the root
        /// becomes COPY, but only when the root supports COPY. Then COPY spreads upward from the
        /// root through UpdateTargetToCopy.
        /// </summary>
        private void SetDefaultOpTypes(ArrayList dependents)
        {
            PluginOperationNode rootNode = dependents[0] as PluginOperationNode;
            foreach (PluginOperationNode opNode in dependents)
            {
                opNode.OperationType = PluginOperationNode.FileOperationType.REFERENCE;
                if (opNode.IsAutoPublishingDocumentation() &&
                    rootNode.IsOperationSupported(PluginOperationNode.FileOperationType.COPY, false, this))
                {
                    foreach(PluginOperationNode parOpNode in opNode.ParentDependencies)
                        if (parOpNode == rootNode)
                        {
                            opNode.OperationType = PluginOperationNode.FileOperationType.COPY;
                            break;
                        }
                }
            }
            UpdateTargetToCopy(rootNode);
        }

        /// <summary>
        /// Sets COPY on this node where supported and recurses into every parent. A node reachable
        /// through several parents is visited once per path.
        /// </summary>
        private void UpdateTargetToCopy(PluginOperationNode opNode)
        {
            if (opNode!= null)
            {
                if (opNode.IsOperationSupported(PluginOperationNode.FileOperationType.COPY, false, this))
                    opNode.OperationType = PluginOperationNode.FileOperationType.COPY;
                foreach (PluginOperationNode parNode in opNode.ParentDependencies)
                {
                    UpdateTargetToCopy(parNode);
                }
            }
        }

        private bool SetupReferenceReplacements(Hashtable oldRefMap, ArrayList opNodes, ArrayList copyResults)
        {

            return FixReferenceUtils.SetupReferenceReplacements(oldRefMap, opNodes, copyResults, m_progressNotifier, m_projectNode);

        }

        /// <summary>
        /// Copies the nodes in list order and returns true only when the user cancelled. Nodes
        /// before the cancel are already processed. Every node is passed to CopyFile whatever its
        /// operation, the label changes only for COPY nodes, and only non-null statuses are
        /// collected.
        /// </summary>
        private bool CopyFiles(ArrayList opNodes, ArrayList copyResults)
        {
            bool abort = false;
            foreach (PluginOperationNode opNode in opNodes)
            {
                if (m_progressNotifier.DialogCancelled)
                {
                    abort = true;
                    break;
                }

                m_progressNotifier.IncrementProgress();
                if (opNode.OperationType == PluginOperationNode.FileOperationType.COPY)
                    m_progressNotifier.LabelText = string.Format(ResourceUtil.GetString("copyFileLabel"),
                                                                opNode.OriginalFileName, opNode.NewFileName);
                PluginStatus status = CopyExtHandler.CopyFile(opNode);
                if (status != null)
                    copyResults.Add(status);
            }
            return abort;
        }
        /// <summary>
        /// Downloads the project file to a temporary folder and reads its workspace through
        /// Apprentice, which is disposed right after. It then maps the temporary folder prefix onto
        /// the project's virtual path. Example: tempDir "C:\T\x", workspace "C:\T\x\Designs" and
        /// project path "$/Proj" give "$/Proj\Designs", and after the slash swap "$/Proj/Designs".
        /// </summary>
        private void CalculateVirtualConeOfInfluence()
        {
            string tempDir = Connectivity.Explorer.Document.Utilities.GetTemporaryDirName();
            string filepath = System.IO.Path.Combine(tempDir, m_projectNode.FileVersion.Name);
            string workspace = string.Empty;
            m_projectNode.FileVersion.DownloadFileVersion(tempDir, Connectivity.Explorer.Document.VaultUtils.CommandMultiSiteSyncProvider);

            using (Apprentice apprentice = new Apprentice())
            {
                apprentice.ProjectFile = filepath;
                workspace = apprentice.WorkSpace;
            }
            // Only occurrences of the temporary folder text are replaced. A workspace outside that
            // folder keeps its local path and will not match vault paths.
            m_virtualCOI = workspace.Replace(tempDir, m_projectNode.VirtualPath);
            // replace backslashes with forward slashes in the VP
            m_virtualCOI = m_virtualCOI.Replace("\\", "/");
            Connectivity.Explorer.Document.Utilities.DeleteTempDirectory(tempDir);
        }

        /// <summary>
        /// Validates a designated upload file.
        /// </summary>
        /// <param name="originalFile">The file.</param>
        /// <param name="newFile">The upload file.</param>
        public string ValidateReplaceFile(Connectivity.Services.Document.File originalFile, Connectivity.Services.Document.File newFile)
        {
			return FixReferenceUtils.CheckDatabaseId(originalFile, newFile);
        }
        #endregion
    }
}
