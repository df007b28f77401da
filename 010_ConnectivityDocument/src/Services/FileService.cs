using System;
using System.Collections;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Threading;
using System.Xml.XPath;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Replication;
using Connectivity.Core.Security;
using Connectivity.Core.Services;
using Connectivity.Core.Util;
using Connectivity.Document.DataAccess;
using Connectivity.Document.Objects;
using Connectivity.Document.Util;

using File = Connectivity.Document.Objects.File;

namespace Connectivity.Document.Services
{
	/// <summary>
	/// Summary description for FileService
	/// </summary>
	[Service]
	public class FileService : ContextBoundObject
	{
		#region Constructors

		/// <summary>
		/// Constructor
		/// </summary>
		public FileService() : base()
		{
		}

		#endregion

		#region Methods

		//*******************************************************************//
		/// <summary>
		/// Gets the file specified by its unique iteration id.
		/// </summary>
		/// <param name="iterationId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public File GetFileById(
			long iterationId)
		{
			File file = Files.GetFileById(iterationId);
			if (file == null)
			{
				throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);
			}

			return file;
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the files specified by their unique identifiers.
		/// </summary>
		/// <param name="fileIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFilesByIds(
			long[] fileIds)
		{
			if (fileIds == null || fileIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			return Files.GetFilesByIds(fileIds);
		}

		//*******************************************************************//
		/// <summary>
		/// Retrieves the latest version of an array of files specified by array 
		/// of paths.  Will return empty array element when a particular file 
		/// at particular path not found.
		/// </summary>
		/// <param name="filePaths"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList FindLatestFilesByPaths(
			string[] filePaths)
		{
			if (filePaths == null || filePaths.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList files = new ArrayList(filePaths.Length);
			File file;
			string folderPath;
			string filename;
			Folder folder;

			// for each input path, check whether valid path and then
			// return the latest version of the file found at that path.
			// If a path is not valid, return empty element in returned
			// result to indicate such.
			foreach (string path in filePaths)
			{
				file = null;
				// A path is accepted only if it begins with "$/", is at least three characters
				// long, and contains exactly one "$" (the leading one). Anything else produces a
				// null entry instead of an exception, so the output keeps one slot per input, in
				// the same order.
				if (path != null
					&& path != String.Empty
					&& path.Length >= 3
					&& path.StartsWith("$/")
					&& path.IndexOf("$") == path.LastIndexOf("$"))
				{
					// The split happens at the last "/". For "$/Designs/part.ipt" the folder is
					// "$/Designs" and the name is "part.ipt". For "$/part.ipt" the folder is "$",
					// the root.
					folderPath = path.Substring(0, path.LastIndexOf("/"));
					filename = path.Substring(path.LastIndexOf("/") + 1,
						path.Length - path.LastIndexOf("/") - 1);
					folder = Folders.FindFolderByPath(folderPath);
					if (folder != null)
					{
						file = Files.FindLatestFileByFolderIdAndName(
							folder.FolderId,
							filename);
					}
				}
				// A null is added whenever the path is malformed, the folder is missing, or no
				// file has that name there. Callers have to test each element.
				files.Add(file);
			}

			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// Retrieves array of files specified by array of paths and checksums.  
		/// Will return empty array element when a particular file at 
		/// particular path with particular checksum not found.
		/// </summary>
		/// <param name="filePaths"></param>
		/// <param name="checksums"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList FindFilesByFilePathsAndChecksums(
			string[] filePaths,
			int[] checksums)
		{
			if (filePaths == null || filePaths.Length == 0
				|| checksums == null || checksums.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			if (filePaths.Length != checksums.Length)
				throw new DocumentException(DocServiceErrCodes.ARGUMENTS_NOT_SAME_SIZE);

			ArrayList files = new ArrayList(filePaths.Length);
			// Each path and checksum pair is looked up separately. A miss adds whatever the data
			// layer returns for it, keeping the index aligned with the input.
			for (int i = 0; i < filePaths.Length; i++)
				files.Add(
					Files.FindFileByPathAndChecksum(filePaths[i], checksums[i]));
			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// Retrieves array of files specified by array of folderIds, filenames
		/// and checksums.
		/// Searches across non-link folders.
		/// Will return empty array element when a particular file at 
		/// particular folderId..filename with particular checksum not found.
		/// Each filename in input is validated to be non-null and non-empty string.
		/// Duplicate folderId..filename pairs will return duplicate files if such
		/// exist as duplicate entries.
		/// </summary>
		/// <param name="folderIds"></param>
		/// <param name="filenames"></param>
		/// <param name="checksums"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList FindFilesByFoldersNamesAndChecksums(
			long[] folderIds,
			string[] filenames,
			int[] checksums)
		{
			if (folderIds == null || folderIds.Length == 0
				|| filenames == null || filenames.Length == 0
				|| checksums == null || checksums.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			if (folderIds.Length != filenames.Length
				|| folderIds.Length != checksums.Length)
				throw new DocumentException(DocServiceErrCodes.ARGUMENTS_NOT_SAME_SIZE);

			ArrayList files = new ArrayList(folderIds.Length);
			// The database returns only matches, so unlike FindFilesByFilePathsAndChecksums the
			// result here is not padded to the input length.
			File[] db_files = Files.FindFilesByFoldersNamesAndChecksums(
				folderIds, filenames, checksums);
			if (db_files != null && db_files.Length > 0)
				files.AddRange(db_files);

			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// Will search for all files, and all their paths, that have a given
		/// name and checksum.
		/// The filePath string is of the form "$/foldername/subfoldername/filename"
		/// Non-link folders only.
		/// When no file found both arrays are null.
		/// Depends on filename being unique.
		/// </summary>
		/// <param name="fileName"></param>
		/// <param name="checksum"></param>
		/// <param name="files"></param>
		/// <param name="paths"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void FindFilePathsByNameAndChecksum(
			string fileName,
			int checksum,
			out ArrayList files,
			out ArrayList paths)
		{
			if (fileName == null
				|| fileName.Trim() == String.Empty)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			Files.FindFilePathsByNameAndChecksum(fileName, checksum, out files, out paths);
		}

		//*******************************************************************//
		/// <summary>
		/// Will search for all files, and all their paths, that have a given name.
		/// The filePath string is of the form "$/foldername/subfoldername/filename"
		/// Non-link folders only.  Only the latest version of each matching 
		/// file is returned.
		/// When no file found both arrays are null.
		/// </summary>
		/// <param name="fileName"></param>
		/// <param name="files"></param>
		/// <param name="paths"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetLatestFilePathsByName(
			string fileName,
			out ArrayList files,
			out ArrayList paths)
		{
			if (fileName == null
				|| fileName.Trim() == String.Empty)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);
			Files.GetLatestFilePathsByName(fileName, out files, out paths);
		}

		//*******************************************************************//
		/// <summary>
		/// Will search for all files, and all their paths, that have a given 
		/// names.
		/// The filePath string is of the form "$/foldername/subfoldername/filename"
		/// Non-link folders only.  Only the latest version of each matching 
		/// file is returned.
		/// When no file found both element of nested arrays are null.
		/// </summary>
		/// <param name="fileNames"></param>
		/// <param name="filesArray"></param>
		/// <param name="pathsArray"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetLatestFilePathsByNames(
			string[] fileNames,
			out ArrayList filesArray,
			out ArrayList pathsArray)
		{
			if (fileNames == null || fileNames.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);
			filesArray = new ArrayList(fileNames.Length);
			pathsArray = new ArrayList(fileNames.Length);
			ArrayList files;
			ArrayList paths;
			foreach (string fileName in fileNames)
			{
				// A null name fails the whole call, but an empty name is passed on to the lookup
				// unchecked.
				if (fileName == null)
					throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

				Files.GetLatestFilePathsByName(fileName, out files, out paths);
				filesArray.Add(files);
				pathsArray.Add(paths);
			}
		}

		//*******************************************************************//
		/// <summary>
		/// This method is used to extract duplicate file information from the DB.  
		/// Two files are considered 'duplicates' for the purpose of this method if
		/// they have duplicate file names and CRCs.  For files with duplicate names
		/// and CRCs with different masterIds, only the latest versions (and thus
		/// their paths, too) are returned.  No folders restriction is applied.
		///
		/// This method returns two output collections each having the same size and
		/// in the same order: file, and all its paths.  This method doesn't return
		/// an empty or null collections.  Link folders are considered in here.
		/// Element order is not important.
		/// </summary>
		/// <param name="files"></param>
		/// <param name="paths"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetLatestDuplicateFilePaths(
			out ArrayList files,
			out ArrayList paths)
		{
			Files.GetLatestDuplicateFilePaths(out files, out paths);
		}

		//*******************************************************************//
		/// <summary>
		/// Get all the folders, and their file contents, that are tagged
		/// with an input label.  Folders specified in a flat array.  Restricted
		/// to latest file versions and non-link folders only.  Returns null
		/// if folder hash empty.  Files at any index correspond to folders
		/// at the same index.
		/// </summary>
		/// <param name="labelId"></param>
		/// <param name="folders">output of Folder objects</param>
		/// <param name="files">output of File objects</param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetFileFoldersByLabelId(
			long labelId,
			out ArrayList folders,
			out ArrayList files)
		{
			Label label = Labels.GetLabelById(labelId);
			if (label == null)
				throw new DocumentException(DocServiceErrCodes.ILLEGAL_LABEL_ID);

			Files.GetFileFoldersByLabelId(labelId, out folders, out files);
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the latest files contained in the folder specified by unique 
		/// Folder Id.
		/// </summary>
		/// <param name="folderId"></param>
		/// <param name="includeHidden">flag allows to include hidden files
		/// in result list.  Hidden files are normally purged files or 
		/// reference attach or dependant files.  One use for hidden files 
		/// is retrieving direct references to a file so hidden files are 
		/// needed in such instance.</param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetLatestFilesByFolderId(
			long folderId,
			bool includeHidden)
		{
			ArrayList results = null;

			if (Folders.FindFolderById(folderId)==null) 
				throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);
			results = Files.GetLatestFilesByFolderId(folderId,includeHidden);
			return results;
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the latest files contained in the folders specified by unique 
		/// Folder Ids.  Folder ids are specified in an array.  The number of 
		/// latest file arrays output corresponds to the number of folders input.  
		/// Both input and output arrays are in the same order.
		/// </summary>
		/// <param name="folderIds"></param>
		/// <param name="includeHidden"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetLatestFilesByFolderIds(
			long[] folderIds,
			bool includeHidden)
		{
			if (folderIds == null || folderIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList results = null;
			try
			{
				results = Files.GetLatestFilesByFolderIds(folderIds,
					includeHidden);
			}
			catch (SqlException e)
			{
				// Only the data layer's FOLDER_COUNT_MISMATCH error, which signals unknown folder
				// ids, is turned into OBJECT_NOT_FOUND.
				if (e.Message == "FOLDER_COUNT_MISMATCH")
					throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);
				throw;
			}
			return results;
		}

		//*******************************************************************//
		/// <summary>
		/// Gets all master file iterations for the file specified by id.
		/// </summary>
		/// <param name="masterId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFilesByMasterId(
			long masterId)
		{
			ArrayList files = Files.GetFilesByMasterId(masterId);
			if (files == null || files.Count == 0)
				throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);

			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// returns the all the file iterations corresponding to the array of
		/// master ids given as input as a 2-dimensional array.
		/// </summary>
		/// <param name="masterIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFilesByMasterIds(
			long[] masterIds)
		{
			if (masterIds == null || masterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList files = new ArrayList();
			ArrayList master;
			foreach(long id in masterIds)
			{
				master = Files.GetFilesByMasterId(id);
				// The whole call fails on the first master with no iterations, so a partial result
				// is never returned.
				if (master == null || master.Count == 0)
					throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);
				files.Add(master);
			}
			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// Gets a specific iteration of the file specified by master id.
		/// </summary>
		/// <param name="masterId"></param>
		/// <param name="iterationNum"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public File GetFileByVersion(
			long masterId,
			int iterationNum)
		{
			File f = Files.GetFileByVersion(masterId,iterationNum);
			if (f == null)
				throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);

			return f;
		}

		//*******************************************************************//
		/// <summary>
		/// returns the file at the specified version for the arrays of masterIds
		/// and iterationNums if it exists.
		/// </summary>
		/// <param name="masterIds"></param>
		/// <param name="iterationNums"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFilesByVersions(
			long[] masterIds,
			int[] iterationNums)
		{
			if (masterIds == null || masterIds.Length == 0
				|| iterationNums == null || iterationNums.Length == 0)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);
			}
			else if (masterIds.Length != iterationNums.Length)
			{
				throw new DocumentException(DocServiceErrCodes.ARGUMENTS_NOT_SAME_SIZE);
			}

			ArrayList files = new ArrayList(masterIds.Length);

			for (int i = 0; i < masterIds.Length; i++)
			{
				File file = Files.GetFileByVersion(masterIds[i],
						iterationNums[i]);

				// One missing version fails the entire batch. The result otherwise matches the
				// input order one-to-one.
				if (file == null)
				{
					throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);
				}

				files.Add(file);
			}

			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the latest iteration of the file specified by master id.
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public File GetLatestFileByMasterId(
			long fileMasterId)
		{
			File file = Files.GetLatestFileByMasterId(fileMasterId);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);

			return file;
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the latest file, specified by master id, for each master id
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetLatestFilesByMasterIds(
			long[] fileMasterIds)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			return Files.GetLatestFilesByMasterIds(fileMasterIds);
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the bill-of-materials (BOM) file content by iteration id.
		/// </summary>
		/// <param name="fileId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public BOM GetBOMByFileId(
			long fileId)
		{
			File file = Files.GetFileById(fileId);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);

			BOM bom = null;
			bom = Files.GetBomById(fileId);
			return bom;
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the bill-of-materials (BOM) file content by an array of
		/// unique IDs and returns a bom array list.
		/// </summary>
		/// <param name="fileIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetBOMByFileIds(
			long[] fileIds)
		{
			if (fileIds == null || fileIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList boms = new ArrayList();
			File file;
			BOM bom;

			foreach(long x in fileIds)
			{
				file = Files.GetFileById(x);
				// Each iteration must exist, but a file that has no BOM still adds a null entry,
				// so the indexes stay aligned with the input.
				if (file == null)
					throw new DocumentException(DocServiceErrCodes.OBJECT_NOT_FOUND);

				bom = null;
				bom = Files.GetBomById(x);
				boms.Add(bom);
			}
			return boms;
		}

		//*******************************************************************//
		/// <summary>
		/// This operation is used to find all restrictions for deleting a
		/// file based on its unique identity.
		///
		/// Return semanitics: If no restrictions are found an empty collection
		/// list is returned.  If a restriction prevents this operation,
		/// then a service exception is thrown with the reason of that
		/// restriction.
		/// </summary>
		/// <param name="fileId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileDeleteRestrictionsByMasterId(
			long fileMasterId, long folderId)
		{
			ArrayList files = Files.GetFilesByMasterId(fileMasterId);
			if (files == null || files.Count == 0)
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

			Folder folder = Folders.GetFolderById(folderId);
			if (folder == null)
				throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);

			return Files.GetFileDeleteRestrictions(fileMasterId,folderId);
		}

		//*******************************************************************//
		/// <summary>
		/// This operation is used to find all restrictions for deleting an
		/// list of files based on their unique identity.
		///
		/// Return semanitics: If no restrictions are found for all files in
		/// the array an empty collection list is returned.  If a restriction
		/// prevents this operation,then a service exception is thrown with 
		/// the reason of that restriction for one of the files in the array.
		/// </summary>
		/// <param name="fileIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileDeleteRestrictionsByMasterIds(
			long[] fileMasterIds,
			long[] folderIds)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0
				|| folderIds == null || folderIds.Length == 0)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);
			}
			else if (fileMasterIds.Length != folderIds.Length)
			{
				throw new DocumentException(DocServiceErrCodes.ARGUMENTS_NOT_SAME_SIZE);
			}
			// Every master and folder is validated first, so one missing entry fails the call
			// before any restrictions are computed.
			for (int i = 0; i < fileMasterIds.Length; i++)
			{
				ArrayList files = Files.GetFilesByMasterId(fileMasterIds[i]);
				if (files == null || files.Count == 0)
				{
					throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);
				}
				Folder folder = Folders.GetFolderById(folderIds[i]);
				if (folder == null)
				{
					throw new DocumentException(DocServiceErrCodes.FOLDER_NOT_FOUND);
				}
			}
			return Files.GetFileDeleteRestrictions(fileMasterIds,folderIds);
		}

		//*******************************************************************//
		/// <summary>
		/// Download a file by its unique iteration id.
		///
		/// Notes: If the file is a binary file use WSE controlled access.  If a
		///   the file is small a single step synchronous method is fine, otherwise
		///   use WSE attachment access.
		/// </summary>
		/// <param name="fileIterationId"></param>
		/// <param name="allowSync"></param>
		/// <param name="filename"></param>
		/// <param name="skipFileSizeCheck"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public Stream DownloadFile(
			long fileIterationId,
			bool allowSync,
			ref string filename,
			bool skipFileSizeCheck)
		{
			File file = Files.GetFileById(fileIterationId);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

			if ((skipFileSizeCheck == false) && FileSizeExceedsServerLimit(file.FileSize))
			{
				throw new DocumentException(DocServiceErrCodes.FILE_SIZE_EXCEEDS_SERVICE_LIMIT);
			}

			IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
			// The stream is opened from the resource of this exact iteration. filename is set only
			// after the size and site checks pass.
			Resource resource = file.ToResource();
			ReplicationService repl = new ReplicationService();
			if (file.IsOnSite == false)
			{
				if (allowSync == true)
				{
					repl.GetRemoteResource(ctx, resource);
				}
				else
				{
					throw new DocumentException(
						DocServiceErrCodes.REMOTE_SITE_ERROR);
				}
			}
			Stream stream = null;
			filename = file.FileName;
			stream = ResourceStore.GetResourceStream(ctx, resource);

			return stream;
		}

		//*********************************************************************//
		/// <summary>
		/// Download a portion of a file given the first and last byte positions
		/// in terms of total file bytes.
		///
		/// Values:
		///  firstBytePosition >= 0, and is <= size of file - 1.
		///  lastBytePosition >= firstBytePosition; it is clipped to the last
		///  byte of the file.
		/// </summary>
		/// <param name="fileIterationId"></param>
		/// <param name="firstByte"></param>
		/// <param name="lastByte"></param>
		/// <param name="allowSync"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public Stream DownloadFilePart(long fileIterationId, long firstByte, long lastByte,
										bool allowSync)
		{
            Stream tempStream = null;
			File file = Files.GetFileById(fileIterationId);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

			// The range is inclusive at both ends. firstByte must lie inside the file, and
			// lastByte must not come before it. An empty file (FileSize 0) always fails this
			// check, because firstByte > -1 holds for any valid start.
			if (firstByte < 0 || lastByte < firstByte || firstByte > file.FileSize - 1)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_BYTE_RANGE);
			}

			// Only the end of the range is clipped. For a 1000-byte file with firstByte 900 and
			// lastByte 5000, lastByte becomes 999 and the part is 100 bytes.
			if (lastByte > file.FileSize - 1)
			{
				lastByte = file.FileSize - 1;
			}

			// The size limit applies to the requested part, not to the whole file, so large files
			// can still be fetched piece by piece within the limit.
			if (this.FileSizeExceedsServerLimit(lastByte - firstByte + 1))
			{
				throw new DocumentException(DocServiceErrCodes.FILE_SIZE_EXCEEDS_SERVICE_LIMIT);
			}

			IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
			Resource resource = file.ToResource();
			ReplicationService repl = new ReplicationService();
			// A file whose content is not on this site is fetched from its remote site first, but
			// only when the caller allows synchronous fetching. Otherwise the call fails rather
			// than blocking.
			if (file.IsOnSite == false)
			{
				if (allowSync == true)
				{
					repl.GetRemoteResource(ctx, resource);
				}
				else
				{
					throw new DocumentException(
						DocServiceErrCodes.REMOTE_SITE_ERROR);
				}
			}

			// The whole-file stream is disposed when this block exits, so the part must be fully
			// produced from it by GetPartFromStream before the method returns.
			using (tempStream = ResourceStore.GetResourceStream(ctx, resource))
			{
				return ResourceParts.GetPartFromStream(tempStream, firstByte, lastByte);
			}
		}

		//*******************************************************************//
		/// <summary>
		/// Upload a portion of a file for the checkin operation.  The local file is
		/// broken up into parts that are uploaded via calls to this method.  A new
		/// upload identifier is created if the one passed in as an argument is Guid.Empty.
		/// This identifier is then used by the checkin operation to move the parts on
		/// the vault server to their final destination.
		/// </summary>
		/// <param name="partStream"></param>
		/// <param name="uploadIdentifier"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCreate)]
		public void UploadFilePart(Stream partStream, ref Guid uploadIdentifier)
		{
			if (partStream == null)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_PART_STREAM);
			}

			// An identifier that is not empty continues an existing upload, and at least one part
			// must already be stored under it. An empty identifier starts a new upload, and the
			// new Guid is handed back through the ref parameter for the following parts.
			if (uploadIdentifier != Guid.Empty)
			{
				if (!ResourceParts.PartsExist(FileService.GetTemporaryBasePath(),
											  uploadIdentifier))
				{
					throw new DocumentException(DocServiceErrCodes.RESOURCE_PART_NOT_FOUND,
												uploadIdentifier.ToString());
				}
			}
			else
			{
				uploadIdentifier = Guid.NewGuid();
				// Starting a new upload is when leftover parts from abandoned uploads are swept
				// from the temporary directory.
				ResourceParts.CleanUpAbandonedParts(FileService.GetTemporaryBasePath());
			}

			// Parts are appended in call order, so the client must send them strictly in sequence.
			// Resending a part duplicates its bytes.
			ResourceParts.AppendFilePart(FileService.GetTemporaryBasePath(),
										 uploadIdentifier, partStream);
		}

		//*******************************************************************//
		/// <summary>
		/// Checks in a new version of a file associated with the specified master.
		/// This operation creates a Vault file URI, returns it, and must be
		/// followed up by a corresponding Upload or Attach operation for 
		/// the file content.
		///
		/// Binary checkin operation option: usually used for 1MB or smaller since
		/// UploadFile is for 4K packets or less.
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <param name="comment"></param>
		/// <param name="keepCheckedOut"></param>
		/// <param name="lastWrite"></param>
		/// <param name="dependFileIterIds"></param>
		/// <param name="dependSources"></param>
		/// <param name="attachFileIterIds"></param>
		/// <param name="attachSources"></param>
		/// <param name="bom"></param>
		/// <param name="copyBom"></param>
		/// <param name="newFilename"></param>
		/// <param name="fileClassification"></param>
		/// <param name="hidden"></param>
		/// <param name="fileStream"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCheckIn)]
		public File CheckinFile(
			long fileMasterId,
			string comment,
			bool keepCheckedOut,
			DateTime lastWrite,
			// associations
			long[] dependFileIterIds,
			string[] dependSources,
			long[] attachFileIterIds,
			string[] attachSources,
			// bom data
			BOM bom,
			bool copyBom,
			// new name
			string newFilename,
			// file classification
			FileClassification fileClassification,
			// file attributes
			bool hidden,
			// file stream
			Stream fileStream)
		{
			// get the user id of the check-in'ing user
			User user = SystemIdentity.CurrentIdentity.User;

			// code the semantics of the newFilename parameter value
            // null means no name change, "" means name change, using
            // name of local file.
			if (newFilename != null && newFilename.Length == 0)
				newFilename = null;

			// ensure name value has no invalid characters
			if (newFilename != null
				&& newFilename.IndexOfAny(ResourceStore.InvalidNameChars) >= 0)
			{
				throw new DocumentException(
					DocServiceErrCodes.ILLEGAL_CHARS_IN_FILENAME);
			}

			bool affectsContent = false;
			long fileId = 0;
			bool deleteOldFile = false;
			bool binaryUploadRequired = false;
			int crc = 0;
			long fileSize = 0;

			// compute the crc check sum for the binary file if it exists
			if (fileStream != null)
			{
				binaryUploadRequired = true;
				// This reads the stream to compute the checksum and size, so the stream's position
				// after this call is whatever CalcCRC32 leaves it at; StoreResource below gets the
				// same stream object.
				crc = Utilities.CalcCRC32(fileStream, out fileSize);
			}

			File oldFile = null;
			File newFile = null;

			// check the file into the vault and return a copy of the file that
			// needs to be checked in (may be a copy of the old file if its 
			// check-out did not force a upload
			File fileToCheckin = Files.CheckinFile(fileMasterId,
				user.Id, lastWrite, comment,crc, fileSize, keepCheckedOut,
				binaryUploadRequired,
				dependFileIterIds, dependSources, attachFileIterIds, attachSources, bom,
				copyBom, newFilename, fileClassification, hidden,
				ref affectsContent, ref fileId, ref deleteOldFile,
				ref oldFile, ref newFile);

			if (fileToCheckin == null)
			{
				// something really wrong has happened if null returned
				throw new DocumentException(DocServiceErrCodes.CHECKIN_FAILED);
			}

			// now that the metadata has been checked in handle the content
			// determine which local resource is used to update the filestore

			IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
			Resource checkinResource = fileToCheckin.ToResource();

			// The branches are checked in order. Deleting the old resource takes precedence over
			// storing new content, and a rename happens only when neither of those applies.
			if (deleteOldFile == true)
			{
				// the file has been checked in without any content (a newFilename supplied),
				// retrieve the old filename and then delete the old resource path
				Resource tmpResource = oldFile.ToResource();
				ResourceStore.DeleteResource(ctx, tmpResource);
			}
			else if (affectsContent == true && binaryUploadRequired != false)
			{
				// the filestream is the new content
				// store the file in the filestore
				ResourceStore.StoreResource(ctx, fileStream, checkinResource, lastWrite);
				// The stream is closed only on this branch. On the other branches it is left open
				// for the caller to dispose.
				fileStream.Close();
			}
			else if (newFilename != null)
			{
				// the filestore file needs to be renamed to the new filename
				// retrieve the old filename and store it
				Resource tmpResource = oldFile.ToResource();

				// A rename with no new content moves the existing stored content to the resource
				// of the checked-in iteration rather than copying it.
				ResourceStore.MoveResource(ctx, tmpResource, checkinResource);
			}

			// if content affected extract string properties based on file
			// doesn't apply to folders.
			if (affectsContent == true)
			{
				string absPath = ResourceStore.GetAbsoluteResourcePath(ctx,checkinResource);
				// delete any stored properties for this file
				Properties.DeleteProperties(fileId,null);
				// index the file (if indexable), store string properties
				PropertyService.IndexFileAndAddProperties(absPath, fileId);
			}

			// if the file has been checked-in to keep it checked-out and download
			// it to the user that checked it in.
			if (keepCheckedOut == true)
			{
				// When the file stays checked out, the just-stored content is copied to the new
				// checked-out iteration. Remote content is fetched first so that the copy has a
				// local source.
				if (affectsContent == true)
				{
					// the old binary file needs to be copied to the user's the old
					// name so that it can be downloaded by the user.
					if (!fileToCheckin.IsOnSite)
					{
						ReplicationService repl = new ReplicationService();
						repl.GetRemoteResource(ctx,checkinResource);
					}

					Resource copyResource = newFile.ToResource();
					ResourceStore.CopyResource(ctx,checkinResource,copyResource);
				}

				// return the new file
				return Files.GetFileById(newFile.FileIterationId);
			}
			else
			{
				// return the file returned from the vault db (with any new file name
				// and/or new file iteration #.
				return Files.GetFileById(fileToCheckin.FileIterationId);
			}
		}

		//*******************************************************************//
		/// <summary>
		/// Checks in a new version of a file associated with the specified master.  As such, it computes a new 
		/// revision number to associate with this iteration of the file.  A new iteration of the Vault file 
		/// associated with this master file (same name, check-in comment, file attributes) that has not yet 
		/// been checked out is then created, and UploadFile () is called to create a directory for an uploaded 
		/// file and obtain an upload URI. After the uploaded file is written file area, the new version of the 
		/// uploaded file content is checked in to the Vault after all file securities are validated.
		///
		/// Queued checkin operation option: usually used for 1.0MB or larger files.
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <param name="comment"></param>
		/// <param name="keepCheckedOut"></param>
		/// <param name="lastWrite"></param>
		/// <param name="dependFileIterIds"></param>
		/// <param name="dependSources"></param>
		/// <param name="attachFileIterIds"></param>
		/// <param name="attachSources"></param>
		/// <param name="bom"></param>
		/// <param name="copyBom"></param>
		/// <param name="newFilename"></param>
		/// <param name="uploadIdentifier"></param>
		/// <param name="fileClassification"></param>
		/// <param name="hidden"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCheckIn)]
		public File CheckinUploadedFile(long fileMasterId,
										string comment,
										bool keepCheckedOut,
										DateTime lastWrite,
										long[] dependFileIterIds,
										string[] dependSources,
										long[] attachFileIterIds,
										string[] attachSources,
										BOM bom,
										bool copyBom,
										string newFilename,
										Guid uploadIdentifier,
										FileClassification fileClassification,
										bool hidden)
		{
			try
			{
				// Checkin of uploaded parts requires that UploadFilePart has stored at least one
				// part under this identifier.
				if (!ResourceParts.PartsExist(FileService.GetTemporaryBasePath(),
											  uploadIdentifier))
				{
					throw new DocumentException(DocServiceErrCodes.RESOURCE_PART_NOT_FOUND,
												uploadIdentifier.ToString());
				}

				// The assembled upload stream is disposed here after CheckinFile returns.
				// CheckinFile may also close it itself when it stores content.
				using (Stream fileStream = ResourceParts.GetUploadedStream(FileService.GetTemporaryBasePath(),
																	 uploadIdentifier))
				{
					return this.CheckinFile(fileMasterId,
											comment,
											keepCheckedOut,
											lastWrite,
											dependFileIterIds,
											dependSources,
											attachFileIterIds,
											attachSources,
											bom,
											copyBom,
											newFilename,
											fileClassification,
											hidden,
											fileStream);
				}
			}
			finally
			{
				// The temporary parts are removed whether the checkin succeeds or throws, so a
				// failed checkin needs a fresh upload before it can be retried.
				ResourceParts.CleanUp(FileService.GetTemporaryBasePath(), uploadIdentifier);
			}
		}

		/// <summary>
		/// This operation is used to check-out a file identified by its unique
		/// master identifier.  When the file
		/// is checked-out the file returned by this issue is the
		/// checkout file.  The operation returns the checkout file and, when
		/// requested, the file content by reference.
		/// </summary>
		/// <param name="folderId"></param>
		/// <param name="fileMasterId"></param>
		/// <param name="machine"></param>
		/// <param name="localpath"></param>
		/// <param name="comment"></param>
		/// <param name="downloadFile"></param>
		/// <param name="allowSync"></param>
		/// <param name="fileStream"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCheckOut)]
		public File CheckoutFile(
			long folderId,
			long fileMasterId,
			string machine,
			string localpath,
			string comment,
			bool downloadFile,
			bool allowSync,
			ref Stream fileStream)
		{
			// The machine name is required, and a name made only of whitespace is rejected the
			// same way as a missing one.
			if (machine == null || machine.Trim() == String.Empty)
				throw new CoreException(CoreErrCodes.INVALID_ARGUMENT);

			fileStream = null;

			// get the user id of the check-out'ing user
			User user = SystemIdentity.CurrentIdentity.User;

			File oldFile = null;
			// CheckoutFile returns a cloned vaultFile Checkout object.
			File file = Files.CheckoutFile(folderId,fileMasterId,
				user.Id, machine, localpath, comment, ref oldFile);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.CHECKOUT_FAILED);

			IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
			Resource resource = oldFile.ToResource();
			Resource targetResource = file.ToResource();
			ReplicationService repl = new ReplicationService();
			if(!oldFile.IsOnSite)
			{
				if (allowSync == true)
				{
					repl.GetRemoteResource(ctx,resource);
				}
				else
				{
					throw new DocumentException(
						DocServiceErrCodes.REMOTE_SITE_ERROR);
				}
			}

			// check if the file being checked out requires downloading
			// prior to copying to the workspace
			if (downloadFile == true && this.FileSizeExceedsServerLimit(file.FileSize))
			{
				throw new DocumentException(DocServiceErrCodes.FILE_SIZE_EXCEEDS_SERVICE_LIMIT);
			}

			// Checkout file to its new location.  Since the filestore's
			// internal resource identifiers are NOT based on name, we
			// don't need to rename a file in the filestore
			ResourceStore.CopyResource(ctx,resource,targetResource);
			if (downloadFile == true)
			{
				fileStream = ResourceStore.GetResourceStream(ctx,targetResource);
			}

			return Files.GetFileById(file.FileIterationId);
		}

		/// <summary>
		/// This issue is used to remove the check-out status of a file
		/// identified by its master identifier.  The old checked-out
		/// iteration is deleted from the file store and, when requested,
		/// the file content is returned by reference.
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <param name="downloadFile"></param>
		/// <param name="fileStream"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileUndoCheckOutCurrentUser)]
		public File UndoCheckoutFile(
			long fileMasterId,
			bool downloadFile,
			ref Stream fileStream)
		{
			// get the user id of the check-out'ing user
			User user = SystemIdentity.CurrentIdentity.User;

			File oldFile = null;
			File file = Files.UndoCheckoutFile(fileMasterId,user.Id,ref oldFile);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.UNDOCHECKOUT_FAILED);

			IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
			Resource resource = oldFile.ToResource();
			// The stream is opened on the restored iteration's resource, not the one deleted
			// below, so deleting the checked-out copy does not affect it.
			if (downloadFile == true)
			{
				// check if the file being undochecked out requires downloading
				// prior to returning the undocheckout ok status
				if (this.FileSizeExceedsServerLimit(file.FileSize))
				{
					throw new DocumentException(DocServiceErrCodes.FILE_SIZE_EXCEEDS_SERVICE_LIMIT);
				}
				Resource targetResource = file.ToResource();
				fileStream = ResourceStore.GetResourceStream(ctx,targetResource);
			}

			// delete the old iteration of the checked out file
			ResourceStore.DeleteResource(ctx,resource);

			return file;
		}

		//*******************************************************************//
		/// <summary>
		/// Method checks to see what restrictions there are for
		/// file associations, given an exact version of a file i.e., file iteration id.
		///
		/// Restrictions would be:
		/// 1. files would not be found in the file table
		/// 2. parent and input files must have a consistent set of files,
		///    that is, all inputs must be specified as an exact set of files
		///    that do not relate to a separate master.
		/// 3. Files may not be associated with contradictory states.
		///
		/// Return semanitics: If empty list is returned there are no restrictions.
		/// </summary>
		/// <param name="parentFileIterId"></param>
		/// <param name="dependFileIterIds"></param>
		/// <param name="attachFileIterIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileAssociationRestrictionsById(
			long parentFileIterId,
			long[] dependFileIterIds,
			long[] attachFileIterIds)
		{
			// The parent iteration must exist before its associations are checked.
			if (Files.GetFileById(parentFileIterId)==null)
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);
			try
			{
				// These calls only confirm that the ids exist. Any failure from them is reported
				// as FILE_NOT_FOUND with the original exception attached.
				Files.GetFilesByIds(dependFileIterIds);
				Files.GetFilesByIds(attachFileIterIds);
			}
			catch (Exception e)
			{
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND,e);
			}

			ArrayList restrictions = new ArrayList();
			Dependencies.GetFileAssociationRestrictions(
				parentFileIterId, dependFileIterIds, attachFileIterIds, restrictions);
			return restrictions;
		}

		/// <summary>
		/// Method checks to see what restrictions there are for
		/// file renames based on file master id.
		///
		/// Return semanitics: If empty list is returned there are no restrictions.
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileRenameRestrictionsByMasterId(
			long fileMasterId,
			string newFilename)
		{
			if (newFilename == null || newFilename.Trim() == String.Empty)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList restrictions = null;
			restrictions = Folders.GetFileRenameRestrictions(fileMasterId,newFilename);
			// A name with characters the store cannot hold gets a restriction added, even when the
			// database reports none for it.
			if (newFilename != null
				&& newFilename.IndexOfAny(ResourceStore.InvalidNameChars) >= 0)
			{
				restrictions.Add(new RenameRestriction(
					8,fileMasterId,
					String.Empty));
			}
			return restrictions;
		}

		/// <summary>
		/// Method checks to see what restrictions there are for
		/// file renames based on array of file master ids.
		///
		/// Return semanitics: If empty list is returned there are no restrictions
		/// for any file specified by a master id at a particular index; otherwise,
		/// the file with that master id is not renamable.
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="newFilenames"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileRenameRestrictionsByMasterIds(
			long[] fileMasterIds,
			string[] newFilenames)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0
				|| newFilenames == null || newFilenames.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			if (fileMasterIds.Length != newFilenames.Length)
				throw new DocumentException(DocServiceErrCodes.ARGUMENTS_NOT_SAME_SIZE);

			ArrayList restrictions = new ArrayList();
			for(int i = 0; i < fileMasterIds.Length; i++)
			{
				ArrayList renameRestrictions = null;
				renameRestrictions = Folders.GetFileRenameRestrictions(
					fileMasterIds[i],newFilenames[i]);

				string name = newFilenames[i];
				// Each entry in the result is the restriction list for the input at the same
				// index. An invalid name adds one more restriction to that index's list.
				if (name != null
					&& name.IndexOfAny(ResourceStore.InvalidNameChars) >= 0)
				{
					renameRestrictions.Add(new RenameRestriction(
						8,fileMasterIds[i],
						String.Empty));
				}

				restrictions.Add(renameRestrictions);
			}

			return restrictions;
		}

		//*******************************************************************//
		/// <summary>
		/// This method is used to validate all files in the Vault.  File validation
		/// includes checking whether information in database matches that on file
		/// store.  When done, work-in-progress files on file store are deleted.
		/// Method returns validation error records that contain full error
		/// explanation and all file/repair related information in a format
		/// appropriate for immediate display.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, PrincipalReqs.RequiresSecureAndDatabaseAdmin)]
		public VaultError[] ValidateFileService()
		{
			ArrayList errorList = new ArrayList();

			// use current principal to figure out which calling thread's context
			// should be used containing root location of Vault store
			SystemPrincipal principal = (SystemPrincipal)Thread.CurrentPrincipal;
			KnowledgeVault kv = principal.KnowledgeVault;

			ValidateDbFiles dbFiles =
				new ValidateDbFiles(kv.NTFSRoot);
			dbFiles.Validate(errorList);

			ValidateFileStore fileStore = new ValidateFileStore(kv.NTFSRoot);
			fileStore.Validate(errorList);

			// Technical issue of binding arraylist to array to allow for
			// packing into Web service attachment without losing
			// type data at client.
			if (errorList.Count == 0)
				return null;
			else
				return (VaultError[])errorList.ToArray (typeof(VaultError));
		}

		//*******************************************************************//
		/// <summary>
		/// This method sets the default purge parameters that are shown
		/// in purge dialogs as default/pre-populated values.  They
		/// don't confer any behavior to actual purge method and those
		/// parameters would need to be set separately as arguments to
		/// purge operation.
		/// </summary>
		/// <param name="keepCount"></param>
		/// <param name="minAge"></param>
		/// <param name="comment"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PurgeSetOptions)]
		public void SetPurgeOptions(int keepCount, int minAge, string comment)
		{
			// A keep count of at least 1 and a minimum age of at least 0 are enforced here. The
			// values are stored as strings, and a null comment is stored as an empty string
			// because of the "" + concatenation.
			if (keepCount <= 0 || minAge < 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_PURGE_OPTIONS);

			KnowledgeMasters.SetKnowledgeOption("Purge Keep Count",
				"" + keepCount);
			KnowledgeMasters.SetKnowledgeOption("Purge Minimum Age",
				"" + minAge);
			KnowledgeMasters.SetKnowledgeOption("Purge Comment",
				"" + comment);
		}

		//*******************************************************************//
		/// <summary>
		/// This method gets the default purge parameters that are shown
		/// in purge dialogs as default/pre-populated values.
		/// </summary>
		/// <param name="keepCount"></param>
		/// <param name="minAge"></param>
		/// <param name="comment"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.PurgeGetOptions)]
		public void GetPurgeOptions(ref int keepCount, ref int minAge, ref string comment)
		{
			// The -1 and null values remain only when an exception is thrown. On success,
			// out-of-range stored values cause the throw below.
			keepCount = -1;
			minAge = -1;
			comment = null;

			try
			{
				keepCount = Convert.ToInt32(
					KnowledgeMasters.GetKnowledgeOption ("Purge Keep Count"));
				minAge = Convert.ToInt32(
					KnowledgeMasters.GetKnowledgeOption ("Purge Minimum Age"));
				comment = KnowledgeMasters.GetKnowledgeOption ("Purge Comment");
			}
			catch (Exception e)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_PURGE_OPTIONS,e);
			}

			// Stored values are checked again on read, because the option store may hold values
			// this service did not write.
			if (keepCount <= 0 || minAge < 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_PURGE_OPTIONS);
		}

		//*******************************************************************//
		/// <summary>
		/// This method is used to purge DWF files based on all the current
		/// global purge parameters value for keep count and min age.  Keep
		/// Count is an integer > 0.  Min Age is an integer >= 0.  Such values
		/// are necessary before method can properly work.
		///
		/// This method exists because Vault Monitor needs the entire API
		/// functionality of method invocation without needing to specify
		/// the purge parameters.
		/// </summary>
		/// <param name="onProgress"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PurgeFiles)]
		public PurgeResult PurgeFileIterations(OnProgressDelegate onProgress)
		{
			if (onProgress == null)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			int purgedFilesCount = 0;
			long size = 0;
			int keepCount = -1;
			int minAge = -1;
			string comment = null;

			// Retrieve purge values from global options and use those
			// values to purge file iterations.
			try
			{
				keepCount = Convert.ToInt32(
					KnowledgeMasters.GetKnowledgeOption ("Purge Keep Count"));
				minAge = Convert.ToInt32(
					KnowledgeMasters.GetKnowledgeOption ("Purge Minimum Age"));
				comment = KnowledgeMasters.GetKnowledgeOption ("Purge Comment");
			}
			catch (Exception e)
			{
				throw new DocumentException(DocServiceErrCodes.INVALID_PURGE_OPTIONS,e);
			}

			// check whether minage keep count and minage could not be found
			// if encoded as -1 in which case we can not continue.
			if (keepCount <= 0 || minAge < 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_PURGE_OPTIONS);

			try
			{
				// retrieve all file masters and then for each obtain
				// a purge restrictions value.

				// This is necessary because APIs are not built around generic
				// restrictions filtering for 0..* relationships

				ArrayList files = Files.GetAllFiles();
				// Every file's master id is collected, so this purges across the whole vault using
				// the stored options.
				long[] masterIds = new long[files.Count];
				int i = 0;
				foreach (File f in files)
				{
					masterIds[i++] = f.MasterId;
				}
				// These two true/false arguments differ from the other purge entry points: this
				// call passes false, false; the unconditional variant passes true, true; and the
				// ordinary one passes true, false.
				ArrayList purgeStatuses = Files.PurgeFilesByMasterIds(masterIds,
					keepCount,minAge,false,false, comment);

				// Delete the file resource of every purged
				// file iteration, if any.
				if (purgeStatuses != null && purgeStatuses.Count > 0)
				{
					// The count returned is the number of purge statuses from the database,
					// including those whose resource deletion failed below.
					purgedFilesCount = purgeStatuses.Count;
					IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
					ProgressState progress = new ProgressState(onProgress);

					progress.Total = purgeStatuses.Count;
					progress.Notify();
					foreach(PurgeStatus psts in purgeStatuses)
					{
						Resource resource = psts.File.ToResource();

						// If this operation fails because of a restriction
						// continue with the rest of the loop because the
						// attempt could not occure without the restriction
						// being set.  Both vault files (DB) and the local
						// file store are checked for purge status,
						// see file status, admin settings, and design service.
						try
						{
							if (psts.Code != 1)
								continue;
							// The size is read before deleting, because it cannot be read
							// afterwards. Only deletions that succeed add to the reported total.
							long psize = ResourceStore.GetResourceSize(ctx,resource);
							ResourceStore.DeleteResource(ctx,resource);
							size = size + psize;
						}
						catch (Exception /*ignore failures*/) {}
						finally
						{
							progress.IncrementAndNotify();
						}
					}
				}
			}
			catch (Exception e)
			{
				throw new DocumentException(DocServiceErrCodes.PURGE_FAILED,e);
			}

			// return purge result statistics to caller
			return new PurgeResult(purgedFilesCount,size);
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the name file name uniqness option for the knowledge vault using
		/// the option file.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsGet)]
		public bool GetUniqueFileNameRequired()
		{
			string boolString = KnowledgeMasters.GetKnowledgeOption(
					"Unique File Name Required");
			// Boolean.Parse throws when the stored option is not "true" or "false" in some letter
			// case, including when it is null.
			bool option = Boolean.Parse(boolString);
			return option;
		}

		//*******************************************************************//
		/// <summary>
		/// Sets the unique name file name uniqness option for the knowledge vault using
		/// the option file.
		/// </summary>
		/// <param name="required"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
		public void SetUniqueFileNameRequired(bool required)
		{
			// The value is written as "TRUE" or "FALSE". Boolean.Parse on the read side accepts
			// either case, but any other stored text makes the getter throw FormatException.
			KnowledgeMasters.SetKnowledgeOption("Unique File Name Required",
				required.ToString().ToUpper());
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the DWF publish folder location for the knowledge vault using
		/// the option file.
		///
		/// Return semantics: returns null if no DWF publish folder
		/// location option exists.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsGet)]
		public string GetDWFPublishFolderLocation()
		{
			string option = KnowledgeMasters.GetKnowledgeOption(
				"DWF Publish Folder Location");

			string returnString = null;
			// A value that is empty or only whitespace reads back as null, so storing "" through
			// the setter clears the location.
			if (option.Trim() != String.Empty)
				returnString = option;

			return returnString;
		}

		//*******************************************************************//
		/// <summary>
		/// Sets the publish folder location for the knowledge vault using
		/// the option file.
		///
		/// Note, there is not localName creation/deletion code called because this
		/// option is used for both client and server later.  If the script file
		/// creates a localName store then it will be created.
		/// </summary>
		/// <param name="location"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
		public void SetDWFPublishFolderLocation(string location)
		{
			if (location == null)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			// The location is stored trimmed, which matches the Trim test used when reading it.
			KnowledgeMasters.SetKnowledgeOption("DWF Publish Folder Location",
				location.Trim());
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns enable attachment option
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsGet)]
		public bool GetEnableDWFAttachment()
		{
			string boolString = KnowledgeMasters.GetKnowledgeOption("Enable DWF Attachment");

			bool option = Boolean.Parse(boolString);
			return option;
		}

		//*******************************************************************//
		/// <summary>
		/// Method sets enable attachment option
		/// </summary>
		/// <param name="enabled"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
		public void SetEnableDWFAttachment(bool enabled)
		{
			KnowledgeMasters.SetKnowledgeOption("Enable DWF Attachment", enabled.ToString().ToUpper());
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the preserve folder hierarchy option for the DWF files publish 
		/// using the option file.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsGet)]
		public bool GetDWFPublishPreserveFolderHierarchy()
		{
			string boolString = KnowledgeMasters.GetKnowledgeOption(
					"DWF Publish Preserve Folder Hierarchy");

			bool option = Boolean.Parse(boolString);
			return option;
		}

		//*******************************************************************//
		/// <summary>
		/// Sets the preserve folder hierarchy option for the DWF files publish 
		/// </summary>
		/// <param name="preserve"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
		public void SetDWFPublishPreserveFolderHierarchy(bool preserve)
		{
			KnowledgeMasters.SetKnowledgeOption("DWF Publish Preserve Folder Hierarchy",
				preserve.ToString().ToUpper());
		}


		//*******************************************************************//
		/// <summary>
		/// Gets the enforce working folder status for the application for all files
		/// check-out and check-in.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsGet)]
		public bool GetEnforceWorkingFolder()
		{
			string boolString = KnowledgeMasters.GetKnowledgeOption("DesignService.EnforceWorkingFolder");

			bool option = Boolean.Parse(boolString);
			return option;
		}

		//*******************************************************************//
		/// <summary>
		/// Method sets enable working enforcement option.
		/// </summary>
		/// <param name="enforce"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
		public void SetEnforceWorkingFolder(bool enforce)
		{
			KnowledgeMasters.SetKnowledgeOption("DesignService.EnforceWorkingFolder",
				enforce.ToString().ToUpper());
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the required folder location for all check-out actions for all files.
		///
		/// Return semantics: returns null if no DesignService required folder
		/// location option exists.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsGet)]
		public string GetRequiredWorkingFolderLocation()
		{
			string option = KnowledgeMasters.GetKnowledgeOption("DesignService.RequiredWorkingFolderLocation");

			string returnString = null;
			// A value that is empty or only whitespace is reported as null, meaning no required
			// folder.
			if (option.Trim() != String.Empty)
				returnString = option;

			return returnString;
		}

		//*******************************************************************//
		/// <summary>
		/// Sets the required folder location for all check-out actions for all files.
		/// </summary>
		/// <param name="location"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
		public void SetRequiredWorkingFolderLocation(string location)
		{
			if (location == null)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			KnowledgeMasters.SetKnowledgeOption("DesignService.RequiredWorkingFolderLocation",
				location.Trim());
		}

		//*******************************************************************//
		/// <summary>
		/// Gets the file status tracking status for the application.
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsGet)]
		public bool GetTrackFileStatus()
		{
			string boolString = KnowledgeMasters.GetKnowledgeOption("DesignService.TrackStatus");

			bool option = Boolean.Parse(boolString);
			return option;
		}

		//*******************************************************************//
		/// <summary>
		/// Sets the file status tracking status for the service to true or false.
		/// </summary>
		/// <param name="status"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
		public void SetTrackFileStatus(bool status)
		{
			// This goes through the Files data layer rather than SetKnowledgeOption, unlike the
			// other option setters, though it is read back with the same GetKnowledgeOption call.
			Files.SetTrackFileStatus(status.ToString().ToUpper());
		}

		//*******************************************************************//
		/// <summary>
		/// Service method sets the state of the latest file iteration to the
		/// specified state that is an argument to this interface.  For this
		/// operation, no restrictions are applied.
		///
		/// Return semanitics: If no file is found at the given unique identity
		/// an exception is thrown; otherwise, the latest iteration is returned
		/// a reference.
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <param name="fileStatus"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileStatusOverride)]
		public File SetFileStatusByMasterId(long fileMasterId, FileStatus fileStatus)
		{
			File file = Files.SetFileStatusByMasterId(fileMasterId,fileStatus);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.SET_STATUS_FAILED);
			else
				return file;
		}

		//*******************************************************************//
		/// <summary>
		/// Service method sets the state of the latest files to the
		/// specified state that is an argument to this interface.  This method
		/// is similar to the design service operation.
		///
		/// Return semanitics: If no file is found at the given unique identity
		/// an exception is thrown; otherwise, the latest iteration is returned
		/// a reference.
		///
		/// This method ensures that associated files are first set in a valid
		/// fashion, and then last the specified master file set to status
		/// argument.  This method takes into account both lifecycle and
		/// transient restrictions.
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="fileStatus"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileStatusOverride)]
		public ArrayList SetFileStatusByMasterIds(
			long[] fileMasterIds, FileStatus fileStatus)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			// use set status method below to fill list of restrictions that need
			// to be applied to this operation
			ArrayList restrictions = GetSetFileStatusByMasterIdsRestrictions(
				fileMasterIds,fileStatus);

			// this could be flattened; however, the code would be much longer
			// so just collect and count restrictions, then workout the
			// exception object needed to report all the restrictions at once.
			DocumentRestrictions restriction=null;
			DocumentRestrictions restrictionValues =
				new DocumentRestrictions();
			bool restrictionsExist=false;
			// Restrictions for all masters are merged into one list so the caller gets every
			// blocking reason in a single exception rather than only the first.
			for (int i = 0;i < restrictions.Count;i++)
			{
				restriction = (DocumentRestrictions)restrictions[i];
				if (restriction.Count > 0)
				{
					foreach(DocumentRestriction r in restriction)
					{
						restrictionsExist=true;
						restrictionValues.Add(r);
					}
				}
			}

			if (restrictionsExist)
			{
				throw new EncodableDocumentRestrictionsException(restrictionValues);
			}

			// set the status based on files set status restrictions first
			ArrayList files = new ArrayList(fileMasterIds.Length);

			// this query can be optimized over the totalFileIds method here
			ArrayList fileStatusUpdateOrder = Files.GetFileStatusUpdateOrder(fileMasterIds);

			foreach(long id in fileStatusUpdateOrder)
			{
				File file = Files.SetFileStatusByMasterId(id,fileStatus);
				if (file == null)
					throw new DocumentException(DocServiceErrCodes.SET_STATUS_FAILED);
				else
					files.Add(file);
			}

			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// Service method gets the list of restrictions for the set status
		/// operation.  The set status operation ensures that associated files
		/// position themselved in a valid fashion, and then last the
		/// specified master file is set to the set status argument.  This
		/// method takes into account both lifecycle and transient restrictions.
		///
		/// Return semanitics: If a restriction prevents this operation, then a
		/// service exception is thrown with the reason of the first restriction
		/// encountered.
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="fileStatus"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetSetFileStatusByMasterIdsRestrictions(
			long[] fileMasterIds, FileStatus fileStatus)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			try
			{
				// This call is used only to confirm that every master exists. A missing one
				// surfaces as FILE_NOT_FOUND.
				Files.GetLatestFilesByMasterIds(fileMasterIds);
			}
			catch(DocumentException e)
			{
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND,e);
			}

			// this method just returns all file master id and transient restriction
			// restrictions; nonexistant or nonrestricting values are
			// empty lists of restriction objects.

			bool trackFileState = GetTrackFileStatus();

			return Files.GetSetFileStatusByMasterIdRestrictions(fileMasterIds,
				fileStatus, trackFileState);
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns latest file iteration for file at the given master id and
		/// any direct related associated file references.  Also returns the parent
		/// folder file path information.
		/// </summary>
		/// <param name="fileId"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <param name="files"></param>
		/// <param name="paths"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetAssociatedFilePathsById(
			long fileId,
			AssociationRelationEnum relation,
			bool recurse,
			bool includeHidden,
			out ArrayList files,
			out ArrayList paths)
		{
			// verrify that file exists
			long[] input = new long[1];
			input[0] = fileId;
			// This call only confirms that the file exists. Its result is discarded, and any
			// failure from it propagates as is.
			Files.GetFilesByIds(input);

			Files.GetAssociatedFilePathsById(fileId,
			                                relation,
			                                 recurse,
			                                 includeHidden,
			                                out files,
			                                out paths);
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns latest file iteration for files at the given master ids and
		/// any direct related associated file references.  Also returns the parent
		/// folder file path information.
		/// </summary>
		/// <param name="fileIds"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <param name="filesArray"></param>
		/// <param name="pathsArray"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetAssociatedFilePathsByIds(
			long[] fileIds,
			AssociationRelationEnum relation,
			bool recurse,
			bool includeHidden,
			out ArrayList filesArray,
			out ArrayList pathsArray)
		{
			if (fileIds == null || fileIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			// verrify that files exist
			Files.GetFilesByIds(fileIds);

			filesArray = new ArrayList();
			pathsArray = new ArrayList();
			ArrayList files;
			ArrayList paths;

			foreach (long id in fileIds)
			{
				Files.GetAssociatedFilePathsById(id,
				                                relation,
				                                 recurse,
				                                 includeHidden,
				                                out files,
				                                out paths);
				filesArray.Add(files);
				pathsArray.Add(paths);
			}
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns files referenced by this latest file iteration at the given
		/// master id, this files child/parent/attach references.  Also returns
		/// parent folder file path information for each file.
		///
		/// Bug 197/201/194
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <param name="files"></param>
		/// <param name="paths"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetLatestAssociatedFilePathsByMasterId(
			long fileMasterId,
			AssociationRelationEnum relation,
			bool recurse,
			bool includeHidden,
			out ArrayList files,
			out ArrayList paths)
		{
			// verrify that file exists
			ArrayList fileObjs = Files.GetFilesByMasterId(fileMasterId);
			// This assumes GetFilesByMasterId returns an empty list, not null, for an unknown
			// master. Elsewhere in this class a null result is also tested.
			if (fileObjs.Count == 0)
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

			Files.GetLatestAssociatedFilePathsByMasterId(fileMasterId,
				relation, recurse, includeHidden,
				out files,out paths);

		}

		//*******************************************************************//
		/// <summary>
		/// Method returns files referenced by the latest iteration of these
		/// file master ids, these files child/parent/attach references.  Also 
		/// returns parent folder file path information for each file.
		///
		/// Bug 197/201/194
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <param name="filesArray"></param>
		/// <param name="pathsArray"></param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public void GetLatestAssociatedFilePathsByMasterIds(
			long[] fileMasterIds,
			AssociationRelationEnum relation,
			bool recurse,
			bool includeHidden,
			out ArrayList filesArray,
			out ArrayList pathsArray)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			// no need to check for the existence of the files
			// since it is checked below

			filesArray = new ArrayList(fileMasterIds.Length);
			pathsArray = new ArrayList(fileMasterIds.Length);
			ArrayList files;
			ArrayList paths;

			foreach (long id in fileMasterIds)
			{
				// verrify that file exists
				ArrayList fileObjs = Files.GetFilesByMasterId(id);
				if (fileObjs.Count == 0)
					throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

				Files.GetLatestAssociatedFilePathsByMasterId(id,
				                                relation,
				                                recurse,
				                                includeHidden,
				                                out files,
				                                out paths);
				filesArray.Add(files);
				pathsArray.Add(paths);
			}
		}

		/// <summary>
		/// returns a 4-tuple list of file master ids, depth and parent folder id and status
		/// a file's file associations.  On the client dimension any derived
		/// set can be obtained.
		/// </summary>
		/// <param name="fileId"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileAssociationsById(
			long fileId, AssociationRelationEnum relation, bool recurse,
			bool includeHidden)
		{
			if (Files.GetFileById(fileId) == null)
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

			return Dependencies.GetFileAssociationsById(fileId, relation, recurse,
				includeHidden);
		}

		/// <summary>
		/// Returns an array of 4-tuple lists of file master ids, depth and parent folder id and status
		/// a file's file associations.  On the client dimension any derived
		/// set can be obtained.
		/// </summary>
		/// <param name="fileIds"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileAssociationsByIds(
			long[] fileIds, AssociationRelationEnum relation, bool recurse,
			bool includeHidden)
		{
			if (fileIds == null || fileIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList results = null;
			try
			{
				results = Dependencies.GetFileAssociationsByIds(fileIds, relation,
					recurse, includeHidden);
			}
			catch (SqlException e)
			{
				// Only the FILE_COUNT_MISMATCH error from the data layer is turned into
				// FILE_NOT_FOUND.
				if (e.Message == "FILE_COUNT_MISMATCH")
					throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);
				throw;
			}

			return results;
		}

		/// <summary>
		/// Returns a 4-tuple lists of file master ids, depth and parent folder id and status.
		/// of 
		/// a file's file associations on the latest set.  Also returns
		/// another object list. Latest implies file at master = Files.iterationNumber
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetLatestFileAssociationsByMasterId(
			long fileMasterId, AssociationRelationEnum relation, bool recurse,
			bool includeHidden)
		{
			// verrify that file exists
			ArrayList fileObjs = Files.GetFilesByMasterId(fileMasterId);
			if (fileObjs.Count == 0)
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

			return Dependencies.GetLatestFileAssociationsByMasterId(fileMasterId,
			                                relation, recurse, includeHidden);
		}

		/// <summary>
		/// Returns an array of 4-tuple lists of file master ids, depth and parent folder id and status
		/// a file's file associations on the latest set.  Also returns
		/// another object list. Latest implies file at master = Files.iterationNumber
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="relation"></param>
		/// <param name="includeHidden"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetLatestFileAssociationsByMasterIds(
			long[] fileMasterIds, AssociationRelationEnum relation, bool recurse,
			bool includeHidden)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList results = new ArrayList(fileMasterIds.Length);
			foreach (long id in fileMasterIds)
			{
				// verrify that file exists
				ArrayList fileObjs = Files.GetFilesByMasterId(id);
				if (fileObjs.Count == 0)
					throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND);

				results.Add(Dependencies.GetLatestFileAssociationsByMasterId(id,
					relation, recurse, includeHidden));
			}

			return results;
		}

		/// <summary>
		/// Validates that a BOM exists AND that there are no files with this bom_id.
		/// </summary>
		/// <param name="fileId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public bool ValidateBOMByFileId(long fileId)
		{
			return Files.ValidateBOMByFileId(fileId);
		}

		//*******************************************************************//
		/// <summary>
		/// Method sets lock flag for the file
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <param name="locked"></param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileLock)]
		public File LockFileByMasterId(
			long fileMasterId,
			bool locked)
		{
			File file = Files.LockFileByMasterId(fileMasterId,locked);
			if (file == null)
				throw new DocumentException(DocServiceErrCodes.SET_LOCK_FAILED);
			else
				return file;
		}

		//*******************************************************************//
		/// <summary>
		/// Method sets lock flag for the an array of files
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="locked"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileLock)]
		public ArrayList LockFilesByMasterIds(
			long[] fileMasterIds,
			bool locked)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList files = new ArrayList(fileMasterIds.Length);
			foreach (long id in fileMasterIds)
			{
				File file = Files.LockFileByMasterId(id, locked);
				if (file == null)
					throw new DocumentException(DocServiceErrCodes.SET_LOCK_FAILED);
				else
					files.Add(file);
			}

			return files;
		}

		//*******************************************************************//
		/// <summary>
		/// This operation is used to find all restrictions for locking a
		/// file based on its unique identity.
		///
		/// Return semanitics: If no restrictions are found an empty collection
		/// list is returned.  If a restriction prevents this operation,
		/// then a service exception is thrown with the reason of that
		/// restriction.
		/// </summary>
		/// <param name="fileMasterId"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileLockRestrictionsByMasterId(
			long fileMasterId)
		{
			ArrayList locks = null;
			// this style of checking restrictions piggybacks on the restriction exceptions
			// being thrown at the dataaccess layer level.
			locks = Files.GetFileLockRestrictions(fileMasterId);
			return locks;
		}

		/// <summary>
		/// Method checks to see what restrictions there are for
		/// setting lock on files based on file master ids.
		///
		/// Return semanitics: If empty list is returned there are no restrictions
		/// for any file specified by a master id at a particular index; otherwise,
		/// the file with that master id is not lockable.
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFileLockRestrictionsByMasterIds(
			long[] fileMasterIds)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ArrayList locks = new ArrayList(fileMasterIds.Length);
			// this style of checking restrictions piggybacks on the restriction exceptions
			// being thrown at the dataaccess layer level.
			foreach (long id in fileMasterIds)
			{
				ArrayList rslts = Files.GetFileLockRestrictions(id);
				locks.Add(rslts);
			}
			return locks;
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns the count of all files in the file store
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public long GetTotalNumberOfFiles()
		{
			long count = Files.GetTotalNumberOfFiles();
			return count;
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns the average number of files per master in the file store
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public float GetAvgNumberOfFilesPerMaster()
		{
			float count = Files.GetAvgNumberOfFilesPerMaster();
			return count;
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns the maxmimum number of files per master in the file store
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public int GetMaxNumberOfFilesPerMaster()
		{
			int count = Files.GetMaxNumberOfFilesPerMaster();
			return count;
		}

		//*******************************************************************//
		/// <summary>
		/// Method returns the total size of all the files in the filestore
		/// </summary>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public long GetTotalSizeOfAllFiles()
		{
			long total = Files.GetTotalSizeOfAllFiles();
			return total;
		}

		//*******************************************************************//
		/// <summary>
		/// This method is used purge file iterations associated with get latest
		/// file(s) for the file master id(s) argument when only restriction
		/// options are that a particular file cannot be checked-out or set to
		/// a released(final) state, and no other restriction is applicable.
		///
		/// Return semantics: If no restrictions are found an empty collection
		/// list is returned.  If a restriction prevents this operation,
		/// then a service exception is thrown with the reason of that
		/// restriction.
		///
		/// Indepenent of the keep argument if a file is checked out it will
		/// not be subject to purge; otherwise, date argument is applied
		/// to make sure that file iteration that have been archived for a month
		/// are the candidates for removal.
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="keepCount"></param>
		/// <param name="minAge"></param>
		/// <param name="comment"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PurgeFiles)]
		public ArrayList PurgeFilesByMasterIdsUnconditional(
			long[] fileMasterIds,
			int keepCount,
			int minAge,
			string comment)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			try
			{
				// This call is used only to confirm that every master exists before anything is
				// purged.
				Files.GetLatestFilesByMasterIds(fileMasterIds);
			}
			catch(DocumentException e)
			{
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND,e);
			}

			// The database purge runs first, and stored content is removed only afterwards, for
			// the entries that come back with code 1.
			ArrayList deletedRestrictionsArray = Files.PurgeFilesByMasterIds(fileMasterIds,
				keepCount,minAge,true,true, comment);

			// delete the file resource of every purged
			// file iteration, if any - but realize that multiple
			// restrictions means not always retriving file resources
			// for them.
			DeleteResources(deletedRestrictionsArray);

			return deletedRestrictionsArray;
		}

		/// <summary>
		/// This method is used purge file iterations associated with get latest
		/// file(s) for the file master id(s) argument when only restriction
		/// options are that a particular file cannot be checked-out or set to
		/// a released(final) state, and no other restriction is applicable.
		///
		/// Return semantics: If no restrictions are found an empty collection
		/// list is returned.  If a restriction prevents this operation,
		/// then a service exception is thrown with the reason of that
		/// restriction.
		///
		/// Indepenent of the keep argument if a file is checked out it will
		/// not be subject to purge; otherwise, date argument is applied
		/// to make sure that file iteration that have been archived for a month
		/// are the candidates for removal.
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="keepCount"></param>
		/// <param name="minAge"></param>
		/// <param name="comment"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PurgeFiles)]
		public ArrayList PurgeFilesByMasterIds(
			long[] fileMasterIds,
			int keepCount,
			int minAge,
			string comment)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			try
			{
				Files.GetLatestFilesByMasterIds(fileMasterIds);
			}
			catch(DocumentException e)
			{
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND,e);
			}

			ArrayList deletedRestrictionsArray = Files.PurgeFilesByMasterIds(
				fileMasterIds,keepCount,minAge,true,false, comment);
			DeleteResources(deletedRestrictionsArray);

			return deletedRestrictionsArray;
		}

		/// <summary>
		/// This method is used purge file iterations associated with get latest
		/// file(s) for the file master id(s) argument when only restriction
		/// options are that a particular file cannot be checked-out or set to
		/// a released(final) state, and no other restriction is applicable.
		///
		/// Return semantics: If no restrictions are found an empty collection
		/// list is returned.  If a restriction prevents this operation,
		/// then a service exception is thrown with the reason of that
		/// restriction.
		///
		/// Indepenent of the keep argument if a file is checked out it will
		/// not be subject to purge; otherwise, date argument is applied
		/// to make sure that file iteration that have been archived for a month
		/// are the candidates for removal.
		/// </summary>
		/// <param name="fileMasterIds"></param>
		/// <param name="keepCount"></param>
		/// <param name="minAge"></param>
		/// <param name="comment"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFilePurgeRestrictionsByMasterIds(
			long[] fileMasterIds,
			int keepCount,
			int minAge,
			string comment)
		{
			if (fileMasterIds == null || fileMasterIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			try
			{
				Files.GetLatestFilesByMasterIds(fileMasterIds);
			}
			catch(DocumentException e)
			{
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND,e);
			}

			ArrayList deletedRestrictionsArray =
				Files.GetFilePurgeRestrictionsByMasterIds(fileMasterIds,keepCount,minAge,
				comment);

			return deletedRestrictionsArray;
		}

		/// <summary>
		/// This method is used purge file iteration(s) when only restriction options
		/// are that a particular file cannot be checked-out or set to a
		/// released(final) state, and no other restriction is applicable.
		///
		/// Return semantics: If no restrictions are found an empty collection
		/// list is returned.  If a restriction prevents this operation,
		/// then a service exception is thrown with the reason of that
		/// restriction.
		/// </summary>
		/// <param name="fileIterationIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PurgeFiles)]
		public ArrayList PurgeFilesByIterationIdsUnconditional(
			long[] fileIterationIds)
		{
			if (fileIterationIds == null || fileIterationIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			try
			{
				// A missing iteration, or any other error from the lookup, is reported as
				// FILE_NOT_FOUND before anything is purged.
				GetFilesByIds(fileIterationIds);
			}
			catch(Exception e)
			{
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND,e);
			}

			ArrayList deletedRestrictionsArray =
				Files.PurgeFilesByIterationIds(fileIterationIds,true,true);

			// delete the file resource of every purged
			// file iteration, if any - but realize that multiple
			// restrictions are possible, and thus don't always
			// remove file resources
			DeleteResources(deletedRestrictionsArray);

			return deletedRestrictionsArray;
		}

		/// <summary>
		/// This method is used purge file iteration(s) when only restriction options
		/// are that a particular file cannot be checked-out or set to a
		/// released(final) state, and no other restriction is applicable.
		///
		/// Return semantics: If no restrictions are found an empty collection
		/// list is returned.  If a restriction prevents this operation,
		/// then a service exception is thrown with the reason of that
		/// restriction.
		/// </summary>
		/// <param name="fileIterationIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.PurgeFiles)]
		public ArrayList PurgeFilesByIterationIds(
			long[] fileIterationIds)
		{
			if (fileIterationIds == null || fileIterationIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			try
			{
				GetFilesByIds(fileIterationIds);
			}
			catch(Exception e)
			{
				throw new DocumentException(DocServiceErrCodes.FILE_NOT_FOUND,e);
			}

			ArrayList deletedRestrictionsArray =
				Files.PurgeFilesByIterationIds(fileIterationIds,true,false);

			DeleteResources(deletedRestrictionsArray);

			return deletedRestrictionsArray;
		}

		/// <summary>
		/// This method returns the purge restrictions for the given file
		/// iteration(s).
		///
		/// Return semantics: If no restrictions are found an empty collection
		/// list is returned.
		/// </summary>
		/// <param name="fileIterationIds"></param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetFilePurgeRestrictionsByIterationIds(
			long[] fileIterationIds)
		{
			if (fileIterationIds == null || fileIterationIds.Length == 0)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			// skip checking of file master ids for existence since purge already checks that
			// for us - by removing checking for the files efficiency is improved

			ArrayList deletedRestrictionsArray =
				Files.GetFilePurgeRestrictionsByIterationIds(fileIterationIds);
			return deletedRestrictionsArray;
		}

		//*******************************************************************//
		/// <summary>
		/// Method deletes file system resource(s) at the given vault file locations.
		/// </summary>
		/// <param name="purgeStatuses"></param>
		private void DeleteResources(ArrayList purgeStatuses)
		{
			if (purgeStatuses != null && purgeStatuses.Count > 0)
			{
				IResourceCtx ctx = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
				foreach(PurgeStatus psts in purgeStatuses)
				{
					// Only statuses with code 1 have their stored content removed. Every other
					// status is left untouched on disk.
					if (psts.Code == 1)
					{
						Resource resource = psts.File.ToResource();
						// If this operation fails because of a restriction
						// continue with the rest of the loop because the
						// attempt could not occure without the restriction
						// being set.  Both vault files (DB) and the local
						// file store are checked for purge status,
						// see file status, admin settings, and design service.
						try
						{
							ResourceStore.DeleteResource(ctx,resource);
						}
						catch {}
					}
				}
			}
		}

		//*******************************************************************//
		/// <summary>
		/// Service method makes a call to Vault DB to compute the status of every
		/// file in vault DB.
		///
		/// Bug 582
		/// </summary>
		/// <param name="onProgress">implementation of a method interface
		/// to capture progress notification report events and used to
		/// prepare ProgressState object that increments when each file
		/// status is computed and notifies the ProgressState object to
		/// determine whether the operation should continue. </param>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileStatusOverride)]
		public void CalculateFileStatusForAllFiles(OnProgressDelegate onProgress)
		{
			if (onProgress == null)
				throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

			ProgressState progress = new ProgressState(onProgress);
			// The whole recalculation counts as a single step, so progress moves from 0 of 1 to 1
			// of 1. The final notification is sent even when the calculation throws.
			progress.Total = 1;
			progress.Notify();

			try
			{
				Files.CalculateFileStatusForAllFiles();
			}
			finally
			{
				progress.IncrementAndNotify();
			}
		}

		// Cached server file size limit in bytes, calculated on first use.
		static long m_calculatedServerFileSizeLimitBytes = -1;

		//*******************************************************************//
		/// <summary>
		/// Method determines whether the input file size exceeds the size
		/// limitation set for download to clients on this server.
		/// </summary>
		/// <param name="fileSize"></param>
		/// <returns></returns>
		[ServiceAPI((TransactionReqs)
			(TransactionReqs.SECURITY_CHECK|TransactionReqs.EXEC_TIME_EVENT))]
		public bool FileSizeExceedsServerLimit(long fileSize)
		{
			// The limit is computed once per process and held in a static field, so a later change
			// to the vault's maximum file size setting is not seen until the process restarts.
			// Concurrent first calls may each compute it, which is harmless because they store the
			// same value.
			if (FileService.m_calculatedServerFileSizeLimitBytes < 0)
			{
				// file size option not calculated for this service yet
				long calculatedFileSizeKiloBytes = 0;

				// get the vault setting for physical file length
				KnowledgeVaultService svc = new KnowledgeVaultService();
				long settingFileSizeKiloBytes = svc.GetMaximumFileSize();
				// A negative setting means no maximum is configured, so the factory default of 120
				// MB (122880 KB) applies.
				if (settingFileSizeKiloBytes < 0)
				{
					// factory default file size = 120MB
					calculatedFileSizeKiloBytes = 1024 * 120;
				}

				// compare admin tool setting against default -1k interface length
				else if (1024 * 120 < settingFileSizeKiloBytes - 1024)
				{
					// admin setting exceeds factory default -1k interface length,
					// so will use factory default setting instead for compatibility
					calculatedFileSizeKiloBytes = 1024 * 120;
				}
				else
				{
					// set default limit 1K less than the actual interface
					// completely protect against out of memory problems on client
					calculatedFileSizeKiloBytes = settingFileSizeKiloBytes - 1024;
				}

				// Kilobytes are converted to bytes here: 122880 KB * 1024 = 125829120 bytes.
				FileService.m_calculatedServerFileSizeLimitBytes =
					calculatedFileSizeKiloBytes * 1024;
			}

			// The check is strictly greater than, so a file exactly at the limit is still allowed.
			return (fileSize > FileService.m_calculatedServerFileSizeLimitBytes);
		}

		/// Delete the UofM record and clear the UotM value for all files that currently use this UofM.
		/// It returns an Int array containing the iterationIds of all files that currently use this Unit of Measure.
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.ItemAdministerUnitOfMeasure)]
		public int[] DeleteUnitOfMeasure(long uomID)
		{
			return(Files.DeleteUnitOfMeasure(uomID));
		}

		/// <summary>
		/// Create a Unit of Measure and return the complete UofM structure to the client.
		/// </summary>
		/// <param name="UofM">The unit of measurement meta data</param>
		/// <returns>The contents of the UofM meta data with all of its new settings in the form of an UofM structure.</returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.ItemAdministerUnitOfMeasure)]
		public UnitOfMeasure CreateUnitOfMeasure(UnitOfMeasure UofM)
		{
			if(UofM == null)
				throw new CoreException(CoreErrCodes.INVALID_ARGUMENT);

			UnitOfMeasure workingUofM;
			workingUofM = Files.CreateUnitOfMeasure(UofM);		//Call UofM_CreateUofM of DataAccess
			return workingUofM;
		}

		/// <summary>
		/// Save the UofM passed in to this DB method with any change made to it.
		/// </summary>
		/// <param name="UofM">The unit of measurement meta data</param>
		/// <returns>An array of int (1 or 0) indicating the success or failure of this operation for each file associated with this UofM.
		/// </returns>
		[ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.ItemAdministerUnitOfMeasure)]
		public int[] EditUnitOfMeasure(UnitOfMeasure UofM)
		{
			if(UofM == null)
				throw new CoreException(CoreErrCodes.INVALID_ARGUMENT);

			return Files.EditUnitOfMeasure(UofM);
		}
		
		/// <summary>
		/// Returns all of the UofM structures in the DB along with their corresponding files
		///	or
		/// returns a specific UofM and its files
		/// </summary>
		/// <param name="flag">Indicates which type of call this is</param>
		/// <param name="uomID">The physical UofM id</param>
		/// <returns></returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
		public ArrayList GetUnitOfMeasure(long flag, long uomID)
		{
			return(Files.GetUnitOfMeasure(flag, uomID));		//Call Files.UofM_GetUofM of DataAccess
		}


		#endregion

        //*******************************************************************//
        /// <summary>
        /// Service method to add a file naming scheme
        /// </summary>
        /// <param name="scheme">File naming scheme to add</param>
        [ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
        public FileNamingScheme AddFileNamingScheme(FileNamingScheme scheme)
        {
            // Only the name is checked here, and a null scheme object is not guarded against.
            if (scheme.Name == null || scheme.Name.Length == 0)
                throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);

            return Files.AddFileNamingScheme(scheme);
        }

        //*******************************************************************//
        /// <summary>
        /// Service method to update a file naming scheme
        /// </summary>
        /// <param name="scheme">File naming scheme to update</param>
        [ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
        public FileNamingScheme UpdateFileNamingScheme(FileNamingScheme scheme)
        {
            if (scheme.Name == null || scheme.Name.Length == 0)
                throw new DocumentException(DocServiceErrCodes.INVALID_ARGUMENT);
            // The scheme must already exist, so an update cannot create a scheme as a side effect.
            if (this.GetFileNamingScheme(scheme.Id) == null)
                throw new DocumentException(DocServiceErrCodes.FILE_NAMING_SCHEME_NOT_FOUND);
      
            FileNamingScheme returnScheme = Files.UpdateFileNamingScheme(scheme);

            return returnScheme;
        }
        //*******************************************************************//
        /// <summary>
        /// Service method to delete a file naming scheme
        /// </summary>
        /// <param name="schemeId">Scheme Id of the file naming scheme to delete</param>
        [ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
        public void DeleteFileNamingScheme(long schemeId)
        {
            Files.DeleteFileNamingScheme(schemeId);
        }
 
        //*******************************************************************//
        /// <summary>
        /// Service method to set the default file naming scheme
        /// </summary>
        /// <param name="schemeId">Scheme Id of the file naming scheme to set as the default</param>
        [ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.VaultOptionsSet)]
        public void SetDefaultFileNamingScheme(long schemeId)
        {
            Files.SetDefaultFileNamingScheme(schemeId);
        }
 
        //*******************************************************************//
        /// <summary>
        /// Service method to get all file naming schemes
        /// </summary>
        /// <returns>ArrayList containing FileNamingScheme objects</returns>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public ArrayList GetFileNamingSchemes()
        {
            return Files.GetFileNamingSchemes();
        }
 
        //*******************************************************************//
        /// <summary>
        /// Service method to get a file naming scheme by id
        /// </summary>
        /// <param name="fileNamingSchemeId">Id of the file naming scheme to retrieve</param>
        /// <returns>FileNamingScheme object</returns>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileRead)]
        public FileNamingScheme GetFileNamingScheme(long fileNamingSchemeId)
        {
            return Files.GetFileNamingScheme(fileNamingSchemeId);
        }
 
        //*******************************************************************//
        /// <summary>
        /// Service method to reserve file naming description values for a
        /// specified file naming scheme.  This method may return fewer file
        /// naming description than requested if there are not enough filenames
        /// available.
        /// </summary>
        /// <param name="fileNamingSchemeId">Id of the file naming scheme to retrieve filenames from</param>
        /// <param name="size">Number of filenames to retrieve</param>
        /// <returns>ArrayList of FileNamingDescription objects</returns>
        [ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCreate)]
        public ArrayList ReserveFileNamingDescriptions(long fileNamingSchemeId, int size)
        {
            // When too few names are available, the reservation may return fewer descriptions than
            // the requested size.
            if (this.GetFileNamingScheme(fileNamingSchemeId) == null)
                throw new DocumentException(DocServiceErrCodes.FILE_NAMING_SCHEME_NOT_FOUND);
            else
                return Files.ReserveFileNamingDescriptions(fileNamingSchemeId, size);
        }

        //*******************************************************************//
        /// <summary>
        /// Service method to rollback the usage of file naming description values.
        /// </summary>
        /// <param name="fileNamingDescriptions">An array of FileNamingDescription objects to rollback</param>
        [ServiceAPI(TransactionReqs.Requires, DatabaseReqs.RequiresVault, Permission.SystemPermission.FileCreate)]
        public void RollbackFileNamingDescriptions(FileNamingDescription[] fileNamingDescriptions)
        {
            Files.RollbackFileNamingDescriptions(fileNamingDescriptions);
        }

        //*******************************************************************//
        /// <summary>
        /// Gets the temporary upload directory below the vault store root.
        /// </summary>
        /// <returns></returns>
        public static string GetTemporaryBasePath()
        {
            // use current principal to figure out which calling thread's context
            // should be used containing root location of Vault store
            SystemPrincipal principal = (SystemPrincipal)Thread.CurrentPrincipal;
            KnowledgeVault kv = principal.KnowledgeVault;

            string nfsRoot = kv.NTFSRoot;
            // The upload parts live below the vault's store root. For a root of D:\Vault the
            // directory is D:\Vault\TemporaryUploadDir.
            return Path.Combine(nfsRoot,"TemporaryUploadDir");
        }
	}
}
