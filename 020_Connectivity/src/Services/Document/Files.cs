/*
 * Wraps the document service's file calls in client-side objects. Each public method turns File,
 * Folder or property objects into master ids, version ids or arrays, then calls a
 * DocumentServiceMethods function with the shared SecurityContext. It rebuilds the returned proxy
 * records as File, FileVersion, restriction, property or naming-scheme objects, and most methods
 * call BeginCall first. Batch methods match results to inputs by position, so the service's rows
 * must follow the order of the ids sent. Search methods pass through BuildWebConditions, which
 * appends a default condition unless the caller's conditions or attributes rule it out, and most
 * null service replies become empty lists.
 */
using Connectivity.Proxies.Document;
using Connectivity.Proxies.Utils;
using DocumentServiceProxy = Connectivity.Proxies.Document.DocumentServiceProxy;


namespace Connectivity.Services.Document
{
    public sealed class Files : Server.Base
    {
        internal FileVersions FileVersionServices = null;
        /// <summary>
        /// Folder service handed to Folder.Create when parent folders are built, so those Folder
        /// objects use it rather than this file service.
        /// </summary>
        internal Folders FolderServices = null;

        internal Files(Factory factory, SecurityContext securityContext, Folders folderServices, FileVersions fileVersionServices)
            : base(factory, securityContext)
        {
            FolderServices = folderServices;
            FileVersionServices = fileVersionServices;
        }
        /// <summary>
        /// Both factory properties hand out the factories of the Factory passed to the constructor.
        /// </summary>
        public File.IFactory FileFactory
        {
            get
            {
                return Factory.FileFactory;
            }
        }

        public FileVersion.IFactory FileVersionFactory
        {
            get
            {
                return Factory.FileVersionFactory;
            }
        }

        /// <summary>
        /// Fetches every version of the file by its master id and wraps each record as a
        /// FileVersion bound to this service; a null reply leaves the list empty.
        /// </summary>
        public System.Collections.ArrayList GetFileVersions(File file)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File[] protoVersions = DocumentServiceMethods.GetFilesByMasterId(SecurityContext, file.MasterId);
            System.Collections.ArrayList _fileVersions;
            _fileVersions = new System.Collections.ArrayList();
            if (protoVersions != null)
            {   //not a new file
                for (int i = 0; i < protoVersions.Length; i++)
                {
                    _fileVersions.Add(FileVersion.Create(protoVersions[i], this));
                }
            }
            return _fileVersions;
        }
        /// <summary>
        /// Returns all versions of all the given masters flattened into one list, in the service's
        /// order. An empty id array returns at once without a service call, and a null row list or
        /// a null Files entry is skipped.
        /// </summary>
        public System.Collections.ArrayList GetFileVersionsByMasterIds(long[] masterIds)
        {
            BeginCall(this, System.EventArgs.Empty);
            System.Collections.ArrayList fileVersions = new System.Collections.ArrayList();
            if (masterIds.Length == 0)
            {
                return fileVersions;
            }
            DocumentServiceProxy.FileArray[] allFilesArray = DocumentServiceMethods.GetFilesByMasterIds(SecurityContext, masterIds);
            
            if (allFilesArray != null)  //some are not a new file
            {
                for (int i = 0; i < allFilesArray.Length; i++)
                {
                    DocumentServiceProxy.File[] protoVersions = allFilesArray[i].Files;
                    if (protoVersions != null)
                    foreach (DocumentServiceProxy.File protoVersion in protoVersions)
                   {
                       fileVersions.Add(FileVersion.Create(protoVersion, this));
                   }
                }
            }
            return fileVersions;
        }
        /// <summary>
        /// Returns null instead of a FileVersion when the service has no latest record for the
        /// master id.
        /// </summary>
        public FileVersion GetLatestFileVersion(File file)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File protoVersion = DocumentServiceMethods.GetLatestFileByMasterId(SecurityContext, file.MasterId);
            FileVersion fileVersion = null;
            if (protoVersion != null)
            {   //not a new file
                fileVersion = FileVersion.Create(protoVersion, this);
            }
            return fileVersion;
        }
        /// <summary>
        /// Builds a File from the master's latest record, using the same service call as
        /// GetLatestFileVersion; a null reply is passed to File.Create as it is.
        /// </summary>
        public File GetFileByMasterId(long masterid)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File protoVersion = DocumentServiceMethods.GetLatestFileByMasterId(SecurityContext, masterid);
            return File.Create(protoVersion, this);
        }
        public File GetFileByVersionId(long versionid)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File protoVersion = DocumentServiceMethods.GetFileById(SecurityContext, versionid);
            return File.Create(protoVersion, this);
        }
        /// <summary>
        /// Asks for one numbered version of the master, and the record goes straight to
        /// FileVersion.Create.
        /// </summary>
        public FileVersion GetFileVersion(File file, int versionNumber)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File protoVersion = DocumentServiceMethods.GetFileByVersion(SecurityContext, file.MasterId, versionNumber);
            return FileVersion.Create(protoVersion, this);
        }
        /// <summary>
        /// Each returned restriction is wrapped as File.DeleteRestriction, and a null reply gives
        /// an empty list.
        /// </summary>
        public System.Collections.ArrayList GetFileDeleteRestrictions(File current)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.FileDelRestric[] restrictions = DocumentServiceMethods.GetFileDeleteRestrictionsByMasterId(SecurityContext, current.MasterId, -1);
            System.Collections.ArrayList del = new System.Collections.ArrayList();
            if (restrictions != null)
            {
                for (int i = 0; i < restrictions.Length; i++)
                {
                    del.Add(new File.DeleteRestriction(restrictions[i]));
                }
            }
            return del;
        }
        /// <summary>
        /// Returns one list per file, indexed like files. Folder ids and master ids are gathered in
        /// input order, and restriction rows are assigned to slots by position. When the service
        /// returns null, the array still has files.Length slots, each null; otherwise a row with no
        /// restrictions gives an empty list.
        /// </summary>
        public System.Collections.ArrayList[] GetFileDeleteRestrictions(File[] files, Folder[] folders)
        {
            BeginCall(this, System.EventArgs.Empty);
            long[] folderIds = new long[folders.Length];
            int index = 0;
            foreach (Folder folder in folders)
                folderIds[index++] = folder.Id;
            long[] masterIds = new long[files.Length];
            index = 0;
            foreach (File file in files)
                masterIds[index++] = file.MasterId;
            DocumentServiceProxy.FileDelRestricArray[] restrictionsArray = DocumentServiceMethods.GetFileDeleteRestrictionsByMasterIds(SecurityContext, masterIds, folderIds);
            System.Collections.ArrayList[] restrictions = new System.Collections.ArrayList[files.Length];
            if (restrictionsArray != null)
            {
                index = 0;
                foreach (DocumentServiceProxy.FileDelRestricArray restrictionRow in restrictionsArray)
                {
                    restrictions[index] = new System.Collections.ArrayList();
                    if (restrictionRow.FileDeleteRestrictions != null)
                        foreach (DocumentServiceProxy.FileDelRestric restriction in restrictionRow.FileDeleteRestrictions)
                            restrictions[index].Add(new File.DeleteRestriction(restriction));
                    index++;
                }
            }
            return restrictions;
        }
        /// <summary>
        /// Each lock restriction is tagged with the file's master id, so the result shows which
        /// file it belongs to.
        /// </summary>
        public System.Collections.ArrayList GetFileLockRestrictions(File current)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.FileLockRestric[] restrictions = DocumentServiceMethods.GetFileLockRestrictionsByMasterId(SecurityContext, current.MasterId);
            System.Collections.ArrayList locks = new System.Collections.ArrayList();
            if (restrictions != null)
            {
                for (int i = 0; i < restrictions.Length; i++)
                {
                    locks.Add(new File.LockRestriction(current.MasterId, restrictions[i]));
                }
            }
            return locks;
        }
        /// <summary>
        /// Flattens the restriction rows into one list and tags row i with masterIds[i], so the
        /// service's rows must follow the order of masterIds. For example, ids {5, 9} with rows
        /// {[r1], [r2, r3]} yield r1 tagged 5, then r2 and r3 tagged 9.
        /// </summary>
        public System.Collections.ArrayList GetFileLockRestrictionsByMasterIds(long[] masterIds)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.FileLockRestricArray[] restrictions = DocumentServiceMethods.GetFileLockRestrictionsByMasterIds(SecurityContext, masterIds);
            System.Collections.ArrayList locks = new System.Collections.ArrayList();
            if (restrictions != null)
            {
                for (int i = 0; i < restrictions.Length; i++)
                {
                    if (restrictions[i].FileLockRestrictions != null)
                    {
                        for (int j = 0; j < restrictions[i].FileLockRestrictions.Length; j++)
                        {
                            locks.Add(new File.LockRestriction(masterIds[i], restrictions[i].FileLockRestrictions[j]));
                        }
                    }
                }
            }
            return locks;
        }
        /// <summary>
        /// Asks which restrictions would block setting the given masters to UpToDate.
        /// </summary>
        public System.Collections.ArrayList[] GetMarkCurrentFileStatusRestrictionsByMasterIds(long[] masterIds)
        {
            return GetSetFileStatusRestrictionsByMasterIds(DocumentServiceProxy.FileStatus.UpToDate, masterIds);
        }
        /// <summary>
        /// Asks which restrictions would block setting the given masters to NeedsUpdating.
        /// </summary>
        public System.Collections.ArrayList[] GetMarkOutOfDateFileStatusRestrictionsByMasterIds(long[] masterIds)
        {
            return GetSetFileStatusRestrictionsByMasterIds(DocumentServiceProxy.FileStatus.NeedsUpdating, masterIds);
        }
        /// <summary>
        /// Builds one list of DocumentRestriction per service row, each created with an empty
        /// string as its first argument. A null reply from the service returns null here rather
        /// than an empty array.
        /// </summary>
        public System.Collections.ArrayList[] GetSetFileStatusRestrictionsByMasterIds(DocumentServiceProxy.FileStatus fileStatus, long[] masterIds)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.DocRestricArray[] restrictionsArray = DocumentServiceMethods.GetFileStatusSetRestrictionsByMasterIds(SecurityContext, masterIds, fileStatus);
            System.Collections.ArrayList[] restrictions = null;
            if (restrictionsArray != null)
            {
                restrictions = new System.Collections.ArrayList[restrictionsArray.Length];
                int i = 0;
                foreach (DocumentServiceProxy.DocRestricArray row in restrictionsArray)
                {
                    System.Collections.ArrayList locks = new System.Collections.ArrayList();
                    if (row.Restrictions != null)
                    {
                        foreach (DocumentServiceProxy.DocRestric restriction in row.Restrictions)
                        {
                            locks.Add(new DocumentRestriction(string.Empty, restriction));
                        }
                    }
                    restrictions[i++] = locks;
                }
            }
            return restrictions;
        }
        /// <summary>
        /// Normalizes the local path, then may ask the caller before syncing a file held at another
        /// site, and only then checks out the latest version.
        /// </summary>
        public FileVersion CheckoutLatestFileVersion(Folder folder, File file, string machineName, string localSpec,
            string comment, string downloadPath, DocumentServiceMethods.IMultiSiteSyncProvider askToAllowSynchWithRemoteSite)
        {
            string cannonicalPath = localSpec;
            if (localSpec != null && localSpec != string.Empty)
            {
                cannonicalPath = Common.NormalizedPath.GetNormalizedPath(localSpec);
                // Looks for the first backslash from index 2 and the next one after it. For a
                // normalized C:\Work\a.ipt, pos1 is 2, pos2 is 7 and topLevel becomes C:\Work.
                int pos1 = cannonicalPath.IndexOf(@"\", 2); //skip over the first
                int pos2 = cannonicalPath.IndexOf(@"\", pos1 + 1);
                // When both backslashes are found, the first directory level is checked on this
                // machine, and if it does not exist the unnormalized localSpec is sent instead.
                // Paths with fewer than two such backslashes keep the normalized form.
                if (pos1 >= 0 && pos2 >= 0)  //only do the parent modification if it was an absolute path
                {   //check the puported path - it might be a relative path from the wrong direction but still a valid absolute path
                    string topLevel = cannonicalPath.Substring(0, pos2);
                    System.IO.DirectoryInfo dirInfo = new System.IO.DirectoryInfo(topLevel);
                    if (!dirInfo.Exists)
                        cannonicalPath = localSpec;  //just ignore it - might be happening on other end
                }
            }
            BeginCall(this, System.EventArgs.Empty);
            // call check on proxies
            bool askedForSiteSync = true;
            //if file was remote, might need to warn user that they are going to synch the file
            if (!file.OnSite && askToAllowSynchWithRemoteSite != null)
            {//the file is at a different site
                // A false answer from the provider stops the checkout and returns null. When the
                // file is on site or no provider is given, true is passed on to the service.
                askedForSiteSync = askToAllowSynchWithRemoteSite.AskToAllowSynchWithRemoteSite(file, file.Name);
                if (askedForSiteSync == false)
                    return null;
            }
            // The service receives the chosen path and the site-sync answer, and its record
            // becomes the returned FileVersion.
            DocumentServiceProxy.File protoVersion = DocumentServiceMethods.CheckoutFile(SecurityContext, folder.Id,
                file.MasterId, machineName, cannonicalPath, comment, downloadPath, askedForSiteSync);
            return FileVersion.Create(protoVersion, this);
        }
        /// <summary>
        /// Undoes the checkout by master id and returns the version record the service sends back;
        /// downloadToPath is passed through unchanged.
        /// </summary>
        public FileVersion UndoCheckout(File file, string downloadToPath)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File protoVersion = DocumentServiceMethods.UndoCheckoutFile(SecurityContext, file.MasterId, downloadToPath);
            return FileVersion.Create(protoVersion, this);
        }

        /// <summary>
        /// Only ids are sent, and the File and Folder objects passed in are not updated here.
        /// </summary>
        public void MoveFile(File file, Folder sourceFolder, Folder destinationFolder)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceMethods.MoveFile(SecurityContext, file.MasterId, sourceFolder.Id, destinationFolder.Id);
        }
        /// <summary>
        /// Only the master id and the destination folder id are sent; unlike MoveFile, no source
        /// folder is named.
        /// </summary>
        public void ShareFile(File file, Folder destinationFolder)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceMethods.ShareFile(SecurityContext, file.MasterId, destinationFolder.Id);
        }
        //  ----------  property stuff -----------
        public System.Collections.ArrayList GetProperties(long[] fileVersionIds, long[] propertyIds)
        {
            BeginCall(this, System.EventArgs.Empty);
            // All returned property instances become File.Property.Item objects in one flat list,
            // in the service's order; a null reply gives an empty list.
            DocumentServiceProxy.PropInst[] retrievedProps = DocumentServiceMethods.GetProperties(SecurityContext, fileVersionIds, propertyIds);
            System.Collections.ArrayList properties = new System.Collections.ArrayList();
            if (retrievedProps != null)
            {
                for (int i = 0; i < retrievedProps.Length; i++)
                {
                    properties.Add(new File.Property.Item(retrievedProps[i]));
                }
            }
            return properties;
        }

        /// <summary>
        /// The three arrays go to one lookup call, and each returned definition is wrapped; a null
        /// reply gives an empty list.
        /// </summary>
        public System.Collections.ArrayList FindPropertyDefinitions(string[] propSetIds, string[] propIds, string[] dataTypes)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.PropDef[] propDefs = DocumentServiceMethods.FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes
                (SecurityContext, propSetIds, propIds, dataTypes);
            System.Collections.ArrayList properties = new System.Collections.ArrayList();
            if (propDefs != null)
            {
                foreach (DocumentServiceProxy.PropDef propDef in propDefs)
                {
                    properties.Add(new File.Property.Definition(propDef));
                }
            }
            return properties;
        }

        /// <summary>
        /// Looks up a single definition by wrapping each argument in a one-element array. Only the
        /// first returned definition is used, and null comes back when the service returns null.
        /// </summary>
        public File.Property.Definition FindPropertyDefinition(string propSetId, string propId, string dataType)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.PropDef[] propDefs = DocumentServiceMethods.FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes
                (SecurityContext, new string[] { propSetId }, new string[] { propId }, new string[] { dataType });
            if (propDefs != null)
            {
                return new File.Property.Definition(propDefs[0]);
            }
            return null;
        }

        /// <summary>
        /// Sends all groups in one call. Before sending, each group's server state is given a fresh
        /// PropDefArray from BuildPropertyDefinitions, so the service receives the group's current
        /// definitions.
        /// </summary>
        public void UpdatePropertyGroups(System.Collections.ArrayList propGroups)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.PropGrp[] localProps = new DocumentServiceProxy.PropGrp[propGroups.Count];
            for (int i = 0; i < propGroups.Count; i++)
            {
                File.Property.Group grp = propGroups[i] as File.Property.Group;
                localProps[i] = grp.ServerState;
                localProps[i].PropDefArray = grp.BuildPropertyDefinitions();
            }
            DocumentServiceMethods.UpdatePropertyGroups(SecurityContext, localProps);
        }
        /// <summary>
        /// Only the groups' ids are sent, all in one call.
        /// </summary>
        public void DeletePropertyGroups(System.Collections.ArrayList propGroups)
        {
            BeginCall(this, System.EventArgs.Empty);
            long[] localPropIds = new long[propGroups.Count]; 
            for (int i = 0; i < propGroups.Count; i++)
            {
                File.Property.Group grp = propGroups[i] as File.Property.Group;
                localPropIds[i] = grp.Id;
            }
            DocumentServiceMethods.DeletePropertyGroups(SecurityContext, localPropIds);
        }
        /// <summary>
        /// Unlike update and delete, each group is added with its own service call, sending its
        /// display name, column name, state as an int and definition ids. An exception part way
        /// through leaves the earlier groups already added.
        /// </summary>
        public void AddPropertyGroups(System.Collections.ArrayList propGroups)
        {
            BeginCall(this, System.EventArgs.Empty);
            for (int i = 0; i < propGroups.Count; i++)
            {
                File.Property.Group grp = propGroups[i] as File.Property.Group;
                string column = grp.ColumnName;
                string display = grp.DisplayName;
                long[] ids = grp.BuildPropertyDefinitionIds();
                int state = (int)grp.State;
                DocumentServiceMethods.AddPropertyGroup(SecurityContext, display, column, state, ids);
            }
        }

        /// <summary>
        /// Each returned group is wrapped as File.Property.Group; a null reply gives an empty list.
        /// </summary>
        public System.Collections.ArrayList GetAllPropertyGroups()
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.PropGrp[] propGrps = DocumentServiceMethods.GetAllPropertyGroups(SecurityContext);
            System.Collections.ArrayList groups = new System.Collections.ArrayList();
            if (propGrps != null)
            {
                for (int i = 0; i < propGrps.Length; i++)
                {
                    groups.Add(new File.Property.Group(propGrps[i]));
                }
            }
            return groups;
        }

        /// <summary>
        /// Builds parallel id and display-name arrays, so names[i] is the new name for ids[i].
        /// </summary>
        public void UpdatePropertyDisplayNames(System.Collections.ArrayList propDefs)
        {
            BeginCall(this, System.EventArgs.Empty);
            long[] ids = new long[propDefs.Count];
            string[] names = new string[propDefs.Count];
            for (int i = 0; i < propDefs.Count; i++)
            {
                File.Property.Definition propDef = propDefs[i] as File.Property.Definition;
                ids[i] = propDef.Id;
                names[i] = propDef.DisplayName;
            }
            DocumentServiceMethods.SetPropertyDefinitionsDisplayNames(SecurityContext, ids, names);
        }
        /// <summary>
        /// Collects the definitions' ids and voids them in one call; UnvoidPropertyDefinitions
        /// below follows the same steps.
        /// </summary>
        public void VoidPropertyDefinitions(System.Collections.ArrayList propDefs)
        {
            BeginCall(this, System.EventArgs.Empty);
            long[] ids = new long[propDefs.Count];
            for (int i = 0; i < propDefs.Count; i++)
            {
                File.Property.Definition propDef = propDefs[i] as File.Property.Definition;
                ids[i] = propDef.Id;
            }
            DocumentServiceMethods.VoidPropertyDefinitions(SecurityContext, ids);
        }
        public void UnvoidPropertyDefinitions(System.Collections.ArrayList propDefs)
        {
            BeginCall(this, System.EventArgs.Empty);
            long[] ids = new long[propDefs.Count];
            for (int i = 0; i < propDefs.Count; i++)
            {
                File.Property.Definition propDef = propDefs[i] as File.Property.Definition;
                ids[i] = propDef.Id;
            }
            DocumentServiceMethods.UnvoidPropertyDefinitions(SecurityContext, ids);
        }

        /// <summary>
        /// This method and the Extended variant below differ only in the service call; both wrap
        /// each definition the same way.
        /// </summary>
        public System.Collections.ArrayList GetAllPropertyDefinitions()
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.PropDef[] propDefs = DocumentServiceMethods.GetAllPropertyDefinitions(SecurityContext);
            System.Collections.ArrayList properties = new System.Collections.ArrayList();
            if (propDefs != null)
            {
                for (int i = 0; i < propDefs.Length; i++)
                {
                    properties.Add(new File.Property.Definition(propDefs[i]));
                }
            }
            return properties;
        }
        public System.Collections.ArrayList GetAllPropertyDefinitionsExtended()
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.PropDef[] propDefs = DocumentServiceMethods.GetAllPropertyDefinitionsExtended(SecurityContext);
            System.Collections.ArrayList properties = new System.Collections.ArrayList();
            if (propDefs != null)
            {
                for (int i = 0; i < propDefs.Length; i++)
                {
                    properties.Add(new File.Property.Definition(propDefs[i]));
                }
            }
            return properties;
        }
        /// <summary>
        /// Search conditions pass through BuildWebConditions first. With latestOnly the list holds
        /// File objects, otherwise FileVersion objects, so callers must cast according to the flag.
        /// Cloaked records are dropped only when removedCloakedFiles is set.
        /// </summary>
        public System.Collections.ArrayList FindFileVersions(long[] folderIds, bool recurseFolders, File.SearchCondition[] searchConditions,
            bool latestOnly, bool lastIterationOnly, File.Attributes fileAttribs, bool removedCloakedFiles)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.SrchCond[] conditions = BuildWebConditions(searchConditions, fileAttribs);
            DocumentServiceProxy.File[] protoVersions = DocumentServiceMethods.FindFilesBySearchConditions(
                 SecurityContext, folderIds, recurseFolders, conditions, latestOnly, lastIterationOnly);
            System.Collections.ArrayList fileVersions = new System.Collections.ArrayList();
            if (protoVersions != null)
            {
                if (latestOnly)
                {
                    for (int i = 0; i < protoVersions.Length; i++)
                    {
                        if (!(removedCloakedFiles && protoVersions[i].Cloaked))
                            fileVersions.Add(File.Create(protoVersions[i], this));
                    }
                }
                else
                {
                    for (int i = 0; i < protoVersions.Length; i++)
                    {
                        if (!(removedCloakedFiles && protoVersions[i].Cloaked))
                            fileVersions.Add(FileVersion.Create(protoVersions[i], this));
                    }
                }
            }
            return fileVersions;
        }

        /// <summary>
        /// Builds conditions the same way as FindFileVersions but returns FilePath objects made
        /// from file-folder records; false is passed where FindFileVersions passes
        /// lastIterationOnly.
        /// </summary>
        public System.Collections.ArrayList FindFilePathsBySearchConditions(long[] folderIds, bool recurseFolders, File.SearchCondition[] searchConditions,
            bool latestOnly, File.Attributes fileAttribs)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.SrchCond[] conditions = BuildWebConditions(searchConditions, fileAttribs);
            DocumentServiceProxy.FileFolder[] protoFileFolders = DocumentServiceMethods.FindFileFoldersBySearchConditions(
                 SecurityContext, folderIds, recurseFolders, conditions, latestOnly, false);
            System.Collections.ArrayList filePaths = new System.Collections.ArrayList();
            if (protoFileFolders != null)
            {
                for (int i = 0; i < protoFileFolders.Length; i++)
                {
                    filePaths.Add(new FilePath(protoFileFolders[i], this));
                }
            }
            return filePaths;
        }

        /// <summary>
        /// Checks in the file, with its dependencies split into four parallel arrays by
        /// ConvertToIdArrays. BOM data is optional and sent as null when absent. The file class and
        /// hidden flag are taken from the file's current state, so the caller does not pass them.
        /// </summary>
        public FileVersion CheckinFileWithDependencies(File file, string comment, bool keepCheckedOut, string fullPathFileName,
            FileVersion.Dependency[] fileVersionDependencies, string newName, BOMData bomData, bool copyBOMForward)
        {
            BeginCall(this, System.EventArgs.Empty);

            long[] masterIds = null; 
            string[] fileFullPaths = null;
            long[] dependencyIds = null;
            string[] dependencyTypes = null;
            FileVersion.Dependency.ConvertToIdArrays(fileVersionDependencies, out masterIds, out fileFullPaths, out dependencyIds, out dependencyTypes);
            DocumentServiceProxy.File protoVersion = DocumentServiceMethods.CheckinFile(SecurityContext, 
                                                                                    file.MasterId, 
                                                                                    comment, 
                                                                                    keepCheckedOut,
                                                                                    fullPathFileName, 
                                                                                    masterIds,
                                                                                    fileFullPaths, 
                                                                                    dependencyIds, 
                                                                                    dependencyTypes, 
                                                                                    bomData != null ? bomData.ServerState : null,
                                                                                    copyBOMForward, 
                                                                                    newName,
                                                                                    file.FileVersion.FileClass,
                                                                                    file.Hidden);
            return FileVersion.Create(protoVersion, this);
        }

        /// <summary>
        /// Returns null, not an empty array, when the service reports no folders; each folder is
        /// built with FolderServices.
        /// </summary>
        public Folder[] GetParentFolders(File file)
        {
            DocumentServiceProxy.Folder[] _protoFolders = DocumentServiceMethods.GetFoldersByFileMasterId(SecurityContext, file.MasterId);
            Folder[] parentFolders = null;

            if (_protoFolders != null)
            {
                int columnIndex = 0;
                parentFolders = new Folder[_protoFolders.Length];
                foreach (DocumentServiceProxy.Folder folder in _protoFolders)
                {
                    parentFolders[columnIndex++] = Folder.Create(folder, FolderServices);
                }
            }
            return parentFolders;
        }

        /// <summary>
        /// Returns one list per master id, filled by position from the service's rows, or null when
        /// the service returns null.
        /// </summary>
        public System.Collections.ArrayList[] GetParentFoldersByMasterIds(long[] fileIds)
        {
            DocumentServiceProxy.FolderArray[] _protoFolders = DocumentServiceMethods.GetFoldersByFileMasterIds(SecurityContext, fileIds);
            if (_protoFolders != null)
            {
                System.Collections.ArrayList[] parentFolders = new System.Collections.ArrayList[fileIds.Length];
                int columnIndex = 0;
                foreach (DocumentServiceProxy.FolderArray folderArray in _protoFolders)
                {
                    System.Collections.ArrayList folders = new System.Collections.ArrayList(folderArray.Folders.Length);

                    foreach (DocumentServiceProxy.Folder folder in folderArray.Folders)
                    {
                        folders.Add(Folder.Create(folder, FolderServices));
                    }
                    parentFolders[columnIndex++] = folders;
                }
                return parentFolders;
            }
            return null;
        }

        /// <summary>
        /// Looks up a single path. Null comes back unless the service returns exactly one record
        /// that is not null and whose Id is not -1.
        /// </summary>
        public File FindFilebyPath(string filepath)
        {
            BeginCall(this, System.EventArgs.Empty);
            string[] fileFullPath = { filepath };
            DocumentServiceProxy.File[] proxyFile = DocumentServiceMethods.FindLatestFilesByPaths(SecurityContext, fileFullPath);
            if (proxyFile != null && proxyFile.Length == 1)
            {
                if (proxyFile[0] == null)
                    return null;
                else if (proxyFile[0].Id == -1)
                    return null;
                else
                    return File.Create(proxyFile[0], this);
            }
            return null;
        }
        /// <summary>
        /// paths must hold strings and checksums must hold ints, because ToArray is called with
        /// those element types. Results are kept only when the service returns one record per path;
        /// any other count gives an empty list.
        /// </summary>
        public System.Collections.ArrayList FindFilesByPathsAndChecksums(System.Collections.ArrayList paths, 
            System.Collections.ArrayList checksums)
        {
            BeginCall(this, System.EventArgs.Empty);
            string[] filePaths = (string[])paths.ToArray(typeof(string));
            int[] fileChecksums = (int[])checksums.ToArray(typeof(int));
            DocumentServiceProxy.File[] proxyFiles = DocumentServiceMethods.FindFilesByPathsAndChecksums(SecurityContext, filePaths, fileChecksums);
            System.Collections.ArrayList returnFiles = new System.Collections.ArrayList();
            if (proxyFiles != null && proxyFiles.Length == paths.Count)
            {
                for (int i = 0; i < proxyFiles.Length; i++)
                {
                    returnFiles.Add(File.Create(proxyFiles[i], this));
                }
            }
            return returnFiles;
        }

        /// <summary>
        /// Wraps each latest record as a File, not a FileVersion; a null reply gives an empty list.
        /// </summary>
        public System.Collections.ArrayList GetLatestFilesByMasterIds(long[] masterIds)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File[] protoVersions = DocumentServiceMethods.GetLatestFilesByMasterIds(SecurityContext, masterIds);
            System.Collections.ArrayList _fileVersions = new System.Collections.ArrayList();
            if (protoVersions != null)
            {   //not a new file
                for (int i = 0; i < protoVersions.Length; i++)
                {
                    _fileVersions.Add(File.Create(protoVersions[i], this));
                }
            }
            return _fileVersions;
        }


        /// <summary>
        /// Resolves version ids to records, then asks for the folders of their masters. Record i is
        /// paired with the first folder of row i, so a file in several folders gets only one path.
        /// </summary>
        public System.Collections.ArrayList GetFilePathsByFileIds(long[] fileIds)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.File[] proxyFiles = DocumentServiceMethods.GetFilesByIds(SecurityContext, fileIds);
            long[] masterIds = new long[proxyFiles.Length];
            for (int i = 0; i < proxyFiles.Length; i++)
                masterIds[i] = proxyFiles[i].MasterId;
            //see what folders correspond to the files
            DocumentServiceProxy.FolderArray[] folderArray = DocumentServiceMethods.GetFoldersByFileMasterIds(SecurityContext, masterIds);
            //build files paths from these
            System.Collections.ArrayList filesPaths = new System.Collections.ArrayList();
            for (int i = 0; i < proxyFiles.Length; i++)
            {
                filesPaths.Add(new FilePath(proxyFiles[i], folderArray[i].Folders[0], this));
            }
            return filesPaths;
        }
        /// <summary>
        /// Sets or clears the lock on all the given masters and returns the service's records as
        /// File objects; a null reply gives an empty list.
        /// </summary>
        public System.Collections.ArrayList LockFilesByMasterIds(long[] masterIds, bool locked)
        {
            DocumentServiceProxy.File[] protoFiles = DocumentServiceMethods.LockFilesByMasterIds(SecurityContext, masterIds, locked);
            System.Collections.ArrayList files = new System.Collections.ArrayList();
            if (protoFiles != null)
            {  
                foreach (DocumentServiceProxy.File protoFile in protoFiles)
                {
                    files.Add(File.Create(protoFile, this));
                }
            }
            return files;
        }
        /// <summary>
        /// Each of the three Mark methods sets one file status on all the given masters in a single
        /// call.
        /// </summary>
        public void MarkFilesCurrentByMasterIds(long[] masterIds)
        {
            DocumentServiceMethods.SetFileStatusByMasterIds(SecurityContext, masterIds, DocumentServiceProxy.FileStatus.UpToDate);
        }
        public void MarkFilesNeedUpdatingByMasterIds(long[] masterIds)
        {
            DocumentServiceMethods.SetFileStatusByMasterIds(SecurityContext, masterIds, DocumentServiceProxy.FileStatus.NeedsUpdating);
        }
        public void MarkFilesUnknownByMasterIds(long[] masterIds)
        {
            DocumentServiceMethods.SetFileStatusByMasterIds(SecurityContext, masterIds, DocumentServiceProxy.FileStatus.Unknown);
        }
        public File LockFileByMasterId(long masterId, bool locked)
        {
            DocumentServiceProxy.File proxyFile = DocumentServiceMethods.LockFileByMasterId(SecurityContext, masterId, locked);
            return File.Create(proxyFile, this);
        }
        /// <summary>
        /// Copies each caller condition's server state into the result. Unless one of them already
        /// uses property definition id -44, or fileAttribs is Hidden, one more fixed condition with
        /// that id is appended. For example, two caller conditions with default attributes send
        /// three conditions.
        /// </summary>
        private DocumentServiceProxy.SrchCond[] BuildWebConditions(File.SearchCondition[] conditions, File.Attributes fileAttribs)
        {
            System.Collections.ArrayList list = new System.Collections.ArrayList();
            bool foundHiddenSet = false;
            for (int i = 0; i < conditions.Length; i++)
            {
                DocumentServiceProxy.SrchCond srchCondition = conditions[i].ServerState;
                list.Add(srchCondition);
                if (srchCondition.PropDefId == -44)
                    foundHiddenSet = true;
            }
            if (foundHiddenSet == false && fileAttribs != File.Attributes.Hidden)
            {   //by default we do not want to return hidden files unless explicitly asked to
                DocumentServiceProxy.SrchCond srchCondition = new DocumentServiceProxy.SrchCond();
                srchCondition.PropDefId = -44;
                srchCondition.PropSetId = "{4B42BE8A-137A-401C-B9B2-2EAF8619224A}";
                srchCondition.PropId = "4";
                srchCondition.ValTyp = "bit";
                srchCondition.SrchOper = 3;
                srchCondition.SrchTxt = "0";
                srchCondition.PropTyp = DocumentServiceProxy.PropertySearchType.SingleProperty;
                list.Add(srchCondition);
            }
            return (DocumentServiceProxy.SrchCond[])list.ToArray(typeof(DocumentServiceProxy.SrchCond));
        }

        // File stamping methods
        public System.Collections.ArrayList GetAllFileNamingSchemes()
        {
            BeginCall(this, System.EventArgs.Empty);
            // Wraps every scheme and sorts the list by the schemes' own comparison; a null or
            // empty reply leaves the list empty.
            DocumentServiceProxy.FileNmngSchm[] schemes = DocumentServiceMethods.GetAllFileNamingSchemes(SecurityContext);
            System.Collections.ArrayList output = new System.Collections.ArrayList();
            if (schemes != null && schemes.Length > 0)
            {
                foreach (DocumentServiceProxy.FileNmngSchm scheme in schemes)
                {
                    output.Add(new FileNamingScheme(scheme));
                }
                output.Sort();
            }
            return output;
        }

        /// <summary>
        /// Converts the scheme to its proxy form and sends it only when that is not null. The
        /// result is built from the service's reply, so null comes back if either the conversion or
        /// the service yields null.
        /// </summary>
        public FileNamingScheme AddFileNamingScheme(FileNamingScheme fileNamingScheme)
        {
            BeginCall(this, System.EventArgs.Empty);
            FileNamingScheme output = null;
            // Add scheme to vault
            DocumentServiceProxy.FileNmngSchm newScheme = fileNamingScheme.ToProxyClass();
            if (newScheme != null)
            {
                newScheme = DocumentServiceMethods.AddFileNamingScheme(SecurityContext, newScheme);
            }
            if (newScheme != null)
            {
                output = new FileNamingScheme(newScheme);
            }
            return output;
        }

        /// <summary>
        /// Sends the proxy form of the scheme and builds the result from that same proxy object,
        /// not from a reply; null comes back only when the conversion yields null.
        /// </summary>
        public FileNamingScheme UpdateFileNamingScheme(FileNamingScheme fileNamingScheme)
        {
            BeginCall(this, System.EventArgs.Empty);
            FileNamingScheme output = null;
            // Update scheme in vault
            DocumentServiceProxy.FileNmngSchm newScheme = fileNamingScheme.ToProxyClass();
            if (newScheme != null)
            {
                DocumentServiceMethods.UpdateFileNamingScheme(SecurityContext, newScheme);
            }
            if (newScheme != null)
            {
                output = new FileNamingScheme(newScheme);
            }
            return output;
        }

        public void DeleteFileNamingScheme(long schemeId)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceMethods.DeleteFileNamingScheme(SecurityContext, schemeId);
        }

        /// <summary>
        /// Asks the service to reserve size descriptions for the scheme and wraps each one
        /// returned; a null reply gives an empty list.
        /// </summary>
        public System.Collections.ArrayList ReserveFileNamingDescriptions(long schemeId, int size)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceProxy.FileNmngDescr[] descrs = DocumentServiceMethods.ReserveFileNamingDescriptions(SecurityContext, schemeId, size);
            System.Collections.ArrayList output = new System.Collections.ArrayList();
            if (descrs != null)
            {
                for (int i = 0; i < descrs.Length; i++)
                {
                    FileNamingDescription fileNamingDescr = new FileNamingDescription(descrs[i]);
                    output.Add(fileNamingDescr);
                }
            }
            return output;
        }

        /// <summary>
        /// A null or empty list makes no service call, though BeginCall is still called. Otherwise
        /// every element is cast to FileNamingDescription and turned back into proxy form before
        /// the rollback.
        /// </summary>
        public void RollbackFileNamingDescriptions(System.Collections.ArrayList schemeDescrs)
        {
            BeginCall(this, System.EventArgs.Empty);
            if (schemeDescrs != null && schemeDescrs.Count > 0)
            {
                DocumentServiceProxy.FileNmngDescr[] descrs = new DocumentServiceProxy.FileNmngDescr[schemeDescrs.Count];
                for (int i = 0; i < schemeDescrs.Count; i++)
                {
                    descrs[i] = (schemeDescrs[i] as FileNamingDescription).ToProxyClass();
                }
                DocumentServiceMethods.RollbackFileNamingDescriptions(SecurityContext, descrs);
            }
        }

        public void SetDefaultFileNamingScheme(long schemeId)
        {
            BeginCall(this, System.EventArgs.Empty);
            DocumentServiceMethods.SetDefaultFileNamingScheme(SecurityContext, schemeId);
        }
    }
}
