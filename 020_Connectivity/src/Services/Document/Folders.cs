namespace Connectivity.Services.Document
{
	using System;
	using System.Collections;
	using DocumentServiceProxy = Connectivity.Proxies.Document.DocumentServiceProxy;
	using DocumentServiceMethods = Connectivity.Proxies.Document.DocumentServiceMethods;

	/// <summary>
	/// Folder operations. Every call except GetRootFolder runs BeginCall before reaching the
	/// server.
	/// </summary>
	public sealed class Folders : Connectivity.Services.Document.Server.Base
	{
        private Folder m_rootFolder;
        public Files FileServices;

        internal Folders(Factory factory, Connectivity.Proxies.Utils.SecurityContext securityContext, Files fileServices)
            : base(factory, securityContext)
		{
			FileServices = fileServices;
		}

        public Folder.IFactory FolderFactory
        {
            get { return Factory.FolderFactory; }
        }

        /// <summary>
		/// Returns the vault root folder. 
		/// </summary>
        /// <remarks>
		/// This is a wrapper for GetFolder(ROOT_FOLDER_ID) and caches the root folder.
		/// </remarks>
		public Folder GetRootFolder()
		{
            // Cached after the first success; a null reply is not cached, so the next call asks
            // again. This path does not run BeginCall.
            if (m_rootFolder == null)
            {
                // get root folder id
                DocumentServiceProxy.Folder serverState = DocumentServiceMethods.GetFolderRoot(SecurityContext);
                if (serverState != null)
                    m_rootFolder = Folder.Create(serverState, this);
            }
            return m_rootFolder;
		}

        /// <summary>
        /// Returns a folder based on its id.
        /// </summary>
		public Folder GetFolder(long folderId)
		{
            BeginCall(this, System.EventArgs.Empty);

            // get folder serverState
            DocumentServiceProxy.Folder serverState = DocumentServiceMethods.GetFolderById(SecurityContext, folderId);

            return Folder.Create(serverState, this);
		}

        /// <summary>
        /// Returns an ArrayList of Folder objects that are the child folders of the
        /// parentFolder.
        /// </summary>
        /// <param name="parentFolder">Folder whose child folders will be retrieved.</param>
        /// <param name="recurse">Determines whether to Recurse or not</param>
        /// <returns>An ArrayList of child Folders</returns>
		public ArrayList GetFolders(Folder parentFolder, bool recurse)
		{
			BeginCall(this, EventArgs.Empty);

			ArrayList foldersArr = new ArrayList();

			// get array of uninitialized file folders
			DocumentServiceProxy.Folder[] folders = DocumentServiceMethods.GetFoldersByParentId(SecurityContext, parentFolder.Id, recurse);

			if (folders != null)
			{
				for(int i = 0; i < folders.Length; i++)
				{
					// don't include cloaked folders
					if(!folders[i].Cloaked)
					{
						Folder folder= Folder.Create(folders[i], this);

						foldersArr.Add(folder);
					}
				}
			}

			return foldersArr;
		}

        /// <summary>
        /// Gets the latest files in the specified folder
        /// </summary>
        public ArrayList GetFiles(Folder parentFolder, File.Attributes fileAttribs)
        {
            return GetFilesFromId(parentFolder.Id, fileAttribs);
        }

        private ArrayList GetFilesFromId(long folderId, File.Attributes fileAttribs)
        {
            ArrayList filesArr = new ArrayList();

            // Ids of zero or less return an empty list without calling the server.
            if (folderId <= 0)
                return filesArr;

            BeginCall(this, System.EventArgs.Empty);

            // Only the Hidden flag itself sends true; any other value, including combined flags,
            // sends false.
            bool hidden = (fileAttribs == Connectivity.Services.Document.File.Attributes.Hidden);
            // get array of file versions from folder
            DocumentServiceProxy.File[] files = DocumentServiceMethods.GetLatestFilesByFolderId(SecurityContext, folderId, hidden);

            if (files != null)
            {
                for (int i = 0; i < files.Length; i++)
                {
                    filesArr.Add(Connectivity.Services.Document.File.Create(files[i], FileServices));
                }
            }

            return filesArr;
        }

        /// <summary>
        /// Performs a bulk operation using a set of parent folders to fetch the latest vaulted files
        /// within the folders. An array of ArrayLists are returned, each array containing all the latest
        /// version of files for the associated folder. If a folder has no files then the array 
        /// entry will contain an empty list.
        /// </summary>
        public ArrayList[] GetLatestFileVersions( Folder[] folders, File.Attributes fileAttribs )
        {
            BeginCall(this, System.EventArgs.Empty);

            // Ids go out in the same order as folders, so result[i] is meant to belong to
            // folders[i].
            long[] folderIds = new long[folders.Length];

            for (int index = 0; index < folders.Length; index++)
            {
                Folder folder = (Folder)folders[ index ];
                folderIds[ index ] = folder.Id;
            }

            bool hidden =  (fileAttribs == Connectivity.Services.Document.File.Attributes.Hidden) ;
            DocumentServiceProxy.FileArray[] response = DocumentServiceMethods.GetLatestFilesByFolderIds( SecurityContext, folderIds, hidden );

            ArrayList[] result = null;

            // One list per response entry, even for a null entry, so positions line up; a null
            // response gives an empty array.
            if (response != null)
            {
                result = new ArrayList[ response.Length ];
                int folderIndex = 0;
                foreach( DocumentServiceProxy.FileArray entry in response )
                {
                    ArrayList filesForFolder = new ArrayList();
                    result[ folderIndex++ ] = filesForFolder;
                    if( entry != null && entry.Files != null )
                    {
                        foreach( Connectivity.Proxies.Document.DocumentServiceProxy.File file in entry.Files )
                        {
                            
                            filesForFolder.Add( FileVersion.Create( file, FileServices ) );
                        }
                    }
                }
            }
            else
            {
                result = new ArrayList[ 0 ];
            }

            return result;
        }

        /// <summary>
        /// Gets the latest files in the specified folder.
        /// </summary>
        public ArrayList GetLatestFileVersions(Folder parentFolder, File.Attributes fileAttribs)
        {
            BeginCall(this, System.EventArgs.Empty);

            bool hidden =  (fileAttribs == Connectivity.Services.Document.File.Attributes.Hidden) ;
            DocumentServiceProxy.File[] files = DocumentServiceMethods.GetLatestFilesByFolderId(SecurityContext, parentFolder.Id, hidden);

            ArrayList fileVersionsArr = new ArrayList();

            if (files != null)
            {
                for (int i = 0; i < files.Length; i++)
                {
                    fileVersionsArr.Add(FileVersion.Create(files[i], FileServices));
                }
            }

            return fileVersionsArr;
        }

        /// <summary>
        /// Renames folder to folderName and returns updated folder.
        /// </summary>
        public Folder UpdateFolderName(Folder currentFolder, string folderName)
        {
            BeginCall(this, System.EventArgs.Empty);

            Folder folder = null;
            DocumentServiceProxy.Folder folderServerState = DocumentServiceMethods.UpdateFolderName(SecurityContext, currentFolder.Id, folderName);

            if (folderServerState != null)
                folder = Folder.Create(folderServerState, this);

            return folder;
        }

        /// <summary>
        /// Adds new folder name to folder and returns updated folder.
        /// </summary>
        public Folder AddFolder(Folder parentFolder, string name, bool isLib)
        {
            BeginCall(this, System.EventArgs.Empty);

            Folder folder = null;
            DocumentServiceProxy.Folder folderServerState = DocumentServiceMethods.AddFolder(SecurityContext, name, parentFolder.Id, isLib);

            if (folderServerState != null)
                folder = Folder.Create(folderServerState, this);

            return folder;
        }

        /// <summary>
        /// Deletes current folder.
        /// </summary>
		public void DeleteFolder(Folder current)
		{
            BeginCall(this, System.EventArgs.Empty);

            DocumentServiceMethods.DeleteFolderHierarchy(SecurityContext, current.Id);
        }

        /// <summary>
        /// Unconditionally deletes current folder.
        /// Use this function only if you know what you are doing!
        /// </summary>
        public void DeleteFolderUnconditional(Folder current)
        {
            BeginCall(this, System.EventArgs.Empty);

            DocumentServiceMethods.DeleteFolderHierarchyUnconditional(SecurityContext, current.Id);
        }

        /// <summary>
        /// Removes the file from the folder. Although File objects have a DeleteFile
        /// method that will remove a file from all folders, this method has the
        /// side-effect of only removing the file from the specified folder
        /// </summary>
		public void DeleteFile(Folder folder, File current)
		{
			BeginCall(this, System.EventArgs.Empty);

			DocumentServiceMethods.DeleteFileFromFolder(SecurityContext, current.Id, folder.Id);
		}

        /// <summary>
        /// Unconditionally removes the file from the folder. Use this function only if you know
        /// what you are doing!
        /// </summary>
        public void DeleteFileUnconditional( Folder folder, File current )
        {
            BeginCall( this, System.EventArgs.Empty );

            DocumentServiceMethods.DeleteFileFromFolderUnconditional( SecurityContext, current.Id, folder.Id );
        }

        /// <summary>
        /// Gets a list of Folder.DeleteRestriction objects.
        /// </summary>
        public ArrayList GetFolderDeleteRestrictions(Folder current)
		{
			BeginCall(this, EventArgs.Empty);

            DocumentServiceProxy.FolderDelRestric[] fileServerStates = DocumentServiceMethods.GetFolderDeleteRestrictionsById(SecurityContext, current.Id);

			ArrayList restrictionsArr = new ArrayList();

			if (fileServerStates != null)
			{
				for (int i = 0; i < fileServerStates.Length; i++)
				{
					restrictionsArr.Add(new Folder.DeleteRestriction(fileServerStates[i]));
				}
			}

			return restrictionsArr;
		}

        /// <summary>
        /// Gets a list of document rename restrictions for a folder
        /// </summary>
        /// <param name="current">Folder being renamed</param>
        /// <param name="newName">New name folder is to be renamed to</param>
        /// <returns>Array of DocumentRestrictions or null</returns>
        public ArrayList GetFolderRenameRestrictions(Folder current, string newName)
        {
            BeginCall(this, EventArgs.Empty);

            DocumentServiceProxy.DocRestric[] docRestrictions = null;

            docRestrictions = DocumentServiceMethods.GetFolderRenameRestrictions(SecurityContext, current.Id, newName);

            ArrayList restrictionsArr = new ArrayList();

            if (docRestrictions != null)
            {
                for (int i = 0; i < docRestrictions.Length; i++)
                {
                    restrictionsArr.Add(new DocumentRestriction(current.Name, docRestrictions[i]));
                }
            }

            return restrictionsArr;
        }

        /// <summary>
        /// Gets a list of document move restrictions for a folder
        /// </summary>
        /// <param name="sourceFolder">Folder being moved</param>
        /// <param name="newParentFolder">Folder sourceFolder is being moved to</param>
        /// <returns>Array of DocumentRestrictions or null</returns>
        public ArrayList GetFolderMoveRestrictions(Folder sourceFolder, Folder newParentFolder)
        {
            BeginCall(this, EventArgs.Empty);

            DocumentServiceProxy.DocRestric[] docRestrictions = null;

            docRestrictions = DocumentServiceMethods.GetFolderMoveRestrictions(SecurityContext, sourceFolder.Id, newParentFolder.Id);

            ArrayList restrictionsArr = new ArrayList();

            if (docRestrictions != null)
            {
                for (int i = 0; i < docRestrictions.Length; i++)
                {
                    restrictionsArr.Add(new DocumentRestriction(sourceFolder.Name, docRestrictions[i]));
                }
            }

            return restrictionsArr;
        }

		/// <summary>
		/// Returns the folder given its path
		/// </summary>
		/// <param name="folderPath">The path of the folder</param>
        public Folder GetFolderByPath(string folderPath)
        {
            BeginCall(this, System.EventArgs.Empty);

            DocumentServiceProxy.Folder serverState = DocumentServiceMethods.GetFolderByPath(SecurityContext, folderPath);

            return Folder.Create(serverState, this);
        }

        /// <summary>
        /// Returns an array of folders given of array of paths
        /// </summary>
        /// <param name="folderPaths">An array of folder paths</param>
        /// <returns>An array of folders</returns>
        public ArrayList GetFoldersByPaths(string[] folderPaths)
        {
            BeginCall(this, System.EventArgs.Empty);

            DocumentServiceProxy.Folder[] serverState = DocumentServiceMethods.GetFoldersByPaths(SecurityContext, folderPaths);

            ArrayList foldersArr = new ArrayList();

            if (serverState != null)
            {
                for (int i = 0; i < serverState.Length; i++)
                {
                    foldersArr.Add(Folder.Create(serverState[i], this));
                }
            }

            return foldersArr;
        }

		/// <summary>
		/// Checks to see if a folder with the given folder path exists
		/// </summary>
		/// <param name="folderPath">The path of the folder.</param>
		/// <returns>True if the folder with the path exists; false otherwise</returns>
        public bool FolderPathExists(string folderPath)
        {
            BeginCall(this, System.EventArgs.Empty);

            string[] folderPaths = { folderPath };
            DocumentServiceProxy.Folder[] folders = DocumentServiceMethods.FindFoldersByPaths(SecurityContext, folderPaths);

            // Exists only if exactly one folder comes back, its Id is not -1 and it is not
            // cloaked; Id -1 marks a path that was not found.
            return (folders != null &&
                folders.Length == 1 &&
                folders[0] != null &&
                folders[0].Id != -1 &&
                !folders[0].Cloaked);
        }

		/// <summary>
		/// Vaults current file to specified folder.
		/// </summary>
        public File AddFile(Folder current, string fullPathFileName, string comment,
            long[] dependFileIds, string[] dependSources, long[] attachFileIds,
            string[] attachSources, BOMData bomData, DocumentServiceProxy.FileClassification fileClass , bool hidden)
        {
            BeginCall(this, System.EventArgs.Empty);

            DocumentServiceProxy.File serverState = DocumentServiceMethods.AddFile(SecurityContext, current.Id, fullPathFileName, comment, dependFileIds,
                dependSources, attachFileIds, attachSources, (bomData != null) ? bomData.ServerState : null, fileClass, hidden);

            return Connectivity.Services.Document.File.Create(serverState, FileServices);
        }

		/// <summary>
		/// Sets a folder UNC path
		/// </summary>
		/// <param name="uncPath">A string containing a UNC path to store for this folder</param>
		/// <returns>True if success, false otherwise</returns>
		public bool UpdateFolderUNCPath( Folder current, string uncPath )
		{
			BeginCall(this, System.EventArgs.Empty);

			DocumentServiceProxy.Folder folderServerState = DocumentServiceMethods.UpdateFolderUNCPath(SecurityContext, current.Id, uncPath);
			// Throws NullReferenceException if the server returns no folder.
			string newPath = folderServerState.FullUncName;

			// if the unc path actually did come back as "nothing"
			if( newPath == string.Empty && uncPath == string.Empty )
				return true;

			// otherwise we're fine.
			if( (newPath != null) && (newPath.Length > 0) )
				return true;

			return false;
		}


		public void MoveFolder(Folder childFolder, Folder newParentFolder)
		{
			BeginCall(this, System.EventArgs.Empty);

			DocumentServiceMethods.MoveFolder(SecurityContext, childFolder.Id, newParentFolder.Id);
		}

		public bool IsFactoryFolder(Folder folder)
		{
			bool retVal = false;

			// Reads files in the parent folder including hidden ones; a root or unset ParentId of
			// zero or less yields no files and so false.
			ArrayList filesArr = GetFilesFromId(folder.ParentId, File.Attributes.Hidden);

			// get the parent folder files and find the corresponding configuration file
			// to see if this is a factory folder created by a configuration

			string testName;
			foreach(File fileObj in filesArr)
			{
				// A factory folder sits beside a configuration file of the same base name,
				// compared case-insensitively; "Bolt.ipt" matches folder "bolt".
				if( fileObj.FileVersion.FileClass == Proxies.Document.DocumentServiceProxy.FileClassification.ConfigurationFactory )
				{
					// found a configuration file in the list of folder files
					testName = fileObj.Name.Substring( 0, fileObj.Name.LastIndexOf(".") );

					if(0 == string.Compare(testName, folder.Name, true))
					{
						// file name == folder name
						retVal = true;
						break;
					}
				}
			}

			return retVal;
		}
	}
}
