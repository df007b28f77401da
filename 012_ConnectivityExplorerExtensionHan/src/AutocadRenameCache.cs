using System;
using System.IO;

using System.Collections;

using Connectivity.Explorer.Document;

using Connectivity.Common;


using AceCopyDesign;
 
/* 
    The AutocadRenameCache class is used by the PluginInvokeHandler class to track which files have 
    been renamed in the Vault Explorer.  When AutoCAD files are renamed, the process is a little
    more complicated than just renaming the individual file.  The xrefs in each file must
    also be handled.  

    Although the Explorer acts as if each file rename process is atomic, the whole multifile
    AutoCAD rename process is not atomic.  When files are renamed, the xrefs are repaired so
    that they point to the new file.  All parent files that point to the file are opened, and 
    the xref is repaired so as to point to the new file.  Resolving this after file rename is
    problematic since it involves finding all the parent files that point to the file to be 
    renamed, and then opening those parent files to repair the xrefs.  This is time consuming
    and error prone.  To make the process more atomic, the data on files to be renamed is
    cached.  The caching is done in this class.  The whole rename operation is thus staged
    for each of the files being renamed.  When the user chooses to rename the set of files, the
    renaming operations begin.  First each parent file with a pointer to a file to be renamed 
    is opened and saved with the new reference pointer.  Afterwards the file with the proper
    change is saved with its new name.  In this way we can be sure that every parent file
    has its references properly updated before the code processes the file to be renamed.
*/
namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    /// <summary>
    /// Summary description for RenameCache.
    /// </summary>
    public class AutocadRenameCache
    {
        // Rename operation
        // key = path of the old filename
        // value = path of the new filename
        private Hashtable m_renameOps;

        // Reference replace list.  
        // For each parent that points to a node on the rename list, there is an entry for preloaded xref type.
        // The key is the filename for the parent that points to a file on the rename list.

        // parentXrefReplace is a hashtable of all the files that are pointed to by the file to be renamed
        // The key string is the file that is affected (the parent).  The value is an ArrayList of the files 
        // that the parent file points to.  This array then contains the new name of the parent pointing to
        // the file.
        private Hashtable m_parentXrefReplace;

        //this is a list of all files that need to be renamed.  This is used to ensure that we don't rename the
        //same file twice.  That should only happen for xref files (attach or overlay types)
        private ArrayList m_children = new ArrayList();

        // these are the config files (manually saved memento scheme files)	
        private ArrayList m_configFiles = new ArrayList();

        // Shared Folder Rename of Files - Map of all of the supported shared folders of the file.
        // map key = acmai filename; ArrayList = all shared directories separated by a "|".
        // we need to rename the actual AMCAI or AMCAD file with the new target name in all shared folders.
        private Hashtable m_renameSharedDirs = new Hashtable();

        public AutocadRenameCache()
        {
            m_renameOps = new Hashtable();
            m_parentXrefReplace = new Hashtable();
        }

        // Keep track of all shared folder files that have to be renamed.
        public void AddSharedFiles(PluginOperationNode opNode)
        {
            // only add if the rename dictionary doesn't already contain that file
            if (!m_renameSharedDirs.ContainsKey(opNode.LocalPath))
            {
                // The first registration for a path wins. Later nodes with different SharedDirs
                // are ignored.
                m_renameSharedDirs[opNode.LocalPath] = opNode.SharedDirs;
            }
        }

        // Keep track of configuration files, which are based on the DxC or WC name
        // If you rename the DxC or WC name, you must rename the configuration file
        public void AddConfigFiles(PluginOperationNode evp)
        {
            // Names are matched by exact, case-sensitive string equality.
            if (m_configFiles.IndexOf(evp.FileVersion.Name) == -1)
            {
                m_configFiles.Add(evp.FileVersion.Name);
            }
        }

        public bool IsConfigFile(PluginOperationNode evp)
        {
            if (m_configFiles.IndexOf(evp.FileVersion.Name) == -1)
            {
                // you didn't find the config file, I didn't find it either
                return false;
            }
            // got you!
            return true;
        }

        public void AddRename(string fileOld, string fileNew)
        {
            // A duplicate old path keeps its first target. The later new name is dropped without
            // any notice.
            if (!m_renameOps.Contains(fileOld))
            {
                m_renameOps.Add(fileOld, fileNew);
            }
        }

        // childOld and childNew are the paths to the original xref file and the new xref file.
        // parent is the path to the file that contains the reference
        public void AddReferenceReplace(string childOld, string childNew, string parent)
        {
            ArrayList references;

            // One parent can collect several replacements, one per renamed child it references.
            if ( m_parentXrefReplace.Contains(parent) )
            {
                references = m_parentXrefReplace[parent] as ArrayList;
                references.Add( new ReferenceReplace(childOld, childNew) );
            }
            else
            {
                ArrayList newReferences = new ArrayList();
                newReferences.Add(new ReferenceReplace(childOld, childNew));
                m_parentXrefReplace.Add(parent, newReferences);
            }
        }

        // Create a dependency graph to order the files to be renamed.  Files that are not dependent on
        // any other file will be processed first.  (Dependency on a file that is to be renamed).  These
        // independent files are moved to the output list and shuffled out of the dependency graph.  Eventually
        // all files will be added to the output list in order.
        private ArrayList GetProcessingOrder()
        {
            Hashtable indexNameTable = new Hashtable();
            Hashtable nameIndexTable = new Hashtable();

            int index = 0;
            // need to insert each key in the order 
            foreach (string key in m_parentXrefReplace.Keys)
            {
                nameIndexTable.Add(key, index);
                indexNameTable.Add(index, key);
                index++;
            }

            int numElements = indexNameTable.Count;
            bool [,] dependancyGraph = new bool[numElements, numElements];

            foreach (string key in m_parentXrefReplace.Keys)
            {
                int keyIndex = (int)nameIndexTable[key];
                ArrayList values = m_parentXrefReplace[key] as ArrayList;
                foreach (ReferenceReplace rr in values)
                {
                    string dependancy = rr.OldPath;
                    // An edge is recorded only when the child is itself a parent in the replace
                    // table. Children that are plain files add no ordering constraint.
                    if (nameIndexTable.Contains(dependancy))
                    {
                        int depIndex = (int)nameIndexTable[dependancy];
                        dependancyGraph[keyIndex, depIndex] = true;
                    }
                }
            }

            // transitive closure
            for (int i=0; i<numElements; i++)
            {
                for (int j=0; j<numElements; j++)
                {
                    if (dependancyGraph[i,j])
                    {
                        for (int k=0; k<numElements; k++)
                        {
                            if (dependancyGraph[j,k])
                            {
                                dependancyGraph[i,k] = true;
                            }
                        }
                    }
                }
            }

            bool[] alreadyProcessed = new bool[numElements];
            // now remove all independant files
            ArrayList results = new ArrayList();

            for ( int row = 0; row < numElements; row++)
            {
                if ( alreadyProcessed[row] == false )
                {
                    int col = 0;
                    for ( col = 0; col < numElements; col++)
                    {
                        if ( dependancyGraph[row, col] == true)
                            break; // you found a dependency
                    }

                    if ( col == numElements ) // no dependency
                    {
                        string independantFile = indexNameTable[row] as string;
                        results.Add(independantFile);
                        for (col = 0; col < numElements; col++)
                            dependancyGraph[col, row] = false;
                        alreadyProcessed[row] = true;
                        // Setting row to -1 restarts the scan at row 0 after the loop increment,
                        // so an earlier row freed by this removal is picked up. Worst case is
                        // O(n^3). Rows that are still in a cycle are never emitted and silently
                        // drop out of the results.
                        row = -1;
                    }
                }
            }
			
            return results;
        }

        public bool PerformRename(IProgressNotifier progressNotifier, out ArrayList renameResults)
        {
            bool cancel = false;

            renameResults = new ArrayList();

            int numFiles = m_renameOps.Count;

            /* Ok, this is unfortunate but the progress bar is initialized with the number of
               files to be renamed.  The way this is done after processing...is also not ideal
               but I didn't architect this application.
             */
            if ( m_parentXrefReplace.Count > 0 )
            {
                DwgDatabase db = null;
                try
                {					
                    IDictionaryEnumerator parentReplaceEnum = m_parentXrefReplace.GetEnumerator();
                    // The progress total is one step per parent plus one per reference, on top of
                    // the plain renames. This matches one IncrementProgress per reference and one
                    // per parent. For example, 2 renames and 1 parent with 3 references give 2 + 1
                    // + 3 = 6.
                    numFiles += m_parentXrefReplace.Count;
                    while (parentReplaceEnum.MoveNext())
                    {
                        ArrayList referenceList = parentReplaceEnum.Value as ArrayList;
                        numFiles += referenceList.Count;
                    }
                    progressNotifier.NumFiles = numFiles; // initialize the progress bar
                    parentReplaceEnum.Reset();			

                    // gather a list of the parents that contain the files to be renamed
                    ArrayList parentList = GetProcessingOrder();

                    foreach (string parent in parentList)
                    {						
                        ArrayList parentReplaceList = m_parentXrefReplace[parent] as ArrayList;
                        bool parentIsProject = FixReferenceUtils.IsAceProjectFile(parent);
                        bool parentIsDwg =     FixReferenceUtils.IsDwgFile(parent);
                        bool parentIsDgn =     FixReferenceUtils.IsDgnFile(parent);

                        progressNotifier.LabelText = CommonProgressDlg.FormatLabelText(
                            string.Format(Utilities.ResourceUtil.GetString("renameProcessingFile"), Path.GetFileName(parent)), '\\');

                        AceCDProject project = new AceCDProject();
                        ArrayList nodes = new ArrayList();

                        if ( parentIsProject )
                        {
                            // the opNode has to be added to the list of ops.  Really, we were just using
                            // this operation node to normalize the file name, but we actually need to do 
                            // the work on this file as well.
                            AceOperationNode opNode = new AceOperationNode(parent, Path.GetFileName(parent), 
                                Path.GetDirectoryName(parent), AceOperationNode.FileOperationType.OperationRename);
                            nodes.Add(opNode);
                        }
                        // must use Spoon API to open DWG or DGN file
                        else if ( parentIsDwg || parentIsDgn )
                        {
                            try
                            {
                                db = new DwgDatabase(parent);
                            }
                            catch(Exception)
                            {
                                renameResults.Add(new AutocadRepairFileResult(parent, false, Utilities.ResourceUtil.GetString("renameCannotOpenFile")));
                            }

                            // If the constructor threw, db is still null or holds the previous
                            // parent's closed database. This call would then throw into the outer
                            // catch and end the whole parent loop.
                            if ( !db.IsSupportedFileVersion() )
                            {
                                renameResults.Add(new AutocadRepairFileResult(parent, false, Utilities.ResourceUtil.GetString("renameACADOldVersion")));
                                // Returns false with the cancel meaning, not an error flag.
                                // Parents already saved stay modified, and m_renameOps is never
                                // processed.
                                return false;
                            }
                        }

                        // update all child paths pointed to by the references in the main parent
                        foreach (ReferenceReplace rr in parentReplaceList)
                        {
                            // update the name on the filesys for each child matching all child paths
                            string pathOld = rr.OldPath.ToString();
                            string pathNew = rr.NewPath.ToString();						

                            // update status bar						
                            progressNotifier.LabelText = CommonProgressDlg.FormatLabelText(
                                string.Format(Utilities.ResourceUtil.GetString("renameRenamingFile"), 
                                Path.GetFileName(pathOld), Path.GetFileName(pathNew)), '\\');

                            // use cache to determine if file should be renamed
                            RenameResult result = null;
                            // A child referenced by several parents is copied only once. Later
                            // parents still get their references repaired.
                            if ( !m_children.Contains(pathOld) )
                            {
                                result = RenameFile(pathOld, pathNew);
                                if ( result != null )
                                {
                                    renameResults.Add(result);
                                }

                                // A null result means the target already existed. That case is not
                                // treated as a failure.
                                if ( result != null && !result.Success )
                                {
                                    if ( db != null )
                                    {
                                        db.Close();
                                    }
                                    return false;
                                }

                                m_children.Add(pathOld);
                            }

                            // update xref with new path
                            if ( FixReferenceUtils.IsAceProjectFile(pathOld) )
                            {
                                string aceOldFileName = Path.GetFileNameWithoutExtension(pathOld);
                                string aceNewFileName = Path.GetFileNameWithoutExtension(rr.NewPath.ToString());
                                string aceOldParent = Path.GetFileName(parent);
                                // When the child is an ACE project file, the parent's file name is
                                // rebuilt by swapping the child's base name into it. The parent is
                                // then copied to that name. For example, "Proj.wdp" with the child
                                // renamed from Proj to New gives "New.wdp".
                                string aceNewParent = CopyUtils.ReplaceString(aceOldParent, aceOldFileName, aceNewFileName);
                                string acePath = parent.Replace(aceOldParent, aceNewParent);
                                progressNotifier.LabelText = CommonProgressDlg.FormatLabelText(
                                    string.Format(Utilities.ResourceUtil.GetString("renameRenamingFile"), 
                                    Path.GetFileName(parent), Path.GetFileName(acePath)), '\\');

                                result = RenameFile(parent, acePath);
                                if ( result != null )
                                {
                                    renameResults.Add(result);
                                }
                            }
                            else // DWG (AX vs. desktop) or DGN File
                            {
                                string workDir = Path.GetDirectoryName(parent);
                                // relativeParent and relativePathOld are computed here but not
                                // passed on. The repair call receives the absolute paths.
                                string relativeParent = Utilities.FindRelativePath(workDir, pathNew);
                                string relativePathOld = Utilities.FindRelativePath(workDir, pathOld);

                                // add to the list of references to replace
                                if (parentIsProject)
                                {
                                    AceOperationNode opNode = new AceOperationNode(
                                        pathOld, Path.GetFileName(pathNew), Path.GetDirectoryName(pathNew),
                                        AceOperationNode.FileOperationType.OperationReplaceXref);
                                    nodes.Add(opNode);
                                }
                                else if ( parentIsDwg || parentIsDgn )
                                {							
                                    db.NewRepairRelativePaths(parent, pathOld, pathNew);					
                                }
                            }
                            progressNotifier.IncrementProgress();
                        }
                        
                        // save all project files with updated xref paths
                        try
                        {
                            if ( parentIsProject )
                            {
                                AceCDProject.Error err = project.UpdateProject(parent, nodes.ToArray(typeof(AceOperationNode)) as AceOperationNode[]);
                                if ( err != AceCDProject.Error.Success )
                                {
                                    renameResults.Add(new AutocadRepairFileResult(parent, 
                                        false, Utilities.ResourceUtil.GetString("acadFileSaveError")));
                                    // Leaves the parent loop, so later parents in the processing
                                    // order are not repaired. The plain renames below still run.
                                    break;
                                }
                            }
                            else if ( parentIsDwg || parentIsDgn )
                            {
                                // Saving happens only after every reference of this parent has
                                // been repaired, so each parent is written once.
                                db.Save(false);
                                db.Close();
                            }

                            if ( parentIsProject || parentIsDwg || parentIsDgn )
                            {
                                renameResults.Add(new AutocadRepairFileResult(parent, true));
                            }
                        }
                        catch (Exception)
                        {
							// report the error back to the user
                            renameResults.Add(new AutocadRepairFileResult(parent, false, Utilities.ResourceUtil.GetString("acadFileSaveError")));
                        }
                        progressNotifier.IncrementProgress();
                    }
                }	
                catch (Exception ex)
                {
                    // Any unexpected exception stops all remaining parents. The plain renames
                    // below still run afterwards.
                    renameResults.Add(new AutocadRenameErrorResult(ex.Message));
                }			
            }
            else
            {
                progressNotifier.NumFiles = numFiles;
            }

            if ( m_renameOps.Count > 0 )
            {
                IDictionaryEnumerator renameEnum = m_renameOps.GetEnumerator();

                // The file to be renamed may not necessarily have any parents, so process these files
                // separately.
                while ( renameEnum.MoveNext() )
                {
                    // Cancellation is only checked in this phase. A cancel during parent repair
                    // takes effect only here.
                    if ( progressNotifier.DialogCancelled )
                    {
                        cancel = true;
                        break;
                    }
                    string pathOld = renameEnum.Key as string;
                    string pathNew = renameEnum.Value as string;

                    // update status bar
                    progressNotifier.LabelText = CommonProgressDlg.FormatLabelText(
                        string.Format(Utilities.ResourceUtil.GetString("renameRenamingFile"), 
                            Path.GetFileName(pathOld), Path.GetFileName(pathNew)), '\\');

                    // Files already copied as children are not skipped here. Their target now
                    // exists, so RenameFile returns null and no duplicate result is added.
                    RenameResult result = RenameFile(pathOld, pathNew);

                    if ( result != null )
                    {
                        renameResults.Add(result);
                    }

                    progressNotifier.IncrementProgress();

                    if ( result != null && !result.Success )
                    {
                        return false;
                    }
                }
            }

            // True only when the user cancelled. A failed copy returns false early, and so does
            // normal completion.
            return cancel;
        }
        // Perform the actual renaming of the file.  First replace the filename, then go to any DWG or AMCAD
        // or AMCAI file and replace the so-called "work directory" with the new filename.
        private RenameResult RenameFile(string fileNameOld, string fileNameNew)
        {
            FileInfo fiOld = new FileInfo(fileNameOld);
            if (!fiOld.Exists)
            {
                // The old file is missing, which counts as a failure. The caller then aborts the
                // rename run.
                return new AutocadRenameFileResult(fileNameOld, fileNameNew, false);
            }

            FileInfo fiNew;
            try
            {
                fiNew = new FileInfo(fileNameNew);
            }
            catch
            {
                return new AutocadRenameFileResult(fileNameOld, fileNameNew, false);
            }

            // An existing target is left untouched, and the call returns null instead of a failure
            // result.
            if (!fiNew.Exists)
            {
                AutocadRenameFileResult result = null;
                //Work with .AMCAI Files
                try
                {
                    // try to copy the old filename to new filename
                    File.Copy(fileNameOld, fileNameNew);
                    // now copy those files to the proper shared directories.
                    ICollection listShares = m_renameSharedDirs[fileNameOld] as ICollection;
                    if (listShares != null)
                    {
                        foreach (string sharedDir in listShares)
                        {
                            // The shared folder copies use the same file names as the main copy.
                            // If any shared copy fails, the whole result is reported as failed,
                            // although the main copy and earlier shared copies are kept.
                            string oldFile = sharedDir + '\\' + Path.GetFileName(fileNameOld);
                            string newFile = sharedDir + '\\' + Path.GetFileName(fileNameNew);
                            File.Copy(oldFile, newFile);
                        }
                    }
                    result = new AutocadRenameFileResult(fileNameOld, fileNameNew, true);
                }
                catch
                {
                    // ouch, we couldn't copy
                    result = new AutocadRenameFileResult(fileNameOld, fileNameNew, false);
                }
                return result;
            }
            else
            {
                return null;
            }
        }

    }
}
