/*
 * Shared static helpers for this extension. Strings are served from an embedded resource, and maps
 * from file versions to related versions are built for batch plotting. GetRelatedFiles asks the
 * server for each input's references and keeps the .idw and .dwg files that are parents of them,
 * optionally swapping in their DWF files. GetReferencedFiles splits inputs by the Cloaked flag. It
 * resolves non-cloaked ones through the server, passing GetProjectFile as the handler that adds
 * each file's project file. Cloaked inputs map to null. Wherever a file is checked out, the latest
 * version that is not checked out is used instead.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Xml.Schema;
using Connectivity.Common;
using Connectivity.Common.BatchPlot;
using Connectivity.Explorer.BatchPlot;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;
using Files = Connectivity.Explorer.Document.Files;
using Folders = Connectivity.Explorer.Document.Folders;
using FileVersions = Connectivity.Explorer.Document.FileVersions;
using Connectivity.Proxies.Document;
using Connectivity.Services.Document;
using Path = Connectivity.Common.Utils.Path;
using Connectivity.Common.Utils;
using ResourceUtil = Connectivity.Common.ResourceUtil;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    public class Utilities
    {
        #region Embedded Resource Util
        /// <summary>
        /// One static instance serves every caller and reads the "Strings" resources embedded in
        /// this assembly.
        /// </summary>
        private static ResourceUtil m_resourceUtil = new ResourceUtil("Connectivity.Explorer.ExtensionHandlerInventor.Strings", System.Reflection.Assembly.GetExecutingAssembly());

        public static ResourceUtil ResourceUtil
        {
            get { return m_resourceUtil; }
        }
        #endregion

        #region BatchPlot
        /// <summary>
        /// Gets all the files that are refered from 'files'.
        /// </summary>
        /// <param name="files">the in files</param>
        /// <param name="useRelatedDwf">include DWF as part of the result set</param>
        ///<returns>list of all related files.</returns>
        /// 
        public static Dictionary<FileVersion, List<FileVersion>> GetRelatedFiles(List<FileVersion> files, bool useRelatedDwf)
        {
            Dictionary<FileVersion, List<FileVersion>> relateFiles = new Dictionary<FileVersion, List<FileVersion>>();
            try
            {
                //////////////////////////////////////////
                //Get all related iam, ipn, ipt, and dwg
                ////////////////////////////////////////
                Dictionary<FileVersion, List<FileVersion>> glossedFiles = FileVersionUtil.GetReferencedFilesFromServer(files, true, null, new FileVersionUtil.FilterFilesHandler(FileVersionUtil.RemoveManualAddedFiles));
                List<FileVersion> glossedDrawings = new List<FileVersion>();

                foreach (FileVersion inputFileVersion in glossedFiles.Keys)
                {
                    List<FileVersion> currentRelatedFileVersions = new List<FileVersion>();
                    // Despite its name, this holds all the referenced versions for one input. It
                    // is reassigned on each pass and becomes the search set for parent drawings.
                    glossedDrawings = glossedFiles[inputFileVersion];

                    List<FileVersion> drawingFiles = GetRelatedDrawingFiles(glossedDrawings);
                    if (useRelatedDwf)
                    {
                        //////////////////////////////////////////
                        //Get all the related dwf
                        ////////////////////////////////////////
                        List<FileVersion> orphanedFileVersions = new List<FileVersion>();
                        // Fills orphanedFileVersions by reference. The result list for the input
                        // holds those orphans first, followed by one DWF for each drawing found in
                        // the map.
                        Dictionary<FileVersion, FileVersion> relatedFilesMap = FileVersionUtil.GetAssociatedDwfFiles(drawingFiles, ref orphanedFileVersions);

                        currentRelatedFileVersions.AddRange(orphanedFileVersions);
                        foreach (FileVersion drawing in relatedFilesMap.Keys)
                        {
                            currentRelatedFileVersions.Add(relatedFilesMap[drawing]);
                        }
                    }
                    else
                        currentRelatedFileVersions = drawingFiles;

                    // Keyed by the original input version, so each input gets exactly one entry
                    // even when its list is empty.
                    relateFiles[inputFileVersion] = currentRelatedFileVersions;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return relateFiles;
        }

        public static Dictionary<FileVersion, List<FileVersion>> GetReferencedFiles(List<FileVersion> files, bool useRelatedDwf)
        {
            Dictionary<FileVersion, List<FileVersion>> referencedFiles = new Dictionary<FileVersion, List<FileVersion>>();
            Dictionary<FileVersion, List<FileVersion>> modifiedReferencedFiles = new Dictionary<FileVersion, List<FileVersion>>();
            List<FileVersion> glossedFileVersions = new List<FileVersion>();
            List<FileVersion> localFileVersions = new List<FileVersion>();

            foreach (FileVersion inputFileVersion in files)
            {
                // Non-cloaked inputs go to the server lookup. Cloaked ones are treated as local
                // and are not looked up.
                if (!inputFileVersion.File.Cloaked)
                {
                    //////////////////////////////////////////////////
                    // Get all input file that is in the Glossary.
                    // Build a list of these files
                    ////////////////////////////////////////////////

                    glossedFileVersions.Add(inputFileVersion);
                }
                else
                {
                    //////////////////////////////////////////////
                    // Local files are anything else
                    //////////////////////////////////////////

                    localFileVersions.Add(inputFileVersion);
                }
            }

            // get all glossary items
            if (glossedFileVersions.Count > 0)
            {
                try
                {
                    if (useRelatedDwf)
                    {
                        /////////////////////////////////////////////////////////
                        //Create the list glossed and local that also apply DWF
                        ///////////////////////////////////////////////////////
                        List<FileVersion> orphanedFileVersions = new List<FileVersion>();
                        // With DWF enabled, only the orphaned versions have their references
                        // fetched. A version that has an associated DWF is represented by that DWF
                        // alone.
                        Dictionary<FileVersion, FileVersion> relatedFilesMap = FileVersionUtil.GetAssociatedDwfFiles(glossedFileVersions, ref orphanedFileVersions);
                        modifiedReferencedFiles = FileVersionUtil.GetReferencedFilesFromServer(orphanedFileVersions, false, new FileVersionUtil.AddSpecialFilesHandler(GetProjectFile), new FileVersionUtil.FilterFilesHandler(FileVersionUtil.RemoveManualAddedFiles));
                        foreach (FileVersion fileVersion in modifiedReferencedFiles.Keys)
                        {
                            referencedFiles[fileVersion] = modifiedReferencedFiles[fileVersion];
                        }
                        foreach (FileVersion drawingFile in relatedFilesMap.Keys)
                        {
                            List<FileVersion> tempList = new List<FileVersion>();
                            tempList.Add(relatedFilesMap[drawingFile]);
                            // The key is the DWF, not the drawing, and its list contains just
                            // itself. Two drawings that share a DWF write the same entry.
                            referencedFiles[relatedFilesMap[drawingFile]] = tempList;
                        }
                    }
                    else
                        referencedFiles = FileVersionUtil.GetReferencedFilesFromServer(glossedFileVersions, false, new FileVersionUtil.AddSpecialFilesHandler(GetProjectFile), new FileVersionUtil.FilterFilesHandler(FileVersionUtil.RemoveManualAddedFiles));

                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }

            // get all local items
            foreach (FileVersion localFile in localFileVersions)
            {
                // Local files map to null rather than to an empty list, so callers must check the
                // value before using it.
                referencedFiles[localFile] = null;
            }

            return referencedFiles;
        }

        private static List<FileVersion> GetRelatedDrawingFiles(List<FileVersion> allRefrencedFiles)
        {
            List<FileVersion> drawingFileVersions = new List<FileVersion>();
            
            // Asks for parent dependencies, meaning the files that use the given versions. Each
            // array slot holds a list of paths, and only .idw and .dwg files are kept from them.
            ArrayList[] pathAssociations = FileVersions.GetPathAssociations(allRefrencedFiles.ToArray(),
               FileVersion.DependencyRelationEnum.ParentDependencies, false, true, File.Attributes.None);

            List<long> changedFiles = new List<long>();
            foreach (ArrayList dependents in pathAssociations)
            {
                foreach (FileVersion.Path path in dependents)
                {
                    if (Path.HasExtension(path.FileVersion.Name, ".idw") || Path.HasExtension(path.FileVersion.Name, ".dwg"))
                    {
                        // Two checks prevent duplicates. Contains catches a repeated
                        // non-checked-out version, and changedFiles, keyed by MasterId, catches a
                        // checked-out file seen again through another path.
                        if (!drawingFileVersions.Contains(path.FileVersion) && !changedFiles.Contains(path.FileVersion.File.MasterId))
                        {
                            //////////////////////////////////////////////////////////////////////////////////
                            // The following step only applies if the file is checked out
                            // if that is the case, we need to get the FileVersion that is not checkout
                            // The reason is that we need to be able to download the glossed file
                            // and modify it if needed.  Therefore we need FileVersion from the no COd file
                            //////////////////////////////////////////////////////////////////////////////////
                            if (!path.FileVersion.File.CheckedOut)
                            {
                                drawingFileVersions.Add(path.FileVersion);
                            }
                            else
                            {
                                changedFiles.Add(path.FileVersion.File.MasterId);
                                // The checked-out version is replaced by the latest version that
                                // is not checked out, so the drawing that is returned can be
                                // downloaded.
                                FileVersion pathFileVersionUncheckedOut = path.FileVersion.File.GetLatestUncheckedoutVersion();
                                drawingFileVersions.Add(pathFileVersionUncheckedOut);          
                            }
                                
                        }
                    }
                }
            }
            return drawingFileVersions;
        }

        /// <summary>
        /// Used as the AddSpecialFilesHandler in GetReferencedFiles. It maps each file with a
        /// listed extension to a one-element list holding its project file version, and files
        /// without a project file are left out.
        /// </summary>
        private static Dictionary<FileVersion, List<FileVersion>> GetProjectFile(List<FileVersion> files)
        {
            Dictionary<FileVersion, List<FileVersion>> projectFiles = new Dictionary<FileVersion, List<FileVersion>>(); //key=original, value = project file
            string[] extensions = new string[] { ".iam", ".ipn", ".ipt", ".idw", ".dwg" };
            Folder parentFolder=null;
            FileVersion projectFileVersion=null;
                        
            foreach (FileVersion fileVersion in files)
            {
                if (Path.HasExtension(fileVersion.Name, extensions))
                {
                    // Uses the first parent folder, so the file must have at least one. The same
                    // variable is then overwritten by the out parameter holding the project file's
                    // folder.
                    parentFolder = fileVersion.File.ParentFolders[0];
                    ProjectFileTools.FindProjectFileVersion(fileVersion, parentFolder, out projectFileVersion, out parentFolder);
                    if (projectFileVersion != null)
                    {
                        List<FileVersion> projectFileList = new List<FileVersion>();
                        if (!projectFileVersion.File.CheckedOut)
                        {
                            projectFileList.Add(projectFileVersion);
                            projectFiles[fileVersion] = projectFileList; 
                        }
                        else
                        {
                            // A checked-out project file is swapped for its latest version that is
                            // not checked out, as is done for drawings.
                            FileVersion uncheckedOutProjFileVersion = projectFileVersion.File.GetLatestUncheckedoutVersion();
                            projectFileList.Add(uncheckedOutProjFileVersion);
                            projectFiles[fileVersion] = projectFileList; 

                        }
                    }
                }
            }
            return projectFiles;
        }

        #endregion
    }
}
