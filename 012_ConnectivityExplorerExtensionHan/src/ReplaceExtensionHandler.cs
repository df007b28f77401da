using System;
using System.IO;
using System.Collections;

using Connectivity.Common;
using PathUtils = Connectivity.Common.Utils.Path;
using Connectivity.Explorer.Document;
using Connectivity.Services.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    /// <summary>
    /// This class provides the replace command  handler
    /// </summary>
    public class ReplaceExtensionHandler : IReplaceExtensionHandler
    {
        // Member variables
        GetFileVersionDependentsHelper  m_fvdh = new GetFileVersionDependentsHelper();

        public ReplaceExtensionHandler()
        {
        }

        #region IReplaceExtensionHandler Members

        /// <summary>
        /// The method gets the list of dependents for the specified file version
        /// </summary>
        /// <param name="fileVersion"></param>
        /// <returns></returns>
        public ArrayList GetDependents(FileVersion fileVersion)
        {
            // Returns the file itself first, then its direct parents, then their other direct
            // children. SetDefaultOpTypes relies on the first entry being the file itself.
            PluginOperationNode parentOpNode;

            // Clears the helper's processed set so a previous call does not hide nodes.
            m_fvdh.ClearProcessed();

            parentOpNode = m_fvdh.BuildNode(fileVersion);

            ArrayList nodeList = new ArrayList();
            // If BuildNode returns null, the list has no own entry and the parent lookup starts
            // from an empty list. SetDefaultOpTypes then takes the first parent as the download
            // node, or fails if the list is empty.
            if (parentOpNode != null)
            {
                nodeList.Add(parentOpNode);
            }

            ArrayList immediateParents = m_fvdh.GetImmediateParents(nodeList, true);
            nodeList.AddRange(immediateParents);
            foreach (PluginOperationNode opNode in immediateParents)
            {
                // Parents may be checked out so that their references can be rewritten.
                opNode.CheckoutAllowed = true;
                opNode.IncludeInOperation = (byte)PluginOperationNode.IncludeInOpType.Dependent;
                opNode.TempCheckoutAllowedReset = true;
            }

            ArrayList immediateChildren = m_fvdh.GetImmediateChildren(immediateParents, true,
                Connectivity.Services.Document.File.Attributes.Dep_Synched);
            nodeList.AddRange(immediateChildren);
            foreach (PluginOperationNode opNode in immediateChildren)
            {
                // Children that were not also marked as parents are shown, but they are disabled
                // and cannot be checked out.
                if ( !opNode.TempCheckoutAllowedReset )
                {
                    opNode.CheckoutAllowed = false;
                    opNode.IncludeInOperation = (byte) PluginOperationNode.IncludeInOpType.Disabled;
                }
            }

            //  Temp: Generate virtual folder locations
            m_fvdh.GetVirtualPaths(nodeList);

            //  Set the parent to be downloaded and the other dependents to nothing.
            SetDefaultOpTypes(nodeList);

            return nodeList;
        }

        /// <summary>
        /// This method gets additional dependents that need to be processed
        /// as part of the operation
        /// </summary>
        /// <param name="parentOpNode"></param>
        /// <returns></returns>
        public ArrayList GetAdditionalDependents(PluginOperationNode parentOpNode)
        {
            return new ArrayList();
        }

        public bool IsFixableDependent(PluginOperationNode parent, PluginOperationNode child)
        {
            // The decision is made only from the two file names.
            return FixReferenceUtils.IsFixableDependent(parent.FileVersion.Name,
                child.FileVersion.Name);
        }
        /// <summary>
        /// The method replaces the dependents references to point to the replacement file
        /// </summary>
        /// <param name="opNodes"></param>
        /// <param name="progressNotifier"></param>
        /// <returns></returns>
        public ArrayList UpdateReferences(ArrayList opNodes, IProgressNotifier progressNotifier)
        {
            ArrayList drawingFilesWithDownloadErrors = new ArrayList();
            Hashtable folderNewFileNameHashtable = new Hashtable();

            // Each node is counted twice on the progress bar, once for setup and once for the
            // update.
            progressNotifier.NumFiles = opNodes.Count * 2;
            PluginOperationNode opNode = (PluginOperationNode) opNodes[0];
            
            FixReferenceUtils.SetupReferenceReplacements( folderNewFileNameHashtable, 
                                                          opNodes, 
                                                          drawingFilesWithDownloadErrors, 
                                                          progressNotifier );

            // References are rewritten only if every drawing downloaded. Otherwise the list of
            // failed drawings is returned without any change.
            if ( drawingFilesWithDownloadErrors.Count == 0 )
            {
                FixReferenceUtils.UpdateAllReferences( folderNewFileNameHashtable, 
                                                       opNodes, 
                                                       drawingFilesWithDownloadErrors, 
                                                       progressNotifier );
            }
                        
            return drawingFilesWithDownloadErrors;
        }
        
        /// <summary>
        /// Method determines if the replacement file is eligible to replace the original file. 
        /// </summary>
        /// <param name="originalFile"></param>
        /// <param name="deps"></param>
        /// <param name="newFile"></param>
        /// <param name="newFolder"></param>
        /// <returns></returns>
        public string ValidateReplaceFile(Connectivity.Services.Document.File originalFile, ArrayList deps, Connectivity.Services.Document.File newFile, Folder newFolder)
        {
            string errStr = string.Empty;

            return errStr;
        }
        
        /// <summary>
        /// Method determines if the replacement file has any expected restrictions prior to the replacement operation
        /// </summary>
        /// <param name="fullFileName"></param>
        /// <returns></returns>
        public string GetReplaceFileRestriction(string fullFileName)
        {
            // Returns null when the file may replace another. Otherwise it returns the message to
            // show.
            string retVal = null;
            DwgDatabase db = null;
            
            try
            {
                db = new DwgDatabase(fullFileName);
            }
            catch (Exception ex)
            {
                // A failed open, such as a password-protected file, reports the exception text as
                // the restriction.
                return ex.Message;
            }
            
            bool bIsSupported = db.IsSupportedFileVersion();

            // The version is checked before the type, and each path closes the database before
            // returning.
            if ( !bIsSupported )
            {
                db.Close();
                return Utilities.ResourceUtil.GetString( "renameACADOldVersion" );
            }

            // Only a plain AutoCAD drawing replaces without a restriction. Every other type gets a
            // message that names the file.
            if (db.GetDwgFileType() != DwgFileType.Acad)
                retVal = Utilities.ResourceUtil.Format("replaceFileIsNonAcad", Path.GetFileName(fullFileName));
            

            db.Close();
            return retVal;
        }


        /// <summary>
        /// Method determines if the parent file requires processing for data lost
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public bool IsPrecheckRequired(string fileName)
        {
            // Only DWG parents, by extension, need the pre-check.
            if (PathUtils.HasExtension(fileName, ".dwg"))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Scans the list of parents to obtain possibility for a datalos
        /// </summary>
        /// <param name="parentFileList"></param>
        /// <param name="warningsList"></param>
        /// <returns>Returns list of parent files that can cause potential data loss.</returns>
        public string GetDataLossWarnings(string parentsList, out ArrayList warningsList)
        {
            warningsList = null;
            return null;
        }

        /// <summary>
        /// Method to determine if the replacement file can replace the parent file of the original file
        /// </summary>
        /// <returns></returns>
        public bool IsReplaceWithGrandParentAllowed()
        {
            return true;
        }
        
        #endregion

        #region Utility Methods
        /// <summary>
        /// Marks the parent node to be downloaded and the remaining dependents for no operation.
        /// </summary>
        /// <param name="dependents">List of dependents.</param>
        private void SetDefaultOpTypes(ArrayList dependents)
        {
            // The first entry is the file itself and is downloaded. Every other node is set to no
            // operation.
            PluginOperationNode parentNode = dependents[0] as PluginOperationNode;
            parentNode.OperationType = PluginOperationNode.FileOperationType.Download;
            
            for (int i = 1; i < dependents.Count; i++)
            {
                PluginOperationNode tmpNode = dependents[i] as PluginOperationNode;
                tmpNode.OperationType = PluginOperationNode.FileOperationType.Nothing;
            }
        }

        #endregion
    }
}
