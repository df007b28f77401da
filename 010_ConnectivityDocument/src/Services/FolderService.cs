using System;
using System.Collections;
using System.Threading;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Document.DataAccess;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;
using Connectivity.Indexing;

namespace Connectivity.Document.Services
{
	/// <summary>
	/// Service entry point for folder and file operations in the vault. Each method checks its
	/// arguments and existence first, then calls the data access layer, and turns failures or
	/// nonzero result codes into DocumentException.
	/// </summary>
	[Service]
	public class FolderService : ContextBoundObject
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public FolderService()
		{
		}

		/// <summary>
		/// Get the root folder in the knowledge vault this service interface is wrapping
		/// </summary>
		/// <returns>Folder.  The root folder</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public Connectivity.Document.Objects.Folder GetFolderRoot()
		{
			return Connectivity.Document.DataAccess.Folders.GetFolderRoot();
		}

		/// <summary>
		/// Get a folder by identifier in the knowledge vault this service interface is wrapping
		/// </summary>
		/// <param name="folderId">identifier of the folder to get</param>
		/// <returns>Folder.  Returns folder with specified id</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public Connectivity.Document.Objects.Folder GetFolderById(long folderId)
		{
			return Connectivity.Document.DataAccess.Folders.GetFolderById(folderId);
		}

		/// <summary>
		/// Get multiple folders by identifiers in the knowledge vault this service interface is 
		/// wrapping
		/// </summary>
		/// <param name="folderIds">array of identifiers of the folders to get</param>
		/// <exception cref="DocumentException">Thrown when any id in the array does not match 
		/// an existing folder or an argument is invalid</exception>
		/// <returns>ArrayList containing folders with with given ids in the same order as the 
		/// ids in the security ids array.  Exceptions are thrown if any id in the array does not 
		/// match an existing folder</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFoldersByIds(long[] folderIds)
		{
			// A null or empty id array is rejected here. The Find variant instead returns null for
			// the same input.
			if(folderIds == null || folderIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);

			System.Collections.ArrayList folders = new System.Collections.ArrayList();
			// Results keep the order of the input ids, so callers can match each folder back to
			// its id by index.
			foreach (long id in folderIds)
				folders.Add(Connectivity.Document.DataAccess.Folders.GetFolderById(id));

			return folders;
		}

		/// <summary>
		/// Find multiple folders by identifiers in the knowledge vault this service interface is 
		/// wrapping
		/// </summary>
		/// <param name="folderIds">array of identifiers of the folders to find</param>
		/// <returns>ArrayList containing folders with with given ids in the same order as the 
		/// ids in the security ids array.  Null returned in arraylist for any id in the array 
		/// that does not match an existing folder</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList FindFoldersByIds(long[] folderIds)
		{
			// Unlike GetFoldersByIds, a null or empty array yields null rather than an exception.
			if(folderIds == null || folderIds.Length == 0)
				return null;

			// The capacity is preset to the id count. Every id adds exactly one entry, null when
			// the folder is missing, so the result always has the same length and order as the
			// input.
			System.Collections.ArrayList folders = new System.Collections.ArrayList(folderIds.Length);
			foreach (long id in folderIds)
			{
				Connectivity.Document.Objects.Folder cur = Connectivity.Document.DataAccess.Folders.FindFolderById(id);
				folders.Add(cur);
			}

			return folders;
		}

		/// <summary>
		/// Get a folder by path in the knowledge vault this service interface is wrapping
		/// </summary>
		/// <param name="path">path of the folder to get</param>
		/// <returns>Folder.  Returns folder with specified path</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public Connectivity.Document.Objects.Folder GetFolderByPath(string path)
		{
			// A path that is empty or whitespace only is rejected before any lookup.
			if(path == null || path.Trim() == string.Empty)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);
			
			Connectivity.Document.Objects.Folder folder = Connectivity.Document.DataAccess.Folders.GetFolderByPath(path);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			return folder;
		}

		/// <summary>
		/// Get multiple folders by paths in the knowledge vault this service interface is 
		/// wrapping
		/// </summary>
		/// <param name="paths">array of paths of the folders to get</param>
		/// <exception cref="DocumentException">Thrown when any path in the array does not match 
		/// an existing folder</exception>
		/// <returns>ArrayList containing folders with with given paths in the same order as the 
		/// paths in the security paths array.  Exceptions are thrown if any path in the array 
		/// does not match an existing folder</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFoldersByPaths(string[] paths)
		{
			// The whole call fails on the first null or unknown path. Folders already found in
			// this call are discarded, so no partial list is ever returned.
			if(paths == null || paths.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);

			System.Collections.ArrayList folders = new System.Collections.ArrayList();
			foreach (string path in paths)
			{
				if(path == null)
					throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);

				Connectivity.Document.Objects.Folder folder = Connectivity.Document.DataAccess.Folders.GetFolderByPath(path);
				if (folder == null)
				{
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
				}

				folders.Add(folder);
			}

			return folders;
		}

		/// <summary>
		/// Find multiple folders by paths in the knowledge vault this service interface is 
		/// wrapping
		/// </summary>
		/// <param name="paths">array of paths of the folders to find</param>
		/// <returns>ArrayList containing folders with with given paths in the same order as the 
		/// paths in the security paths array.  Null returned in arraylist for any path in the 
		/// array that does not match an existing folder</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList FindFoldersByPaths(string[] paths)
		{
			// Null path entries are not checked here and are passed straight to FindFolderByPath.
			// Missing folders still hold their slot as null.
			if(paths == null || paths.Length == 0)
				return null;

			System.Collections.ArrayList folders = new System.Collections.ArrayList(paths.Length);
			foreach (string path in paths)
			{
				Connectivity.Document.Objects.Folder cur = Connectivity.Document.DataAccess.Folders.FindFolderByPath(path);
				folders.Add(cur);
			}

			return folders;
		}

		

		/// <summary>
		/// Get the subfolders of a folder in the knowledge vault this service interface is wrapping
		/// </summary>
		/// <param name="parentId">identifier of the folder to base the listing on</param>
		/// <param name="recurse">boolean indicating if all subfolders should be included, or just direct subfolders of the parent</param>
		/// <returns>ArrayList containing folders in the given parent folder, recursing all subfolders is requested.</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFoldersByParentId(long parentId, bool recurse)
		{
			// FindFolderById is used so that a missing parent is reported as FOLDER_NOT_FOUND
			// before the listing is requested.
			Connectivity.Document.Objects.Folder folder =
			  Connectivity.Document.DataAccess.Folders.FindFolderById(parentId);

			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			System.Collections.ArrayList folders = null;

			folders = Connectivity.Document.DataAccess.Folders.GetFoldersByParentId(parentId, recurse);

			// A null listing is treated as a failure. An empty list is a valid answer for a folder
			// with no subfolders.
			if (folders == null)
			{
				throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_PARENT_ID);
			}

			return folders;

		}

		/// <summary>
		/// Get multiple folder folders for each of a set of parent folders in the knowledge vault 
		/// this service for interface is wrapping
		/// </summary>
		/// <param name="parentIds">array of identifiers of the parent folders to base the listing on</param>
		/// <param name="recurse">boolean indicating if all subfolders should be included, or just 
		/// direct subfolders of the parent</param>
		/// <returns>ArrayList containing arraylists of folders in the given parent folders in 
		/// the same order as the ids in the security ids array, recursing all subfolders is 
		/// requested.</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFoldersByParentIds(long[] parentIds, bool recurse)
		{
			// Each parent adds one inner list, so the outer list lines up index for index with
			// parentIds. Any missing parent aborts the whole call.
			if(parentIds == null || parentIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);

			System.Collections.ArrayList folders = new System.Collections.ArrayList();
			foreach (long id in parentIds)
			{
				Connectivity.Document.Objects.Folder folder = null;
				folder = Connectivity.Document.DataAccess.Folders.FindFolderById(id);
				if (folder == null)
				{
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
				}

				System.Collections.ArrayList curFolders = null;
				curFolders = Connectivity.Document.DataAccess.Folders.GetFoldersByParentId(id, recurse);
				if (curFolders == null)
						throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_PARENT_ID);

				folders.Add(curFolders);
			}

			if (folders == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			return folders;
		}

		/// <summary>
		/// Get the folders of a file master in the knowledge vault this service interface is wrapping
		/// </summary>
		/// <param name="fileMasterId">identifier of the file master to base the listing on</param>
		/// <returns>ArrayList containing folders containing any iteration of the given file master.</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFoldersByFileMasterId(long fileMasterId)
		{
			// A null result means the lookup failed. An empty list is returned as is.
			System.Collections.ArrayList folders = null;

			folders = Connectivity.Document.DataAccess.Folders.GetFoldersByFileMasterId(fileMasterId);

			if (folders == null)
			{
				throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_FILE_MASTER_ID);
			}

			return folders;

		}

		/// <summary>
		/// Gets the folders containing any of the specified file master ids
		/// </summary>
		/// <param name="fileMasterIds">identifiers of file masters to get folders for</param>
		/// <returns>ArrayList containing ArrayLists of folders containing any iteration of the given file masters 
		/// in the same order as the file master ids.</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFoldersByFileMasterIds(long[] fileMasterIds)
		{
			// Only null is rejected here, so an empty array gives an empty outer list. Each inner
			// list lines up with its file master id.
			if(fileMasterIds == null)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);
			
			System.Collections.ArrayList folders = new System.Collections.ArrayList();
			foreach (long id in fileMasterIds)
			{
				System.Collections.ArrayList curFolders = 
					Connectivity.Document.DataAccess.Folders.GetFoldersByFileMasterId(id);
				if(curFolders == null)
					throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_FILE_MASTER_ID);

				folders.Add(curFolders);
			}

			if (folders == null)
			{
				throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_FILE_MASTER_ID);
			}

			return folders;
		}

		/// <summary>
		/// Update the UNC path of a folder
		/// </summary>
		/// <param name="folderId">identifier of the folder to update</param>
		/// <param name="uncPath">new UNC path to update this folder with</param>
		/// <returns>Folder.  The instance of the updated folder object</returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRename)]
		public Connectivity.Document.Objects.Folder UpdateFolderUNCPath(long folderId, string uncPath)
		{
			// The new UNC path is stored exactly as given, with no validation of its format.
			Connectivity.Document.Objects.Folder folder =
				Connectivity.Document.DataAccess.Folders.GetFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			folder.FullUncPath = uncPath;

			Connectivity.Document.DataAccess.Folders.UpdateFolder(folder);

			return folder;
		}

		/// <summary>
		/// Update the name of a folder
		/// </summary>
		/// <param name="folderId">identifier of the folder to update</param>
		/// <param name="newFolderName">new name of to update this folder with</param>
		/// <returns>Folder.  The instance of the updated folder object</returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRename)]
		public Connectivity.Document.Objects.Folder UpdateFolderName(long folderId, string newFolderName)
		{
			// BUGFIX (Nov. 2008): Folder name can NOT contain the following characters
			// Same is for file
			if (this.IsInvalidFoldername(newFolderName))
				throw new DocumentException(DocServiceErrCodes.INVALID_FOLDER_NAME);

			// The name alone is capped at 255 characters. The full path is checked separately
			// below.
			if (newFolderName.Length > 255)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_FOLDER_LENGTH);
			}
						
			Connectivity.Document.Objects.Folder folder =
				Connectivity.Document.DataAccess.Folders.GetFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			// Ensure that the fullname of the folder would not be greater than 255 (double check)
			Connectivity.Document.Objects.Folder parentFolder = Connectivity.Document.DataAccess.Folders.GetFolderById(folder.ParentId);
			// The parent's full name, one separator and the new name together may not exceed 256
			// characters. For example, a parent full name of 200 with a 56 character name gives
			// 257, which is rejected; a 55 character name gives exactly 256 and is allowed.
			if (parentFolder.FullName.Length + newFolderName.Length + 1> 256)
			{
				throw new DocumentException(DocServiceErrCodes.FULLNAME_OF_FOLDER_WOULD_BE_TOOBIG);
			}


			// The name is changed on the in-memory object before the update is saved. If the
			// update fails or returns restrictions, this object still carries the new name.
			folder.FolderName = newFolderName;

			DocumentRestrictions restrictions = null;

			// Any failure while saving is wrapped as FOLDER_NOT_UPDATED and keeps the original as
			// the inner exception.
			try
			{
				restrictions =
					Connectivity.Document.DataAccess.Folders.UpdateFolder(folder);
			}
			catch (Exception e)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_UPDATED, e);
			}

			// Restrictions are reported after the update call returns, as a separate exception
			// type that carries the list back to the caller.
			if (restrictions != null && restrictions.Count > 0)
			{
				throw new EncodableDocumentRestrictionsException(restrictions);
			}

			return folder;
		}

		/// <summary>
		/// Add a file to the knowledge vault this service interface is wrapping
		/// </summary>
		/// <param name="folderId">identifier of the folder to add the file to</param>
		/// <param name="filename">the filename of the file, must be unique within the folder</param>
		/// <param name="comment">the comment for this file on first posting</param>
		/// <param name="lastWrite">date stamp for the creation of this file</param>
		/// <param name="dependFileIterIds">file iteration ids of dependants of this file</param>
		/// <param name="dependSources">absolute file paths of modified defaults of dependants of this file</param>
		/// <param name="attachFileIterIds">file iteration ids of documents attached to this file</param>
		/// <param name="attachSources">absolute file paths of modified defaults of documents attached to this file</param>
		/// <param name="bom">stream for reading a bom</param>
		/// <param name="file">stream for reading the file content</param>
		/// <param name="fileClass">classification of this file</param>
		/// <param name="hidden">boolean indicating if this file should be hidden.  Applications use to show or hide non-parent files that can only be opened as attachments.</param>
		/// <returns>File, with the new file added updated in the export table.</returns>
		private File AddFileInternal(long folderId,
			string filename, string comment, System.DateTime lastWrite,
			long[] dependFileIterIds, string[] dependSources,
			long[] attachFileIterIds, string[] attachSources,
			BOM bom, System.IO.Stream file, FileClassification fileClass,
			bool hidden)
		{
			// Shared by AddFile and AddUploadedFile. The stream is always closed in finally, even
			// when validation fails, so callers must not reuse it after this call.
			try
			{
				File newFile = null;
				Int64 fileSize		= 0;

				// The checksum and size are taken from the stream and recorded with the new file
				// row.
				int newFileCRC = Utilities.CalcCRC32(file, out fileSize);

				// Strip the path off the filename (IE callers are allowed to pass in full paths even though we don't use them)
				string strippedFilename;
				try
				{
					// Only the last path segment is kept, so "C:\a\b.txt" is stored as "b.txt".
					// Path.GetFileName throws ArgumentException on invalid path characters, and
					// that is reported as INVALID_FILENAME.
					strippedFilename = System.IO.Path.GetFileName(filename);
				}
				catch(System.ArgumentException)
				{
					throw new DocumentException(DocServiceErrCodes.INVALID_FILENAME);
				}

				// Validate the filename at this point cause this is where we have the real name
				if(strippedFilename == null || strippedFilename.Length == 0 || strippedFilename.IndexOfAny(ResourceStore.InvalidNameChars) >= 0)
					throw new DocumentException(DocServiceErrCodes.INVALID_FILENAME);

				User user = SystemIdentity.CurrentIdentity.User;
				// The file row is created as the current user. The row must exist before the
				// content is stored, because the stored location is derived from the resulting
				// file.
				newFile = Connectivity.Document.DataAccess.Folders.AddFile(folderId, strippedFilename,
					comment, newFileCRC, fileSize, lastWrite, user.Id, dependFileIterIds, dependSources,
					attachFileIterIds, attachSources, bom, fileClass, hidden);
				if (newFile == null)
				{
					throw new DocumentException(DocServiceErrCodes.ADD_FILE);
				}

				// Must add physical file AFTER export to files folder because at this point we have the file iteration id.
				IResourceCtx vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
				Resource resource = newFile.ToResource();
				ResourceStore.StoreResource(vault, file, resource, lastWrite);

                // Indexing reads the copy just written to the store, so it must come after
                // StoreResource.
                string fileName = ResourceStore.GetAbsoluteResourcePath(vault, resource);
                PropertyService.IndexFileAndAddProperties(fileName, newFile.IterationId);

                // The file is read back by iteration id so the caller gets the persisted state
                // rather than the object returned by AddFile.
                return Connectivity.Document.DataAccess.Files.GetFileById(newFile.FileIterationId);
			}
			finally
			{
				// Make sure we close the stream
				file.Close();
			}
		}

		/// <summary>
		/// Add a file to the knowledge vault this service interface is wrapping by streaming the 
		/// file to the service
		/// </summary>
		/// <param name="folderId">identifier of the folder to add the file to</param>
		/// <param name="filename">the filename of the file, must be unique within the folder</param>
		/// <param name="comment">the comment for this file on first posting</param>
		/// <param name="lastWrite">date stamp for the creation of this file</param>
		/// <param name="dependFileIterIds">file iteration ids of dependants of this file</param>
		/// <param name="dependSources">absolute file paths of modified defaults of dependants of this file</param>
		/// <param name="attachFileIterIds">file iteration ids of documents attached to this file</param>
		/// <param name="attachSources">absolute file paths of modified defaults of documents attached to this file</param>
		/// <param name="bom">stream for reading a bom</param>
		/// <param name="file">stream for reading the file content</param>
		/// <param name="fileClass">classification of this file</param>
		/// <param name="hidden">boolean indicating if this file should be hidden.  Applications use to show or hide non-parent files that can only be opened as attachments.</param>
		/// <returns>File, with the new file added updated in the export table.</returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCreate)]
		public File AddFile(long folderId,
			string filename, string comment, System.DateTime lastWrite,
			long[] dependFileIterIds, string[] dependSources,
			long[] attachFileIterIds, string[] attachSources,
			BOM bom, System.IO.Stream file, FileClassification fileClass,
			bool hidden)
		{
			// A null stream is rejected here. AddFileInternal closes the stream in finally, and a
			// null stream would fail there instead.
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.INVALID_STREAM);

			return AddFileInternal(folderId, filename, comment, lastWrite, dependFileIterIds, dependSources, attachFileIterIds, attachSources, bom, file, fileClass, hidden);
		}

		/// <summary>
		/// Add a file to the knowledge vault this service interface is wrapping by streaming the 
		/// file to the service piecemeal
		/// </summary>
		/// <param name="folderId">identifier of the folder to add the file to</param>
		/// <param name="filename">the filename of the file, must be unique within the folder</param>
		/// <param name="comment">the comment for this file on first posting</param>
		/// <param name="lastWrite">date stamp for the creation of this file</param>
		/// <param name="dependFileIterIds">file iteration ids of dependants of this file</param>
		/// <param name="dependSources">absolute file paths of modified defaults of dependants of this file</param>
		/// <param name="attachFileIterIds">file iteration ids of documents attached to this file</param>
		/// <param name="attachSources">absolute file paths of modified defaults of documents attached to this file</param>
		/// <param name="bom">stream for reading a bom</param>
		/// <param name="fileClass">classification of this file</param>
		/// <param name="hidden">boolean indicating if this file should be hidden.  Applications use to show or hide non-parent files that can only be opened as attachments.</param>
		/// <param name="uploadIdentifier">identifier of the local temp file that contains the uploaded file.  This file is deleted after successfully uploading.</param>
		/// <returns>File, with the new file added updated in the export table.</returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCreate)]
		public File AddUploadedFile(long folderId,
			string filename, string comment, System.DateTime lastWrite,
			long[] dependFileIterIds, string[] dependSources,
			long[] attachFileIterIds, string[] attachSources, 
            BOM bom, FileClassification fileClass, 
			bool hidden, Guid uploadIdentifier)
		{
			File addFile;
			try
			{
				// The uploaded parts must already exist under the temporary upload directory for
				// this identifier. Otherwise the call fails with the identifier in the error.
				if (!ResourceParts.PartsExist(GetTemporaryBasePath(), uploadIdentifier))
				{
					throw new DocumentException(DocServiceErrCodes.UPLOADED_TEMP_FILE_NOT_FOUND, uploadIdentifier.ToString());
				}

				System.IO.Stream file = ResourceParts.GetUploadedStream(GetTemporaryBasePath(), uploadIdentifier);
                addFile = AddFileInternal(folderId, filename, comment, lastWrite, dependFileIterIds,
                                             dependSources, attachFileIterIds, attachSources, bom, file,
                                             fileClass,  hidden);
			}
			finally
			{
				// The temporary parts are removed whether the add succeeds or fails, so a failed
				// add needs a fresh upload with a new identifier.
				ResourceParts.CleanUp(GetTemporaryBasePath(), uploadIdentifier);
			}

			return addFile;
		}

		/// <summary>
		/// Check for a valid name or path
		/// </summary>
		/// <param name="name">unvalidated path name</param>
		/// <returns>true if invalid name</returns>
		private bool  IsInvalidFoldername(string name)
		{
			// A name is invalid when it is null or empty, contains any of the store's invalid
			// characters or '$', or starts or ends with '.'. For example, "a.b" is allowed, while
			// ".a", "a." and "a$b" are rejected.
			return name == null || name.Length == 0 || 
				name.IndexOfAny(ResourceStore.InvalidNameChars) >= 0 || name.IndexOf('$') >= 0 || name.StartsWith(".")  || name.EndsWith(".");
		}

		/// <summary>
		/// Add a folder to the specified parent folder in the knowledge vault this service 
		/// interface is wrapping
		/// </summary>
		/// <param name="name">folder name to add</param>
		/// <param name="parentId">identifier of the parent folder</param>
		/// <param name="isLibrary">boolean indicating if the folder is a library(will be visible 
		/// in library view and searchable)</param>
		/// <returns>Folder.  The instance of the new folder</returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderCreate)]
		public Connectivity.Document.Objects.Folder AddFolder(string name, long parentId,
			bool isLibrary)
		{
			Connectivity.Document.Objects.Folder newFolder = null;

			// BUGFIX (Nov. 2008): Folder name can NOT contain the following characters
			if (this.IsInvalidFoldername(name))
				throw new DocumentException(DocServiceErrCodes.INVALID_FOLDER_NAME);
			
			// The name is capped at 255 characters here. The full path limit is checked further
			// down, once the parent is known.
			if (name.Length > 255)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_FOLDER_LENGTH);
			}


			// Duplicate names under the same parent are rejected before anything is created.
			bool folderNameExists =
				Connectivity.Document.DataAccess.Folders.FolderExists(parentId, name);
			if (folderNameExists)
			{
				throw new DocumentException(DocServiceErrCodes.ADD_FOLDER_DUPLICATE, name);
			}

			// The add is refused with ADD_NO_PARENT when this check returns false.
			bool added =
				Connectivity.Document.DataAccess.Folders.RootFolderExistsForChildFileId(parentId);
			if (!added)
			{
				throw new DocumentException(DocServiceErrCodes.ADD_NO_PARENT);
			}

			//cannot move library shared folders to or non-library shared folders to library
			Connectivity.Document.Objects.Folder parentFolder = 
				Connectivity.Document.DataAccess.Folders.GetFolderById(parentId);
			// The library flag must match the parent's. Only a parent whose id is 1 is exempt from
			// this rule.
			if(parentFolder.FolderId != 1 && parentFolder.Library != isLibrary)
				throw new DocumentException(DocServiceErrCodes.INCONSISTENT_FOLDER_MERGE_INFO);
				
			// Ensure that the fullname of the new folder would not be greater than 255
			if (parentFolder.FullName.Length + name.Length + 1> 256)
			{
				throw new DocumentException(DocServiceErrCodes.FULLNAME_OF_FOLDER_WOULD_BE_TOOBIG);
			}

				 
			// Add the folder, all folders added using this service 
			// are shared by default--false = local, true = shareable
			bool localOrShared = true;

			User user = SystemIdentity.CurrentIdentity.User;
			// The folder is always created as shareable, as the creating user.
			newFolder = Connectivity.Document.DataAccess.Folders.AddFolder(name,
				parentId, user.Id, localOrShared, isLibrary);
			if (newFolder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_ADDED);
			}

			return newFolder;
		}

		/// <summary>
		/// Share a file in the knowledge vault this service interface is wrapping into a 
		/// project
		/// </summary>
		/// <param name="fileId">identifier of the file to share</param>
		/// <param name="projectId">identifier of the project to share the file into</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCopy)]
		public void ShareFile(long fileId, long projectId)
		{
			// The latest file is looked up only so that its name can be used in the duplicate name
			// error below.
			Connectivity.Document.Objects.File file = Connectivity.Document.DataAccess.Files.GetLatestFileByMasterId(fileId);
			
			Folder project =  Connectivity.Document.DataAccess.Folders.GetFolderById(projectId);
			User user = SystemIdentity.CurrentIdentity.User;
			bool checkLock = true;
			// The lock check is always requested, so a file that is checked out cannot be shared
			// through this method.
			int result =
				Connectivity.Document.DataAccess.Folders.ShareFile(projectId,
				fileId, user.Id, checkLock);

			// The data layer reports its outcome as an integer code. Codes 1 to 7 map to specific
			// errors; 0 and any unlisted code are treated as success.
			switch (result)
			{
				case 0:
				default:
					break;
				case 1:
					// No folder found
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);

				case 2:
					// No files found
					throw new DocumentException(DocServiceErrCodes.SHARE_NO_LATEST_FILE);

				case 3:
					// Ambiguous filename
					throw new DocumentException(DocServiceErrCodes.SHARE_AMBIGUOUS_FILENAME);

				// Codes 4 and 5 both map to SHARE_IS_LOCKED.
				case 4:
					// file is locked(checked out)
					throw new DocumentException(DocServiceErrCodes.SHARE_IS_LOCKED);

				case 5:
					// file is locked(checked out)
					throw new DocumentException(DocServiceErrCodes.SHARE_IS_LOCKED);

				case 6:
					// ambiguous names
					throw new DocumentException(DocServiceErrCodes.SHARE_AMBIGUOUS_FOLDERNAME);
				case 7:
					// Same file name exists
					throw new DocumentException(DocServiceErrCodes.SHARE_FILENAME_DUPLICATED, file.FileName);
			}
		}

		/// <summary>
		/// Move a file in the knowledge vault this service interface is wrapping into a 
		/// project
		/// </summary>
		/// <param name="fileId">identifier of the file to move</param>
		/// <param name="sourceProjectId">identifier of the project containing the file to 
		/// move</param>
		/// <param name="destinationProjectId">identifier of the project to share the file 
		/// into</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileMove)]
		public void MoveFile(long fileId, long sourceProjectId, long destinationProjectId)
		{
			// As in ShareFile, the latest file is looked up only for its name in the duplicate
			// name error.
			Connectivity.Document.Objects.File file = Connectivity.Document.DataAccess.Files.GetLatestFileByMasterId(fileId);
			
			Folder project =  Connectivity.Document.DataAccess.Folders.GetFolderById(destinationProjectId);
			bool checkLock = true;
			User user = SystemIdentity.CurrentIdentity.User;
			// The move runs as the current user, with the lock check always on.
			int result =
				Connectivity.Document.DataAccess.Folders.MoveFile(fileId,
				sourceProjectId, destinationProjectId, user.Id, checkLock);

			// Unlike ShareFile, only 0 counts as success here; any unlisted code throws. Several
			// codes share the same error code, so the error alone does not identify which case
			// occurred.
			switch (result)
			{
				case 0:
					// Success!
					break;
				case 1:
					// No source or destination folder found
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);

				case 2:
					// No files found
					throw new DocumentException(DocServiceErrCodes.MOVE_NO_LATEST_FILE);

				case 3:
					// Ambiguous filenames
					throw new DocumentException(DocServiceErrCodes.MOVE_AMBIGUOUS_FILENAME);

				case 4:
					// file is locked(checked out)
					throw new DocumentException(DocServiceErrCodes.MOVE_NO_LATEST_FILE);
									
				case 5:
					// file is masterfile
					throw new DocumentException(DocServiceErrCodes.MOVE_AMBIGUOUS_FOLDERNAME);
				
				case 6:
					// no destination fodltre
					throw new DocumentException(DocServiceErrCodes.MOVE_AMBIGUOUS_FILENAME);

				case 7:
					// ambiguous names
					throw new DocumentException(DocServiceErrCodes.MOVE_AMBIGUOUS_FOLDERNAME);
				case 8:
					throw new DocumentException(DocServiceErrCodes.MOVE_INVENTOR_NOT_SUPPORTED	);
				case 9:
					// Same file name exists
					throw new DocumentException(DocServiceErrCodes.SHARE_FILENAME_DUPLICATED, file.FileName);
					
				// Any code outside 0 to 9 is reported as MOVE_AMBIGUOUS_FILENAME.
				default:
					throw new DocumentException(DocServiceErrCodes.MOVE_AMBIGUOUS_FILENAME);
			}
		}

		/// <summary>
		/// Delete a folder in the knowledge vault this service interface is wrapping, recursing 
		/// all subfolders and deleting all files contained in the folder hierarchy that have a 
		/// latest revision of locked=0 and filemaster deleted!=true
		/// </summary>
		/// <param name="folderId">identifier of the folder to delete</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderDelete)]
		public void DeleteFolder(long folderId)
		{
			// The folder's existence is checked first so that a missing id gives FOLDER_NOT_FOUND
			// rather than an empty result.
			Connectivity.Document.Objects.Folder folder = null;
			folder = Connectivity.Document.DataAccess.Folders.FindFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			// Passing true makes the deletion conditional, as described in the summary. The
			// returned iterations are those removed from the database, and their stored copies are
			// deleted below.
			System.Collections.ArrayList results =
				Connectivity.Document.DataAccess.Folders.DeleteFolder(folderId, true);

			// A null or empty result means no stored copies are to be removed.
			if (results == null || results.Count == 0)
				return;

			IResourceCtx vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;

			// Delete physical files from disk
			foreach (FileIteration fileIteration in results)
			{
				// A failure to delete one stored copy is ignored so the remaining copies are still
				// attempted. The database deletion has already happened by this point, so a copy
				// can be left behind.
				try
				{
					Resource resource = fileIteration.ToResource();
					ResourceStore.DeleteResource(vault, resource);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Unconditionally delete a folder in the knowledge vault this service interface is 
		/// wrapping, recursing all subfolders and deleting all files contained in the folder 
		/// hierarchy
		/// </summary>
		/// <param name="folderId">identifier of the folder to delete</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderDelete)]
		public void DeleteFolderUnconditional(long folderId)
		{
			Connectivity.Document.Objects.Folder folder = null;
			folder = Connectivity.Document.DataAccess.Folders.FindFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			// Passing false skips the conditions that DeleteFolder applies. Otherwise it behaves
			// the same way.
			System.Collections.ArrayList results =
				Connectivity.Document.DataAccess.Folders.DeleteFolder(folderId, false);

			if (results == null || results.Count == 0)
				return;

			IResourceCtx vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;

			// Delete physical files from disk
			foreach (FileIteration fileIteration in results)
			{
				// Failures are ignored per copy, as in DeleteFolder.
				try
				{
					Resource resource = fileIteration.ToResource();
					ResourceStore.DeleteResource(vault, resource);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Delete a single file from a folder in the knowledge vault this service interface is 
		/// wrapping, Will only delete the file if it is not locked(checked out)
		/// </summary>
		/// <param name="fileId">identifier of the file to delete</param>
		/// <param name="folderId">identifier of the folder to delete the file from</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileDeleteConditional)]
		public void DeleteFileFromFolder(long fileId, long folderId)
		{
			Connectivity.Document.Objects.Folder folder = null;
			folder = Connectivity.Document.DataAccess.Folders.FindFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			// Get the file object to delete
			System.Collections.ArrayList files = null;
			// Every iteration of the file master is fetched before the database delete, so their
			// stored copies can still be located afterwards. A master with no iterations is
			// rejected.
			files = Connectivity.Document.DataAccess.Files.GetFilesByMasterId(fileId);
			if (files == null || files.Count == 0)
			{
				throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_FILE_MASTER_ID);
			}

			// The conditional delete is used, so only files that pass the lock check are removed.
			// An empty or null result leaves all stored copies in place.
			System.Collections.ArrayList results = 
				Connectivity.Document.DataAccess.Folders.DeleteFileFromFolder(fileId, folderId, true);

			if (results == null || results.Count == 0)
				return;

			IResourceCtx vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;

			// Delete the physical files from disk
			foreach (Connectivity.Document.Objects.File curFile in files)
			{
				try
				{
					Resource resource = curFile.ToResource();
					ResourceStore.DeleteResource(vault, resource);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Delete multiple files from a folder in the knowledge vault this service interface is 
		/// wrapping, the files may not have any interdependent relationships.
		/// Will only delete the file if it is not locked(checked out)
		/// </summary>
		/// <param name="fileIds">array of identifiers of the files to delete</param>
		/// <param name="folderId">identifier of the folder to delete the files from</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileDeleteConditional)]
		public void DeleteFilesFromFolder (long[] fileIds, long folderId)
		{
			// A null or empty id list is rejected before any lookup.
			if(fileIds == null || fileIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);
			
			// figure out an order so that files depending on others are deleted first
			System.Collections.ArrayList fileIdsSort = Folders.GetFileDeleteOrder(fileIds);
			Connectivity.Document.Objects.Folder folder = Connectivity.Document.DataAccess.Folders.FindFolderById(folderId);
			if(folder == null)			
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			

			// we don't delete the folders, so we don't need to return them
			foreach (long id in fileIdsSort)
			{
				// Get the file object to delete
				System.Collections.ArrayList files = null;
				files = Connectivity.Document.DataAccess.Files.GetFilesByMasterId(id);
				if (files == null || files.Count == 0)
				{
					throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_FILE_MASTER_ID);
				}

				// A null or empty result skips this id. The ids after it in the sorted list are
				// still processed.
				System.Collections.ArrayList curResults = Connectivity.Document.DataAccess.Folders.DeleteFileFromFolder(id, folderId, true);
				if(curResults == null)
					continue;
				if(curResults.Count == 0)
					continue;
	
				// The stored copies are removed per file right after its database delete. If a
				// later id throws, files processed earlier are already gone.
				IResourceCtx vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
				// Delete the physical files from disk
				foreach (Connectivity.Document.Objects.File curFile in files)
					{
						try
						{
							Resource resource = curFile.ToResource();
							ResourceStore.DeleteResource(vault, resource);
						}
						catch (Exception)
						{
						}
					}

			}
		}

		/// <summary>
		/// Unconditionally delete a single file from a folder in the knowledge vault this service 
		/// interface is wrapping
		/// </summary>
		/// <param name="fileId">identifier of the file to delete</param>
		/// <param name="folderId">identifier of the folder to delete the file from</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileDeleteUnconditional)]
		public void DeleteFileFromFolderUnconditional(long fileId, long folderId)
		{
			Connectivity.Document.Objects.Folder folder = null;
			folder = Connectivity.Document.DataAccess.Folders.FindFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			// Get the file object to delete
			System.Collections.ArrayList files = null;
			// The iterations are fetched before the database delete, as in DeleteFileFromFolder.
			files = Connectivity.Document.DataAccess.Files.GetFilesByMasterId(fileId);
			if (files == null || files.Count == 0)
			{
				throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_FILE_MASTER_ID);
			}

			// Passing false skips the lock conditions of DeleteFileFromFolder.
			System.Collections.ArrayList results =
				Connectivity.Document.DataAccess.Folders.DeleteFileFromFolder(fileId, folderId, false);

			if (results == null || results.Count == 0)
				return;

			IResourceCtx vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;

			// Delete the physical file from disk
			foreach (Connectivity.Document.Objects.File curFile in files)
			{
				try
				{
					Resource resource = curFile.ToResource();
					ResourceStore.DeleteResource(vault, resource);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Unconditionally delete multiple files from a folder in the knowledge vault this service 
		/// interface is wrapping, the files may not have any interdependent relationships.
		/// interface is wrapping
		/// </summary>
		/// <param name="fileIds">array of identifiers of the files to delete</param>
		/// <param name="folderId">identifier of the folder to delete the files from</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileDeleteUnconditional)]
		public void DeleteFilesFromFolderUnconditional (long[] fileIds, long folderId)
		{
			if(fileIds == null || fileIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);

			Connectivity.Document.Objects.Folder folder = Connectivity.Document.DataAccess.Folders.FindFolderById(folderId);
			if(folder == null)			
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			
			// we don't need to hold on to the folders that got deleted
			foreach (long id in fileIds)
			{
				// Get the file object to delete
				System.Collections.ArrayList files = null;
				files = Connectivity.Document.DataAccess.Files.GetFilesByMasterId(id);
				if (files == null || files.Count == 0)
				{
					throw new DocumentException(DocServiceErrCodes.GET_FOLDERS_BY_FILE_MASTER_ID);
				}

				System.Collections.ArrayList results =
					Connectivity.Document.DataAccess.Folders.DeleteFileFromFolder(id, folderId, false);
				if(results == null)
					continue;				
				if(results.Count == 0)
					continue;
				
				IResourceCtx vault = SystemPrincipal.CurrentPrincipal.KnowledgeVault;

				// Delete the physical file from disk
				foreach (Connectivity.Document.Objects.File curFile in files)
				{
					try
					{
						Resource resource = curFile.ToResource();
						ResourceStore.DeleteResource(vault, resource);
					}
					catch (Exception)
					{
					}		
				}
			}
		}

		/// <summary>
		/// Get a listing of restrictions for deleting a folder in the knowledge vault this 
		/// service interface is wrapping.  Null is returned if no restrictions
		/// </summary>
		/// <param name="folderId">identifier of the folder to get delete restrictions for</param>
		/// <returns>ArrayList.  List of folders and files that the user does not have the 
		/// required rights to delete</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFolderDeleteRestrictionsById(long folderId)
		{
			Connectivity.Document.Objects.Folder folder = null;
			folder = Connectivity.Document.DataAccess.Folders.FindFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			// This only reports restrictions and does not delete anything. The result is returned
			// exactly as the data layer produced it.
			System.Collections.ArrayList results =
				Connectivity.Document.DataAccess.Folders.GetFolderDeleteRestrictions(folderId);
			
			return results;
		}

		/// <summary>
		/// Get a listing of restrictions for deleting mutiple folders in the knowledge vault this 
		/// service interface is wrapping.  Empty ArrayLists in arraylist are returned if no 
		/// restrictions.
		/// </summary>
		/// <param name="folderIds">array of identifiers of the files to get delete restrictions 
		/// for</param>
		/// <returns>ArrayList containing ArrayLists for each folder in the list.  List of 
		/// folders and files that the user does not have the required rights to delete</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public System.Collections.ArrayList GetFolderDeleteRestrictionsByIds (long[] folderIds)
		{
			// Only null is rejected here, so an empty array gives an empty list. One entry is
			// added per id, in input order, and any missing folder aborts the whole call.
			if(folderIds == null)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENTS);

			System.Collections.ArrayList folders = new System.Collections.ArrayList();
			foreach (long id in folderIds)
			{
				Connectivity.Document.Objects.Folder folder = null;
				folder =
					Connectivity.Document.DataAccess.Folders.FindFolderById(id);
				if (folder == null)
				{
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
				}

				System.Collections.ArrayList curResults = 
					Connectivity.Document.DataAccess.Folders.GetFolderDeleteRestrictions(id);

				folders.Add(curResults);
			}

			return folders;
		}

		/// <summary>
		/// Move a folder in the knowledge vault this service interface is wrapping into a new 
		/// parent folder
		/// </summary>
		/// <param name="folderId">identifier of the folder to move</param>
		/// <param name="newParentFolderId">identifier of the folder to move this folder into</param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRename)]
		public void MoveFolder(long folderId, long newParentFolderId)
		{
			Connectivity.Document.Util.DocumentRestrictions restrictions = null;

			try
			{
				
				// The current user is read inside the try, so a failure here is also wrapped as
				// MOVE_FAILED.
				User user = SystemIdentity.CurrentIdentity.User;
				
				// ensure the two folders are not the same
				if (folderId == newParentFolderId)
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
				
				// get info on folder being moved to ensure it does exist so that we can look it 
				// up in the error message cache on the client in case of errors later.

				Connectivity.Document.Objects.Folder folder = Connectivity.Document.DataAccess.Folders.GetFolderById(folderId);
				if (folder == null)
				{
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
				}

				Folder newParentFolder = Folders.GetFolderById(newParentFolderId);		

				// Check the fullname of the folder after the move would not be greater than 255

				if (newParentFolder.FullName.Length + folder.FolderName.Length + 1> 256)
				{
					throw new DocumentException(DocServiceErrCodes.FULLNAME_OF_FOLDER_WOULD_BE_TOOBIG);
				}

				
				
				restrictions = Connectivity.Document.DataAccess.Folders.MoveFolder(folderId, newParentFolderId,
					user.Id);
			}
			catch (Exception e)
			{
				// Exceptions that are already encodable pass through unchanged, so specific error
				// codes raised above reach the caller. Everything else becomes MOVE_FAILED.
				if (e is Connectivity.Core.Exceptions.EncodableException)
					throw;

				throw new DocumentException(DocServiceErrCodes.MOVE_FAILED, e);
			}

			// Restrictions are thrown outside the try, so they are never rewrapped as MOVE_FAILED.
			if (restrictions != null && restrictions.Count > 0)
			{
				throw new EncodableDocumentRestrictionsException(restrictions);
			}
		}

		/// <summary>
		/// Move a folder in the knowledge vault this service interface is wrapping into a new 
		/// parent folder
		/// </summary>
		/// <param name="folderId">identifier of the folder to move</param>
		/// <param name="newParentFolderId">identifier of the folder to move this folder into</param>
		/// <returns>DocumentRestrictions, a list of restrictions if the folder cannot be moved, 
		/// null indicates no restrictions</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public Connectivity.Document.Util.DocumentRestrictions GetFolderMoveRestrictions(long folderId, 
			long newParentFolderId)
		{
			// No validation is done here. Missing ids and identical ids are left to the data
			// layer.
			Connectivity.Document.Util.DocumentRestrictions restrictions = 
			    Connectivity.Document.DataAccess.Folders.GetFolderMoveRestrictions(folderId, newParentFolderId);
			return restrictions;
		}

		/// <summary>
		/// Rename a folder in the knowledge vault this service interface is wrapping with the 
		/// new name
		/// </summary>
		/// <param name="folderId">identifier of the folder to rename</param>
		/// <param name="newFolderName">new folder name for the folder specified</param>
		/// <returns>DocumentRestrictions, a list of restrictions if the folder cannot be 
		/// renamed, null indicates no restrictions</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FolderRead)]
		public Connectivity.Document.Util.DocumentRestrictions GetFolderRenameRestrictions(
			long folderId, string newFolderName)
		{
			// BUGFIX (Nov. 2008): Folder name can NOT contain the following characters
			// Same is for file
			if (this.IsInvalidFoldername(newFolderName))
				throw new DocumentException(DocServiceErrCodes.INVALID_FOLDER_NAME);

			// The same name and length rules as UpdateFolderName apply, so a name that passes here
			// also passes those checks in a rename.
			if (newFolderName.Length > 255)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_FOLDER_LENGTH);
			}

						
			Connectivity.Document.Objects.Folder folder =
				Connectivity.Document.DataAccess.Folders.GetFolderById(folderId);
			if (folder == null)
			{
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
			}

			// Ensure that the fullname of the folder would not be greater than 255 (double check)
			Connectivity.Document.Objects.Folder parentFolder = Connectivity.Document.DataAccess.Folders.GetFolderById(folder.ParentId);
			if (parentFolder.FullName.Length + newFolderName.Length + 1> 256)
			{
				throw new DocumentException(DocServiceErrCodes.FULLNAME_OF_FOLDER_WOULD_BE_TOOBIG);
			}

			// The new name is set only on the fetched object, to ask for restrictions. Nothing is
			// saved by this method.
			folder.FolderName = newFolderName;

			DocumentRestrictions restrictions = 
			    Connectivity.Document.DataAccess.Folders.GetFolderRenameRestrictions(folder);

			return restrictions;
		}

		#region Static Functions for data manipulation
		private static string GetTemporaryBasePath()
		{
			// The cast throws InvalidCastException if the thread principal is not a
			// SystemPrincipal.
			SystemPrincipal currentPrincipal = (SystemPrincipal)Thread.CurrentPrincipal;
			KnowledgeVault vault = currentPrincipal.KnowledgeVault;
			string ntfsRoot = vault.NTFSRoot;
			// Uploaded parts live in a fixed subdirectory under the vault's storage root. The path
			// is rebuilt on every call, from the principal of the current thread.
			return System.IO.Path.Combine(ntfsRoot, "TemporaryUploadDir");
		}
		#endregion
	}
}
