using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Schema;
using System.Xml.Serialization;

using Microsoft.Web.Services3;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using Connectivity.Core.Util;
using Connectivity.Document;
using Connectivity.Document.Services;
using Connectivity.Document.Util;

namespace Connectivity.Web.Services
{
	using Connectivity.Web.Services.Objects;

	/// <summary>
	/// This service provides access to the Autodesk Document Manager API.
	/// </summary>
	[WebService(Namespace="http://AutodeskDM/Services/Document/01/02/2007/")]
	public class DocumentService : System.Web.Services.WebService
	{
		#region Constants

		/// <summary>
		/// The service name and the signature date together make up UriUID. Changing either one
		/// changes the namespace that clients bind to.
		/// </summary>
		protected const string m_ServiceName            = @"Document";
		protected const string m_ServiceSignatureChange = @"01/02/2007";

		/// <summary>
		/// UriUID has the same value as the literal namespace in the WebService attribute, so the
		/// two must be changed together.
		/// </summary>
		public const string UriUID = @"http://AutodeskDM/Services/" + m_ServiceName + @"/" + m_ServiceSignatureChange + @"/";

		#endregion

		#region Data Members

		/// <summary>
		/// These service objects are static, so every request and every DocumentService instance
		/// shares them. ASP.NET creates a new instance for each call, which means concurrent
		/// requests reach the same objects at once.
		/// </summary>
		protected static FolderService m_folderService = new FolderService();
		protected static FileService   m_fileService   = new FileService();
		protected static LabelService  m_labelService   = new LabelService();
		protected static PropertyService    m_propertyService   = new PropertyService();

		/// <summary>
		/// The SoapHeader attributes fill this field on each request by its name. It must stay
		/// named "securityHeader" to match the string in every attribute.
		/// </summary>
		public SecurityHeader securityHeader;

		#endregion

		#region Constructor

		/// <summary>
		/// Initializes a new instance of the class.
		/// </summary>
		public DocumentService() 
		{
			//CODEGEN: This call is required by the ASP.NET Web Services Designer
			InitializeComponent();
		}

		#endregion
		
		#region Component Designer generated code
		
		//Required by the Web Services Designer 
		private IContainer components = null;
				
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The components field is only released on an explicit dispose, and only if it was
			// ever created.
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}
		#endregion

		#region Folder Services

		/// <summary>
		/// This method is used to get the Folder at the root of the Document Management file system tree.
		/// </summary>
		/// <returns>The root folder</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Folder GetFolderRoot() 
		{
			// Every web method follows the same pattern: delegate to a domain service, wrap the
			// result in its SOAP type, and pass any exception through ExceptionEncoder. That way
			// clients always receive a SoapException built from the current Context.
			try
			{
				Connectivity.Document.Objects.Folder dmObj = m_folderService.GetFolderRoot();
				Folder soapObj = new Folder(dmObj);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a folder object based on its path name.
		/// </summary>
		/// <param name="path">The path of the folder to retrieve</param>
		/// <returns>The folder object</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Folder GetFolderByPath(string path) 
		{
			try
			{
				Connectivity.Document.Objects.Folder dmObj = m_folderService.GetFolderByPath(path);
				Folder soapObj = new Folder(dmObj);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a set of folder objects based on their path names.
		/// </summary>
		/// <param name="paths">An array of paths of folders to retrieve</param>
		/// <returns>Any array of folder objects</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Folder[] GetFoldersByPaths(string[] paths)
        {
            try
            {
                // SetArray fills the out array from the domain list, so the result keeps the
                // domain service's order.
                ArrayList foldDmObj = m_folderService.GetFoldersByPaths(paths);
                Folder[] foldSoapObj;
                Folder.SetArray(out foldSoapObj, foldDmObj);
                return foldSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a set of folder objects based on their path names without throwing errors for missing folders.
		/// </summary>
		/// <param name="paths">An array of paths of folders to retrieve</param>
		/// <returns>Any array of folder objects</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Folder[] FindFoldersByPaths(string[] paths)
        {
            try
            {
                // Unlike GetFoldersByPaths, this call does not fail on missing folders.
                ArrayList foldDmObj = m_folderService.FindFoldersByPaths(paths);
                Folder[] foldSoapObj;
                Folder.SetArray(out foldSoapObj, foldDmObj);
                return foldSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
    
		/// <summary>
		/// This method is used to get a folder object based on its id.
		/// </summary>
		/// <param name="folderId">The id of the folder to retrieve</param>
		/// <returns>The folder object</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Folder GetFolderById(long folderId) 
		{
			try
			{
				Connectivity.Document.Objects.Folder dmObj = m_folderService.GetFolderById(folderId);
				Folder soapObj = new Folder(dmObj);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a set of folder objects based on their ids.
		/// </summary>
		/// <param name="folderIds">An array of ids of folders to retrieve</param>
		/// <returns>Any array of folder objects</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Folder[] GetFoldersByIds(long[] folderIds)
        {
            try
            {
                ArrayList foldDmObj = m_folderService.GetFoldersByIds(folderIds);
                Folder[] foldSoapObj;
                Folder.SetArray(out foldSoapObj, foldDmObj);
                return foldSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a set of folder objects based on their ids without throwing errors for missing folders.
		/// </summary>
		/// <param name="folderIds">An array of ids of folders to retrieve</param>
		/// <returns>Any array of folder objects</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Folder[] FindFoldersByIds(long[] folderIds)
        {
            try
            {
                ArrayList foldDmObj = m_folderService.FindFoldersByIds(folderIds);
                Folder[] foldSoapObj;
                Folder.SetArray(out foldSoapObj, foldDmObj);
                return foldSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
    
		/// <summary>
		/// This method is used to get a set of folder objects based on their parent's id.
		/// </summary>
		/// <param name="parentFolderId">The parent folder id</param>
		/// <param name="recurse">Whether to recurse the folder hierarchy or not</param>
		/// <returns>A set of folders under the specified parent folder</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Folder[] GetFoldersByParentId ( long parentFolderId, bool recurse ) 
        {
            try
            {
                ArrayList foldersDmObj = m_folderService.GetFoldersByParentId ( parentFolderId, recurse );
                Folder[] foldersSoapObj;
                Folder.SetArray(out foldersSoapObj, foldersDmObj);
                return foldersSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a set of folder objects based on their parent's ids.
		/// </summary>
		/// <param name="parentFolderIds">An array of the parent folder ids</param>
		/// <param name="recurse">Whether to recurse the folder hierarchy or not</param>
		/// <returns>A set of folders under the specified parent folders (indexed by the order of
		/// the passed array of ids)</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FolderArray[] GetFoldersByParentIds ( long[] parentFolderIds, bool recurse ) 
        {
            try
            {
                // The outer array has one FolderArray per parent id, in the order of
                // parentFolderIds.
                ArrayList foldersDmObj = m_folderService.GetFoldersByParentIds ( parentFolderIds, recurse );
                FolderArray[] FoldersSoapObj;
                FolderArray.SetArray(out FoldersSoapObj, foldersDmObj);
                return FoldersSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a set of folder objects based on a document id.
		/// </summary>
		/// <param name="fileMasterId">The id of the document</param>
		/// <returns>A set of folder objects</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Folder[] GetFoldersByFileMasterId ( long fileMasterId ) 
        {
            try
            {
                ArrayList foldersDmObj = m_folderService.GetFoldersByFileMasterId ( fileMasterId );
                Folder[] foldersSoapObj;
                Folder.SetArray(out foldersSoapObj, foldersDmObj);
                return foldersSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a set of folder objects based on a set of document ids.
		/// </summary>
		/// <param name="fileMasterIds">An array of document ids</param>
		/// <returns>A set of arrays of folder objects</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FolderArray[] GetFoldersByFileMasterIds ( long[] fileMasterIds ) 
        {
            try
            {
                ArrayList foldersDmObj = m_folderService.GetFoldersByFileMasterIds ( fileMasterIds );
                FolderArray[] foldersSoapObj;
                FolderArray.SetArray(out foldersSoapObj, foldersDmObj);
                return foldersSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to add a folder.
		/// </summary>
		/// <param name="name">The folder name.</param>
		/// <param name="parentId">Parent folder id.</param>
		/// <param name="isLibrary">Whether the folder is a library or not.</param>
		/// <returns>Folder object to be returned.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Folder AddFolder(string name, long parentId, bool isLibrary)
		{
			try
			{
                Connectivity.Document.Objects.Folder folder = m_folderService.AddFolder(name, parentId, isLibrary);
				return new Folder(folder);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is to delete a folder along with all of the files in the folder hierarchy in DM.
		/// </summary>
		/// <param name="folderId">The id of the folder to be deleted.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteFolderHierarchy(long folderId)
		{
			try
			{
				// This is the restriction-checked delete. DeleteFolderHierarchyUnconditional skips
				// the checks.
				m_folderService.DeleteFolder(folderId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to delete a folder along with all of the files and sub-folders in the folder hierarchy in 
		/// DM without checking restrictions.
		/// </summary>
		/// <param name="folderId">The id of the folder to be deleted.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteFolderHierarchyUnconditional(long folderId)
		{
			try
			{
				m_folderService.DeleteFolderUnconditional(folderId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a list of DeleteRestrictionInformation objects for a folder.
		/// </summary>
		/// <param name="folderId">The id of the folder to be able to delete.</param>
		/// <returns>An array of FolderDeleteRestriction messages</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FolderDeleteRestriction[] GetFolderDeleteRestrictionsById(long folderId)
		{
			try
			{
				ArrayList restrictions = m_folderService.GetFolderDeleteRestrictionsById(folderId);
				FolderDeleteRestriction[] soapRestrictions = FolderDeleteRestriction.ToArray(restrictions);
                return soapRestrictions;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a list of DeleteRestrictionInformation objects for a folder.
		/// </summary>
		/// <param name="folderIds">An array of folder ids to access the delete restrictions for.</param>
		/// <returns>An array of FolderDeleteRestrictionArray messages.  Which are array of arrays containing 
		/// FolderDeleteRestriction messages</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FolderDeleteRestrictionArray[] GetFolderDeleteRestrictionsByIds(long[] folderIds)
        {
            try
            {
                ArrayList restrictions = m_folderService.GetFolderDeleteRestrictionsByIds(folderIds);
                FolderDeleteRestrictionArray[] soapRestrictions;
				FolderDeleteRestrictionArray.SetArray(out soapRestrictions, restrictions);
                return soapRestrictions;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to update the UNC path of a folder, if it is a working folder.
		/// If the folder is not a working folder, it will simply return a folder object without modifying 
		/// anything.
		/// </summary>
		/// <param name="folderId">The id of the folder to update the path on.</param>
		/// <param name="uncPath">The new UNC path of the folder.</param>
		/// <returns>A new Folder object with the updated information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Folder UpdateFolderUNCPath(long folderId, string uncPath)
        {
            try
            {
                // If the folder is not a working folder, the domain service returns it unchanged,
                // and a fresh SOAP object is still built from it.
                Connectivity.Document.Objects.Folder folder = m_folderService.UpdateFolderUNCPath(folderId, uncPath);
                return new Folder(folder);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
    
		/// <summary>
		/// This method is used to update the folder name of a folder.  It will not rename a folder if it
		/// has files that are checked out.
		/// </summary>
		/// <param name="folderId">The id of the folder to rename</param>
		/// <param name="folderName">The new name of the folder</param>
		/// <returns>A new Folder object with the updated information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Folder UpdateFolderName(long folderId, string folderName)
		{
			try
			{
				// The rename is refused when the folder holds checked-out files. The domain
				// service raises that error, and the catch encodes it.
				Connectivity.Document.Objects.Folder folder = m_folderService.UpdateFolderName(folderId, folderName);
				return new Folder(folder);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
	
        #endregion
		#region File Services

		#region Getting File Information Methods

		/// <summary>
		/// This method is used to get a file object with the specified id.  It will throw an error if the file
		/// is not in DM.
		/// </summary>
		/// <param name="fileId">The file iteration id to get.</param>
		/// <returns>A new file object of the specified file.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File GetFileById( long fileId )
        {
            try
            {
                Connectivity.Document.Objects.File file = m_fileService.GetFileById(fileId);
                return new File(file);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
		/// This method is used to get an array of file objects with the specified ids.  It will throw an error if the 
		/// file is not in DM.
		/// </summary>
		/// <param name="fileIds">The file iteration ids to get.</param>
		/// <returns>An array of file objects of the specified files.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File[] GetFilesByIds ( long[] fileIds )
        {
            try
            {
                ArrayList filesDmObj = m_fileService.GetFilesByIds ( fileIds );
                File[] filesSoapObj;
                File.SetArray(out filesSoapObj, filesDmObj);
                return filesSoapObj;
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
        
        /// <summary>
		/// This method is used to mark a file as being locked or unlocked.
		/// This file will not be able to be modified or deleted while marked as locked.
		/// </summary>
		/// <param name="fileMasterId">The file id of the file to flag.</param>
		/// <param name="locked">True to mark the file as locked, false to mark it as unlocked.</param>
		/// <returns>A new file object with the updated information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File LockFileByMasterId(long fileMasterId, bool locked)
		{
			try
			{
				Connectivity.Document.Objects.File file = m_fileService.LockFileByMasterId(fileMasterId, locked);
				return new File(file);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to mark an array of files as being locked or unlocked.
		/// This file will not be able to be modified or deleted while marked as locked.
		/// </summary>
		/// <param name="fileMasterIds">The file ids of the files to flag.</param>
		/// <param name="locked">True to mark the file as locked, false to mark it as unlocked.</param>
		/// <returns>An array of file object with the updated information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File[] LockFilesByMasterIds(long[] fileMasterIds, bool locked)
        {
            try
            {
                // The same locked flag is applied to every id in fileMasterIds.
                ArrayList filesDmObj = m_fileService.LockFilesByMasterIds(fileMasterIds, locked);
                File[] filesSoapObj;
                File.SetArray(out filesSoapObj, filesDmObj);
                return filesSoapObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
        /// This method is used to get a list of restrictions on updating the locked state
        /// of a file for files.
        /// </summary>
        /// <param name="fileMasterId">The file id of the file to check the restrictions for.</param>
        /// <returns>An array of FileLockRestriction message objects.</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileLockRestriction[] GetFileLockRestrictionsByMasterId(long fileMasterId)
		{
			try
			{
				ArrayList restrictions = m_fileService.GetFileLockRestrictionsByMasterId(fileMasterId);
				return FileLockRestriction.ToArray(restrictions);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

        /// <summary>
        /// This method is used to get a list of restrictions on updating the locked state
        /// of a file for files.
        /// </summary>
        /// <param name="fileMasterIds">The file ids of the files to check the restrictions for.</param>
        /// <returns>A new FileLockRestrictionArray message objects.</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileLockRestrictionArray[] GetFileLockRestrictionsByMasterIds(long[] fileMasterIds)
        {
            try
            {
                ArrayList restrictions = m_fileService.GetFileLockRestrictionsByMasterIds(fileMasterIds);
                FileLockRestrictionArray[] soapRestrictions;
                FileLockRestrictionArray.SetArray(out soapRestrictions, restrictions);
                return soapRestrictions;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
		/// This method is used to get the latest file with the specified file path.  It will throw an error if the  file
		/// is not in DM.
		/// </summary>
		/// <param name="filePaths">The DM file paths of the files to get.</param>
		/// <returns>An array of the latest versions of the files.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File[] FindLatestFilesByPaths( string[] filePaths )
        {
            try
            {
                ArrayList dmList = m_fileService.FindLatestFilesByPaths(filePaths);
                File[] filesDmObj;
                File.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get the files with the specified path and checksum.  A null entry will be included in 
		/// the resulting array if the file path, checksum combination doesn't exist in DM.
		/// </summary>
		/// <param name="filePaths">The DM file paths of the files to get.</param>
		/// <param name="checksums">The checksums to of the files to get</param>
		/// <returns>An array of the files or nulls if the file wasn't found.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File[] FindFilesByPathsAndChecksums( string[] filePaths, int[] checksums )
        {
            try
            {
                // filePaths and checksums are matched by index. A pair with no match comes back as
                // a null entry, so the result keeps the input positions.
                ArrayList dmList = m_fileService.FindFilesByFilePathsAndChecksums(filePaths, checksums);
                File[] filesDmObj;
                File.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get the files with the specified filenames and checksums in the specified folders.  A 
		/// null entry will be included in the resulting array if the filename, checksum, folder combination doesn't 
		/// exist in DM.
		/// </summary>
		/// <param name="folderIds">The folders to look for the files in.</param>
		/// <param name="filenames">The file names of the files to retrieve.</param>
		/// <param name="checksums">The checksums of the files to retrieve</param>
		/// <returns>An array of the files or nulls if the file wasn't found.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File[] FindFilesByFoldersNamesAndChecksums( long[] folderIds, string[] filenames, int[] checksums )
        {
            try
            {
                ArrayList dmList = m_fileService.FindFilesByFoldersNamesAndChecksums(folderIds, filenames, checksums);
                File[] filesDmObj;
                File.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
		/// This method is used to get the file paths of the file with the specified filename and checksum.
		/// For each file found a struct is added to the resulting array with the info. 
		/// If no files are found a struct with a null file path is added to the array.
		/// </summary>
		/// <param name="fileName">The name of the file to search for</param>
		/// <param name="checksum">The checksum of the file to search for</param>
        /// <returns>An array of structs containing the path to the file found and a boolean 
        /// indicating whether or not the file is checked in. If no files are found a struct 
        /// with a null file path is added to the array</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FilePath[] FindFilePathsByNameAndChecksum(string fileName, int checksum)
        {
            try
            {
                ArrayList filePaths;
                ArrayList checkedIn;
                // The two out lists run in parallel: checkedIn[i] belongs to filePaths[i].
                m_fileService.FindFilePathsByNameAndChecksum(fileName, checksum, out filePaths, out checkedIn);
                FilePath[] soapFilePaths;
                FilePath.SetArray(out soapFilePaths, filePaths, checkedIn);
                return soapFilePaths;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
		/// This method is used to get the latest file paths of the file with the specified filename.
		/// Each file is a [file path, is checked in] struct in the results.
		/// For each file found a struct is added to the resulting array, where each element is an array
		/// of structs containing the file path and a boolean indicating whether or not the file is
		/// checked in. If no files are found matching a given filename a struct with a null file path 
		/// is added to the array for that file name.
		/// </summary>
		/// <param name="fileNames">The names of files to get the latest paths for</param>
        /// <returns>An array of structs containing information about the found files</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FilePathArray[] GetLatestFilePathsByNames(string[] fileNames)
        {
            try
            {
                ArrayList filePaths;
                ArrayList checkedIn;
                m_fileService.GetLatestFilePathsByNames(fileNames, out filePaths, out checkedIn);
                // There is one FilePathArray per requested name. Each filePaths[i] and
                // checkedIn[i] is itself an ArrayList of matching length for that name.
                FilePathArray[] soapFilePaths = new FilePathArray[filePaths.Count];
                for (int i = 0; i < filePaths.Count; i++)
                {
                    FilePath[] soapArray;
                    // The casts assume every element of the outer lists is an ArrayList. Any other
                    // element type throws InvalidCastException, which the catch encodes.
                    FilePath.SetArray(out soapArray, (ArrayList)filePaths[i], (ArrayList)checkedIn[i]);
                    soapFilePaths[i] = new FilePathArray(soapArray);
                }
                return soapFilePaths;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
        
        /// <summary>
		/// This method is used to get the latest file paths of the duplicate file names.
		/// Each file is a [file path, is checked in] struct in the results.
		/// </summary>
        /// <returns>An array of structs containing information about the found files</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FilePath[] GetLatestDuplicateFilePaths()
        {
            try
            {
                ArrayList filePaths;
                ArrayList checkedIn;
                m_fileService.GetLatestDuplicateFilePaths(out filePaths, out checkedIn);
                FilePath[] soapFilePaths;
                FilePath.SetArray(out soapFilePaths, filePaths, checkedIn);
                return soapFilePaths;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
		/// <summary>
		/// This method is used to get the latest files that are in the specified folder.
		/// </summary>
		/// <param name="folderId">The id of the folder to get the files for.</param>
		/// <param name="includeHidden">A flag to indicate whether or not to include 
        /// hidden files in the result.</param>
		/// <returns>An array of the latest version files in the folder.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File[] GetLatestFilesByFolderId( long folderId, bool includeHidden )
        {
            try
            {
                ArrayList dmList = m_fileService.GetLatestFilesByFolderId(folderId, includeHidden);
                File[] filesDmObj;
                File.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get the latest files that are in the specified folders.
		/// </summary>
		/// <param name="folderIds">The ids of the folders to get the files for.</param>
		/// <param name="includeHidden">A flag to indicate whether or not to include 
        /// hidden files in the result.</param>
		/// <returns>An array of the latest version files in each folder.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileArray[] GetLatestFilesByFolderIds( long[] folderIds, bool includeHidden )
        {
            try
            {
                ArrayList dmList = m_fileService.GetLatestFilesByFolderIds(folderIds, includeHidden);
                FileArray[] filesDmObj;
				FileArray.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
		
		/// <summary>
		/// This method is used to get all of the versions files that are in DM with the same file id.
		/// </summary>
		/// <param name="fileMasterId">The DM id of the file to get iterations for.</param>
		/// <returns>An array of all of the file versions.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File[] GetFilesByMasterId( long fileMasterId )
        {
            try
            {
                ArrayList dmList = m_fileService.GetFilesByMasterId(fileMasterId);
                File[] filesDmObj;
                File.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
        
        /// <summary>
		/// This method is used to get all of the versions files that are in DM for each of the files with the same
		/// file ids passed in.
		/// </summary>
		/// <param name="fileMasterIds">The DM ids of the files to get iterations for.</param>
		/// <returns>An array per file id of all of the file versions.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileArray[] GetFilesByMasterIds( long[] fileMasterIds )
        {
            try
            {
                ArrayList dmList = m_fileService.GetFilesByMasterIds(fileMasterIds);
                FileArray[] filesDmObj;
				FileArray.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get the specified version of a file.
		/// </summary>
		/// <param name="fileMasterId">The DM file id of the file.</param>
		/// <param name="versionNumber">The version number of the file to get.</param>
		/// <returns>The file iteration of the specified version.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File GetFileByVersion( long fileMasterId, int versionNumber )
        {
            try
            {
                Connectivity.Document.Objects.File file = m_fileService.GetFileByVersion(fileMasterId, versionNumber);
                return new File(file);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get the specified version of files.
		/// </summary>
		/// <param name="fileMasterIds">An array of DM file ids of the files.</param>
		/// <param name="versionNumbers">An array of version numbers of the files to get.</param>
		/// <returns>The file iteration of the specified version.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File[] GetFilesByVersions(long[] fileMasterIds, int[] versionNumbers)
		{
			try
			{
				ArrayList list = m_fileService.GetFilesByVersions(fileMasterIds, versionNumbers);
				File[] files;
				File.SetArray(out files, list);
				return files;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a file's latest version.
		/// </summary>
		/// <param name="fileMasterId">The DM file id of the file.</param>
		/// <returns>The latest version of the file object.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File GetLatestFileByMasterId( long fileMasterId )
        {
            try
            {
                Connectivity.Document.Objects.File file = m_fileService.GetLatestFileByMasterId(fileMasterId);
                return new File(file);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
		/// This method is used to get the latest version of an array of files.
		/// </summary>
		/// <param name="fileMasterIds">The DM file ids of the files.</param>
		/// <returns>The latest version of the an array of file objects.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File[] GetLatestFilesByMasterIds( long[] fileMasterIds )
        {
            try
            {
                ArrayList dmList = m_fileService.GetLatestFilesByMasterIds(fileMasterIds);
                File[] filesDmObj;
                File.SetArray(out filesDmObj, dmList);
                return filesDmObj;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to download a file from DM.  The file must not be checked out
		/// by another user for this method to succeed.  This is only used for download files
		/// from a direct web service call.
		/// </summary>
		/// <param name="fileId">The file iteration id to download.</param>
		/// <param name="allowSync">True indicates to ensure that the file is up-to-date before
		/// downloading.</param>
		/// <param name="fileContents">The resulting file contents.</param>
		/// <returns>The name of the file that was downloaded.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public string DownloadFile( long fileId, bool allowSync, out byte[] fileContents )
        {
            try
            {
                // The domain service sets the file name through the ref argument. It starts as an
                // empty string so that it is definitely assigned.
                string localFileName = "";

				// The using block closes the returned stream even if copying fails part way.
				using(Stream localStream = m_fileService.DownloadFile(fileId, allowSync, ref localFileName, false))
				{
					// convert stream to a byte[]
					fileContents = new byte[localStream.Length];
					// The file is copied into a single array sized to the full stream length, so
					// the whole file is held in memory for the response.
					int startIndex = 0;
					int byteReadSize = 1024;

					// Read may return fewer bytes than requested, so startIndex moves by the
					// actual count rather than by byteReadSize.
					while(startIndex < localStream.Length)
					{
						// The last chunk is shrunk so the read never goes past the end of the
						// array. For example, a length of 2500 is read as 1024, 1024 and then 452.
						if(localStream.Length - startIndex < byteReadSize)
						{
							byteReadSize = (int)localStream.Length - startIndex;
						}
						// Read fills fileContents starting at startIndex, so each chunk lands
						// right after the previous one.
						startIndex += localStream.Read(fileContents, startIndex, byteReadSize);
					}
				}
                return localFileName;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to download a part of a file from Document Management File System
		/// to download.  
		/// This is used mainly for web clients to download big files.  Web clients had trouble with timeouts
		/// and memory allocation, so we download the files in parts and top it off with a DoneUsingDownload
		/// call.
		/// </summary>
		/// <param name="fileId">Document Management file id of the file to download part of.</param>
		/// <param name="firstByte">The start of the part of the file to download.  0-based.</param>
		/// <param name="lastByte">The end of the part of the file to download.  0-based.</param>
		/// <param name="allowSync">true to allow downloading the local workspace copy if it is dirty, 
		/// false otherwise.</param>
		/// <returns>The resulting array of bytes read.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public byte[] DownloadFilePart( long fileId, long firstByte, long lastByte, bool allowSync )
        {
            try
            {
                byte[] fileContents = null;
                
				// firstByte and lastByte are 0-based. The size of the returned array comes from
				// the stream the domain service returns, not from the arguments.
				using(Stream stream = m_fileService.DownloadFilePart(fileId, firstByte, lastByte, allowSync))
				{
					// convert stream to a byte[]
					fileContents = new byte[stream.Length];
					int startIndex = 0;
					int byteReadSize = 1024;

					// This loop uses the same chunked copy as DownloadFile. For example, 1500
					// bytes are read as 1024 and then 476.
					while(startIndex < stream.Length)
					{
						if(stream.Length - startIndex < byteReadSize)
						{
							byteReadSize = (int)stream.Length - startIndex;
						}
						startIndex += stream.Read(fileContents, startIndex, byteReadSize);
					}
				}
                return fileContents;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to upload a file to the server (part part at a time).  
		/// This is used to upload big file and prevent timeouts on the server.  The first time is is called
		/// an uploadIdentifier can be passed as Guid.Empty or null.  The web service will generate a new uploadIdentifier
		/// with a unique id.  This identifier will end up being the same on the following calls.  The next calls
		/// can also pass in the uploadIdentifier back to the method to complete the upload.
		/// Once the upload is completed by calling the matching AddUploadedFile or CheckinUploadedFile method,
		/// the upload server-side data will get cleaned up.
		/// Uploaded parts will be saved to Document Management File System from the supplied uploadIdentifier.
		/// </summary>
        /// <param name="uploadIdentifier">The uploadIdentifier that was returned from this function the last
        /// time.  Pass in null for the first time.</param>
		/// <param name="filePart">The description of the file part uploaded.</param>
		/// <returns>Returns the uploadIdentifier to use the next call when uploading a big file.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Guid UploadFilePart( Guid uploadIdentifier, byte[] filePart )
        {
            // Calls that do not arrive through the WSE SOAP pipeline have no RequestSoapContext
            // and are rejected before any data is touched.
            try
            {
                // NOTE: the caller should be validated - but it must be a soap request to have the ability
                // to pass a byte as an argument
                if(RequestSoapContext.Current == null)
                {
                    throw new ApplicationException("Only SOAP requests are permitted.");
                }

                // The part is wrapped in a MemoryStream over the given array, so the domain
                // service reads exactly the bytes sent in this call.
                MemoryStream partStream = new MemoryStream(filePart);
                // On the first call uploadIdentifier may be Guid.Empty, and the domain service
                // assigns a new one through ref. Later calls pass that value back so the parts are
                // joined.
                m_fileService.UploadFilePart(partStream, ref uploadIdentifier);

                // The returned identifier is the one a client must pass to the next UploadFilePart
                // call and finally to AddUploadedFile or CheckinUploadedFile.
                return uploadIdentifier;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to add a new file to DM.  The file must not already exist in the file system.
		/// This is only used for uploading files from a direct web service call.
		/// </summary>
		/// <param name="folderId">The folder to upload this file to.</param>
		/// <param name="fileName">The file name.</param>
		/// <param name="comment">The comment to upload with this file.</param>
		/// <param name="lastWrite">The time the file was last modified.</param>
		/// <param name="dependFileIds">The list of file ids this file is depending on.  These files
		/// must already exist in DM.</param>
		/// <param name="dependSources">The list of local paths to the dependent files.  This is only
		/// used to stored where this file was uploaded from for each of these dependencies.</param>
		/// <param name="attachFileIds">The list of file ids of files to attach.  These files
		/// must already exist in DM.</param>
		/// <param name="attachSources">The list of local paths to the attached files.  This is only
		/// used to stored where this file was uploaded from for each of these dependencies.</param>
		/// <param name="bom">A list of objects that contain bom hierarchy information and useful objects used by clients.</param>
		/// <param name="fileContents">The contents of the file to be uploaded.</param>
		/// <param name="fileClassification">The classification of file to add.</param>
		/// <param name="hidden">A flag indicating whether the file should be hidden or not.</param>
		/// <returns>The new file object.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File AddFile( long folderId, string fileName, string comment, DateTime lastWrite, 
			long[] dependFileIds, string[] dependSources, long[] attachFileIds, string[] attachSources, BOM bom, 
			FileClassification fileClassification, bool hidden, byte[] fileContents )
        {
            try
            {
                // NOTE: the caller should be validated - but it must be a soap request to have the ability
                // to pass a byte as an argument
                if(RequestSoapContext.Current == null)
                {
                    throw new ApplicationException("Only SOAP requests are permitted.");
                }

                MemoryStream uploadStream = new MemoryStream(fileContents);
                // A missing BOM is forwarded as null instead of being converted.
                Connectivity.Document.Objects.BOM dmBom = ( bom == null ) ? null : bom.ToServerBOM();
				// Here the SOAP FileClassification is cast by value (the two enums share their values), while
				// AddUploadedFile converts it by name first.
				Connectivity.Document.Objects.File file = m_folderService.AddFile( folderId, fileName, comment, 
					lastWrite, dependFileIds, dependSources, attachFileIds, attachSources, dmBom, uploadStream, (Connectivity.Document.Objects.FileClassification)fileClassification, hidden );
                return new File(file);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to add a new file to DM.  The file must not already exist in the file system.
		/// This is only used for uploading files from a direct web service call.
		/// The uploadIdentifier parameter is a pointer to a file on the server that has been uploaded using the UploadFilePart
		/// method and will be uploaded to Document Management File System.
		/// </summary>
		/// <param name="folderId">The folder to upload this file to.</param>
		/// <param name="fileName">The file name.</param>
		/// <param name="comment">The comment to upload with this file.</param>
		/// <param name="lastWrite">The time the file was last modified.</param>
		/// <param name="dependFileIds">The list of file ids this file is depending on.  These files
		/// must already exist in DM.</param>
		/// <param name="dependSources">The list of local paths to the dependent files.  This is only
		/// used to stored where this file was uploaded from for each of these dependencies.</param>
		/// <param name="attachFileIds">The list of file ids of files to attach.  These files
		/// must already exist in DM.</param>
		/// <param name="attachSources">The list of local paths to the attached files.  This is only
		/// used to stored where this file was uploaded from for each of these dependencies.</param>
		/// <param name="bom">A list of objects that contain bom hierarchy information and useful objects used by clients.</param>
		/// <param name="fileClass">The classification of file to add.</param>
		/// <param name="hidden">A flag indicating whether the file should be hidden or not.</param>
		/// <param name="uploadIdentifier">The identifier of the file on the server that was uploaded using UploadFilePart.</param>
		/// <returns>The new file object.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File AddUploadedFile(long folderId, string fileName, string comment, DateTime lastWrite, 
			long[] dependFileIds, string[] dependSources, long[] attachFileIds, string[] attachSources, BOM bom, 
			FileClassification fileClass, bool hidden, Guid uploadIdentifier)
		{
			try
			{
				Connectivity.Document.Objects.BOM dmBom = ( bom == null ) ? null : bom.ToServerBOM();
				// The conversion goes by enum member name. Every SOAP FileClassification name must
				// also exist in the domain enum, or Enum.Parse throws ArgumentException, which the
				// catch encodes.
				Connectivity.Document.Objects.FileClassification fileClassDom 
					= (Connectivity.Document.Objects.FileClassification)Enum.Parse(typeof(Connectivity.Document.Objects.FileClassification),
					fileClass.ToString());
				// The uploaded content is identified only by uploadIdentifier. No bytes travel in
				// this call.
				Connectivity.Document.Objects.File file = m_folderService.AddUploadedFile( folderId, fileName, comment, 
					lastWrite, dependFileIds, dependSources, attachFileIds, attachSources, dmBom, fileClassDom, hidden, uploadIdentifier);
				return new File(file);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to Checkin a file.  This method should be used only from a direct web service call.
		/// </summary>
		/// <param name="fileMasterId">The file id of the file to checkin.</param>
		/// <param name="comment">The comment to use on the new file version.</param>
		/// <param name="keepCheckedOut">Indicates whether to keep this file checked out after checkin is complete.</param>
		/// <param name="lastWrite">The last time this file was modified.</param>
		/// <param name="dependFileIds">The ids of the files this file depends on.  If null is passed, the currently
		/// depending file ids will be used.</param>
		/// <param name="dependSources">The sources of the files this file depends on.  If null is passed, the currently
		/// dependency file sources will be used.</param>
		/// <param name="attachFileIds">The ids of the files this file attaches.  If null is passed, the currently
		/// attaching file ids will be used.</param>
		/// <param name="attachSources">The sources of the files this file attaches.  If null is passed, the currently
		/// attaching file sources will be used.</param>
		/// <param name="bom">A list of objects that contain bom hierarchy information and useful objects used by clients.</param>
		/// <param name="copyBom">A flag indicating whether this is a copy BOM or not.</param>
		/// <param name="newFileName">The new name to use on this file.  If null a new name will not be saved.</param>
		/// <param name="fileContents">The stream to read the contents of the file from.</param>
		/// <param name="fileClassification">The classification of file to check in.</param>
		/// <param name="hidden">A flag indicating whether the file should be hidden or not.</param>
		/// <returns>The new file object.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File CheckinFile( long fileMasterId, string comment, bool keepCheckedOut, DateTime lastWrite,
            long[] dependFileIds, string[] dependSources, long[] attachFileIds, string[] attachSources, BOM bom,
			bool copyBom, string newFileName, FileClassification fileClassification, bool hidden, byte[] fileContents )
		{
			try
			{
                // NOTE: the caller should be validated - but it must be a soap request to have the ability
                // to pass a byte as an argument
                if(RequestSoapContext.Current == null)
                {
                    throw new ApplicationException("Only SOAP requests are permitted.");
                }

                MemoryStream uploadStream = null;
                // When fileContents is null, a null stream is passed on, so the check-in goes
                // ahead with no new content.
                if( fileContents != null )
                {
                    uploadStream = new MemoryStream(fileContents);
                }

                // A null BOM stays null, so the domain service gets no BOM for this check-in.
                Connectivity.Document.Objects.BOM dmBom = ( bom == null ) ? null : bom.ToServerBOM();
				Connectivity.Document.Objects.File file = m_fileService.CheckinFile( fileMasterId, comment, keepCheckedOut,
					lastWrite, dependFileIds, dependSources, attachFileIds, attachSources, dmBom,
					copyBom, newFileName, (Connectivity.Document.Objects.FileClassification)fileClassification, hidden, uploadStream );
                return new File(file);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to Checkin a file.  This method must be used from a direct web service call.
		/// The uploadIdentifier parameter is a pointer to a file on the server that has been uploaded using the UploadFilePart
		/// method and will be uploaded to Document Management File System.
		/// </summary>
		/// <param name="fileMasterId">The file id of the file to checkin.</param>
		/// <param name="comment">The comment to use on the new file version.</param>
		/// <param name="keepCheckedOut">Indicates whether to keep this file checked out after checkin is complete.</param>
		/// <param name="lastWrite">The last time this file was modified.</param>
		/// <param name="dependFileIds">The ids of the files this file depends on.  If null is passed, the currently
		/// depending file ids will be used.</param>
		/// <param name="dependSources">The sources of the files this file depends on.  If null is passed, the currently
		/// dependency file sources will be used.</param>
		/// <param name="attachFileIds">The ids of the files this file attaches.  If null is passed, the currently
		/// attaching file ids will be used.</param>
		/// <param name="attachSources">The sources of the files this file attaches.  If null is passed, the currently
		/// attaching file sources will be used.</param>
		/// <param name="bom">A list of objects that contain bom hierarchy information and useful objects used by clients.</param>
		/// <param name="copyBom">A flag indicating whether this is a copy BOM or not.</param>
		/// <param name="newFileName">The new name to use on this file.  If null a new name will not be saved.</param>
		/// <param name="uploadIdentifier">The identifier of the file on the server that was uploaded using UploadFilePart.</param>
		/// <param name="fileClassification">The classification of file to check in.</param>
		/// <param name="hidden">A flag indicating whether the file should be hidden or not.</param>
		/// <returns>The new file object.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File CheckinUploadedFile( long fileMasterId, string comment, bool keepCheckedOut, DateTime lastWrite,
            long[] dependFileIds, string[] dependSources, long[] attachFileIds, string[] attachSources, BOM bom,
			bool copyBom, string newFileName, Guid uploadIdentifier, FileClassification fileClassification, bool hidden )
		{
			try
			{
				Connectivity.Document.Objects.BOM dmBom = ( bom == null ) ? null : bom.ToServerBOM();
				// As in AddUploadedFile, this relies on the two FileClassification enums sharing
				// member names.
				Connectivity.Document.Objects.FileClassification fileClassDom 
					= (Connectivity.Document.Objects.FileClassification)Enum.Parse(typeof(Connectivity.Document.Objects.FileClassification),
					fileClassification.ToString());
				Connectivity.Document.Objects.File file = m_fileService.CheckinUploadedFile( fileMasterId, comment, keepCheckedOut,
					lastWrite, dependFileIds, dependSources, attachFileIds, attachSources, dmBom,
					copyBom, newFileName, uploadIdentifier, fileClassDom, hidden );
				return new File(file);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
        
        /// <summary>
        /// This method is used to checkout a file.  This method is for direct web service calls.
        /// </summary>
        /// <param name="folderId">The folder to checkin the file to.</param>
        /// <param name="fileMasterId">The file id of the file to checkin.</param>
		/// <param name="machine">The machine to checkout this file to.</param>
		/// <param name="localPath">The local path to check this file out to.</param>
		/// <param name="comment">The comment to checkout this file with.</param>
		/// <param name="downloadFile">Indicates whether to download the file or not at checkout time.</param>
		/// <param name="allowSync">Indicates that if the local workspace version of this file exists
		/// and has not changed since last check-in to DM and a download is specified, the file will try
		/// to be synced.</param>
		/// <param name="fileContents">The resulting file contents.  Null is returned if downloadFile is false.</param>
        /// <returns>The file object returned from checkout.</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public File CheckoutFile( long folderId, long fileMasterId, string machine, string localPath, string comment, bool downloadFile, 
			bool allowSync, out byte[] fileContents )
        {
			// The domain service supplies the stream through ref. It is only read when
			// downloadFile is true.
			Stream localStream = null;
            try
            {
				File retFile = new File(m_fileService.CheckoutFile( folderId, fileMasterId, machine, localPath, comment, downloadFile, 
					allowSync, ref localStream ));

				// fileContents is an out parameter, so both branches must assign it. When no
				// download is asked for, the caller gets null.
				if(downloadFile)
				{
					// convert the stream to a byte array
					fileContents = new byte[localStream.Length];
					int startIndex = 0;
					int byteReadSize = 1024;

					while(startIndex < localStream.Length)
					{
						if(localStream.Length - startIndex < byteReadSize)
						{
							byteReadSize = (int)localStream.Length - startIndex;
						}
						startIndex += localStream.Read(fileContents, startIndex, byteReadSize);
					}
					// The stream is closed by hand here, since it is not held in a using block.
					localStream.Close();
				}
				else
				{
					fileContents = null;
				}

				return retFile;
			}
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
        
		/// <summary>
		/// This method is used to undo checkout of a file.  This method is for direct web service calls.
		/// </summary>
		/// <param name="fileMasterId">The file id of the file to checkin.</param>
		/// <param name="downloadFile">Indicates whether to download the file or not.</param>
		/// <param name="fileContents">The resulting file contents.  Null is returned if downloadFile is
		/// false.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File UndoCheckoutFile( long fileMasterId, bool downloadFile, out byte[] fileContents )
		{
			Stream localStream = null;
			try
			{
				// This follows the same pattern as CheckoutFile: the stream arrives by ref and is
				// only read when downloadFile is true.
				File retFile = new File(m_fileService.UndoCheckoutFile( fileMasterId, downloadFile, ref localStream ));

				if(downloadFile)
				{
					// convert stream to a byte[]
					fileContents = new byte[localStream.Length];
					int startIndex = 0;
					int byteReadSize = 1024;

					while(startIndex < localStream.Length)
					{
						if(localStream.Length - startIndex < byteReadSize)
						{
							byteReadSize = (int)localStream.Length - startIndex;
						}
						startIndex += localStream.Read(fileContents, startIndex, byteReadSize);
					}
					// The stream is closed only after the whole file has been copied into
					// fileContents.
					localStream.Close();
				}
				else
				{
					fileContents = null;
				}
				return retFile;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
        }
        
		/// <summary>
		/// This method is used to delete a file from Document Management without the deletion of other referencing files in other folders.
		/// </summary>
		/// <param name="fileMasterId">The file id of the file to remove.</param>
		/// <param name="folderId">The id of the folder of the file to delete.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void DeleteFileFromFolder(long fileMasterId, long folderId)
        {
            try
            {
                // Only the link in folderId is removed. Copies of the file shared into other
                // folders stay in place.
                m_folderService.DeleteFileFromFolder(fileMasterId, folderId);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to delete an array of files from Document Management without the deletion of other referencing files.
		/// </summary>
		/// <param name="fileMasterIds">The file ids of the files to remove.</param>
		/// <param name="folderId">The id of the folder of the files to delete.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteFilesFromFolder(long[] fileMasterIds, long folderId)
		{
			try
			{
				m_folderService.DeleteFilesFromFolder(fileMasterIds, folderId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to delete a file from Document Management without checking restrictions.
		/// </summary>
		/// <param name="fileMasterId">The file id to remove.</param>
		/// <param name="folderId">The file id to remove.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void DeleteFileFromFolderUnconditional(long fileMasterId, long folderId)
        {
            try
            {
                // This skips the restriction checks that DeleteFileFromFolder applies.
                m_folderService.DeleteFileFromFolderUnconditional(fileMasterId, folderId);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to delete an array of files from Document Management without checking restrictions.
		/// </summary>
		/// <param name="fileMasterIds">The file ids to remove.</param>
		/// <param name="folderId">The folder id of the files to remove.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteFilesFromFolderUnconditional(long[] fileMasterIds, long folderId)
		{
			try
			{
				m_folderService.DeleteFilesFromFolderUnconditional(fileMasterIds, folderId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

        /// <summary>
        /// This method is used to get a list of restrictions on deleting files.
        /// </summary>
        /// <param name="fileMasterId">The file id of file to check the restrictions for.</param>
		/// <param name="folderId">The folder id of the file to check the restrictions for.</param>
        /// <returns>An array of restriction information.</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileDeleteRestriction[] GetFileDeleteRestrictionsByMasterId(long fileMasterId, long folderId)
        {
            try
            {
                ArrayList restrictions = m_fileService.GetFileDeleteRestrictionsByMasterId(fileMasterId, folderId);
                return FileDeleteRestriction.ToArray(restrictions);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a list of restrictions on deleting files.
		/// </summary>
		/// <param name="fileMasterIds">An array of file ids to check the restrictions for.</param>
		/// <param name="folderIds">An array of folder ids to check the restrictions for.</param>
		/// <returns>An array of array of restriction information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileDeleteRestrictionArray[] GetFileDeleteRestrictionsByMasterIds(long[] fileMasterIds, long[] folderIds)
        {
            try
            {
                // fileMasterIds and folderIds are paired by index. There is one restriction array
                // per pair.
                ArrayList restrictions = m_fileService.GetFileDeleteRestrictionsByMasterIds(fileMasterIds, folderIds);
                FileDeleteRestrictionArray[] soapRestrictions;
				FileDeleteRestrictionArray.SetArray(out soapRestrictions, restrictions);
                return soapRestrictions;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to share a file to a specified folder.
		/// </summary>
		/// <param name="fileMasterId">The file to share.</param>
		/// <param name="folderId">The destination folder to share to.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void ShareFile(long fileMasterId, long folderId)
        {
            try
            {
                m_folderService.ShareFile(fileMasterId, folderId);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to move a file from one folder to another folder.
		/// </summary>
		/// <param name="fileMasterId">The file id of the file to move.</param>
		/// <param name="srcFolderId">The id of the folder to move the file from.</param>
		/// <param name="dstFolderId">The id of the folder to move the file to.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void MoveFile(long fileMasterId, long srcFolderId, long dstFolderId)
        {
            try
            {
                m_folderService.MoveFile(fileMasterId, srcFolderId, dstFolderId);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to determine the restrictions on associating files.
		/// This API is used for creation association file.
		/// </summary>
		/// <param name="fileId">The file to create the new associations on.</param>
		/// <param name="dependFileIds">The ids of the files to depend on.</param>
		/// <param name="attachFileIds">The ids of the files to attach.</param>
		/// <returns>An array of FileAssociationRestriction information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileAssociationRestriction[] GetFileAssociationRestrictionsById(long fileId, long[] dependFileIds,
			long[] attachFileIds)
		{
			try
			{
				ArrayList restrictions = m_fileService.GetFileAssociationRestrictionsById(fileId, dependFileIds, attachFileIds);
				return FileAssociationRestriction.ToArray(restrictions);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to determine the restrictions on renaming a file.
		/// </summary>
		/// <param name="fileMasterId">The id of the file version to rename.</param>
		/// <param name="newFileName">The new file name.</param>
		/// <returns>An array of restriction information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileRenameRestriction[] GetFileRenameRestrictionsByMasterId(long fileMasterId, string newFileName)
		{
            try
            {
                // NOTE: the caller should be validated because of a possible File Proxy vulnerability
                // Only soap queries should be allowed to use this interface
                if(RequestSoapContext.Current == null)
                {
                    throw new ApplicationException("Only SOAP requests are permitted.");
                }

                ArrayList restrictions = m_fileService.GetFileRenameRestrictionsByMasterId(fileMasterId, newFileName);
                return FileRenameRestriction.ToArray(restrictions);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
		}

		/// <summary>
		/// This method is used to determine the restrictions on renaming files.
		/// </summary>
		/// <param name="fileMasterIds">The ids of the files to rename.</param>
		/// <param name="newFileNames">The new file names.</param>
		/// <returns>An array of array of restriction information.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileRenameRestrictionArray[] GetFileRenameRestrictionsByMasterIds(long[] fileMasterIds, string[] newFileNames)
		{
            try
            {
                // NOTE: the caller should be validated because of a possible File Proxy vulnerability
                // Only soap queries should be allowed to use this interface
                if(RequestSoapContext.Current == null)
                {
                    throw new ApplicationException("Only SOAP requests are permitted.");
                }

                ArrayList restrictions = m_fileService.GetFileRenameRestrictionsByMasterIds(fileMasterIds, newFileNames);
                FileRenameRestrictionArray[] soapRestrictions;
				FileRenameRestrictionArray.SetArray(out soapRestrictions, restrictions);
                return soapRestrictions;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
		}

		#endregion

		#region Property Services
		#region Find Properties
		/// <summary>
		/// This method tries to find the files in the specified folders that match the specified paramaters.  
		/// </summary>
		/// <param name="folderIds">The id's of the folders to look for the files in.</param>
		/// <param name="recurseFolders">Flag indicating whether to look into the subfolders of the specified folder.</param>
		/// <param name="conditions">A collection of conditions that the files must met in order to be added to the results.
		/// the collection may contain multiple conditions for the same property if one of two operations is applied.  
		/// If AND is specified two different conditions for the same property become part of a sub query.  The return 
		/// will then only contain files that met all the conditions specified.  If OR is specified then two different 
		/// conditions for the same property are not combined to a sub query.  The return will then contain files that 
		/// met at least one of the conditions specified.  
		/// Additionally, the file name is a property and the built in name "File Name" is used to 
		/// reference this property.
		/// </param>
		/// <param name="latestOnly">Flag indicating whether to only look at the latest version of a file.</param>
		/// <param name="includeCheckedOutVersions">Flag indicating whether to include files that are checked out.</param>
		/// <returns>An array of files that match the parameters specified.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File[] FindFilesBySearchConditions(long[] folderIds, bool recurseFolders, 
			SearchCondition[] conditions, bool latestOnly, bool includeCheckedOutVersions)
		{
			try
			{
				// FromArray converts the SOAP conditions, and they are copied into an ArrayList
				// because the domain service takes that type.
				ArrayList conditionarray = new ArrayList(SearchCondition.FromArray(conditions));
				ArrayList dmList = m_propertyService.FindFilesBySearchConditions(folderIds, recurseFolders, conditionarray,
					latestOnly, includeCheckedOutVersions);
				File[] soapArray;
				File.SetArray(out soapArray, dmList);
				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
        #endregion

        #region Bill of materials
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public BOM GetBOMByFileId(long fileId)
		{
			try
			{
				Connectivity.Document.Objects.BOM dmBom = m_fileService.GetBOMByFileId(fileId);
				// A file without a BOM returns null instead of an empty BOM object.
				BOM soapObj = null;
				if(dmBom != null)
				{
					soapObj = new BOM(dmBom);
				}
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

        /// <summary>
        /// Gets BOMs for multiple files by their ids
        /// </summary>
        /// <param name="fileIds">The ids of the files to get the BOMs for</param>
        /// <returns>An array of BOM objects corresponding to the files</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public BOM[] GetBOMByFileIds(long[] fileIds)
        {
            try
            {
                ArrayList dmBoms = m_fileService.GetBOMByFileIds(fileIds);
                BOM[] soapBoms;
                BOM.SetArray(out soapBoms, dmBoms);
                return soapBoms;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
        #endregion

        #region Property Definition methods
        /// <summary>
		/// This method is used to get a list of property definitions defined on the server
        /// based on the passed in searchable property sets and properties. Each of the arrays should have the same length.
        /// If a null is passed in for any of the arrays it will be treated as a wildcard.
		/// </summary>
		/// <param name="propertySetIds">The Id of the property sets of the property definitions to get.</param>
		/// <param name="propIds">The Id of the properties of the property definitions to get.</param>
		/// <param name="types">The data types of the property definitions to get.</param>
		/// <returns>A list of matching property definition objects.</returns>
        [WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
        public PropertyDefinition[] FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes(
            string[] propertySetIds, 
            string[] propIds, 
            string[] types)
        {
            try
            {
                // Each array may be null, which acts as a wildcard. Non-null arrays are expected
                // to have the same length.
                ArrayList dmPropDefs = m_propertyService.FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes(
                    propertySetIds,
                    propIds,
                    types);
                PropertyDefinition[] soapPropDefs;
                PropertyDefinition.SetArray(out soapPropDefs, dmPropDefs);
                return soapPropDefs;
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
		/// <summary>
		/// This method is used to get a list of all of the property definitions defined on the server
		/// that deal with files.  (Document property definitions.)
		/// </summary>
        /// <returns>A list of all of the document property definition objects.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyDefinition[] GetAllPropertyDefinitions()
		{
			try
			{
				ArrayList dmPropDefs = m_propertyService.GetAllPropertyDefinitions();
                PropertyDefinition[] soapPropDefs;
                PropertyDefinition.SetArray(out soapPropDefs, dmPropDefs);
				return soapPropDefs;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a list of all of the property definitions defined on the server
		/// that deal with files.  (Document property definitions.)
		/// </summary>
        /// <returns>A list of all of the document property definition objects.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyDefinition[] GetAllPropertyDefinitionsExtended()
		{
			try
			{
				ArrayList dmPropDefs = m_propertyService.GetAllPropertyDefinitionsExtended();
				PropertyDefinition[] soapPropDefs;
				PropertyDefinition.SetArray(out soapPropDefs, dmPropDefs);
				return soapPropDefs;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to set the display name of a property definition.  The property definition
		/// must already exist in DM.
		/// </summary>
		/// <param name="propertyDefinitionId">The id of the property definition to set the displayname for.</param>
		/// <param name="displayName">The display value to update the property definition with.</param>
		/// <returns>The property definition object with the updated display name.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyDefinition SetPropertyDefinitionDisplayName(long propertyDefinitionId, string displayName)
		{
			try
			{
				Connectivity.Core.Objects.PropertyDefinition dmPropDef = m_propertyService.SetPropertyDefinitionDisplayName(
					propertyDefinitionId, displayName);
				return new PropertyDefinition(dmPropDef);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to set the display name of several property definitions.  The property definitions
		/// must already exist in DM.
		/// </summary>
		/// <param name="propertyDefinitionIds">The ids of the property definitions to set the displaynames for.</param>
		/// <param name="displayNames">The display values to update the property definitions with.</param>
		/// <returns>An array of the property definition objects with the updated display name.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyDefinition[] SetPropertyDefinitionsDisplayNames(long[] propertyDefinitionIds, string[] displayNames)
		{
			try
			{
				ArrayList dmPropDefs = m_propertyService.SetPropertyDefinitionsDisplayNames(
					propertyDefinitionIds, displayNames);
				PropertyDefinition[] soapPropDefs;
				PropertyDefinition.SetArray(out soapPropDefs, dmPropDefs);
				return soapPropDefs;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method takes an a list of document ids and a list of property definition ids of document properties only.
		/// It returns the property values for each of the requested properties for each of the requested documents.
        /// Note there is no way to read building component properties with the given property definition ids.
		/// </summary>
		/// <param name="fileIds">An array of the document ids to get the properties from.</param>
		/// <param name="propertyDefinitionIds">An array of the property defintion ids for the properties to get.</param>
		/// <returns>A list of the properties for each of the files.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyInstance[] GetProperties(long[] fileIds, long[] propertyDefinitionIds)
		{
			try
			{
				ArrayList dmList = m_propertyService.GetProperties(fileIds, propertyDefinitionIds);
				PropertyInstance[] soapArray;
				PropertyInstance.SetArray(out soapArray, dmList);
				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method tries to find the files and folders (links) in the specified folders that match the specified paramaters.  
		/// </summary>
		/// <param name="folderIds">The id's of the folders to look for the files in.</param>
		/// <param name="recurseFolders">Flag indicating whether to look into the subfolders of the specified folder.</param>
		/// <param name="conditions">A collection of conditions that the files must met in order to be added to the results.
		/// the collection may contain multiple conditions for the same property if one of two operations is applied.  
		/// If AND is specified two different conditions for the same property become part of a sub query.  The return 
		/// will then only contain files that met all the conditions specified.  If OR is specified then two different 
		/// conditions for the same property are not combined to a sub query.  The return will then contain files that 
		/// met at least one of the conditions specified.  
		/// Additionally, the file name is a property and the built in name "File Name" is used to 
		/// reference this property.
		/// </param>
		/// <param name="latestOnly">Flag indicating whether to only look at the latest version of a file.</param>
		/// <param name="includeCheckedOutVersions">Flag indicating whether to include files that are checked out.</param>
		/// <returns>A set of arrays of files and folders that match the parameters specified.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileFolder[] FindFileFoldersBySearchConditions(long[] folderIds, bool recurseFolders, 
            SearchCondition[] conditions, bool latestOnly, bool includeCheckedOutVersions)
		{
			try
			{
                ArrayList conditionArray = new ArrayList(SearchCondition.FromArray(conditions));
                ArrayList fileArray;
                ArrayList folderArray;
                // Files and folders come back as two separate lists, and FileFolder.SetArray joins
                // them into one result.
                m_propertyService.FindFileFoldersBySearchConditions(folderIds, recurseFolders, conditionArray, latestOnly,
                    includeCheckedOutVersions, out fileArray, out folderArray);
                FileFolder[] soapArray;
				FileFolder.SetArray(out soapArray, fileArray, folderArray);
				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method gets a list of the property groups defined in DM.
		/// </summary>
		/// <returns>A list of all of the property groups.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyGroup[] GetAllPropertyGroups()
		{
			try
			{
				ArrayList dmArrayList = m_propertyService.GetAllPropertyGroups();
				PropertyGroup[] soapArray;
				PropertyGroup.SetArray(out soapArray, dmArrayList);
				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to add a new property group to DM.
		/// </summary>
		/// <param name="displayName">The display name of the new property group.</param>
		/// <param name="documentColumnName">The column name of the new property.  The column
		/// name is the name that shows up in Vault if the property group was shown in Vault.
		/// The name must already exist as a defined property for files in DM.</param>
		/// <param name="state">The state of the new property group.</param>
		/// <param name="propertyDefIds">The list of property definitions that belong to this group.</param>
		/// <returns>The new property group object.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyGroup AddPropertyGroup(string displayName, string documentColumnName, int state, long[] propertyDefIds)
		{
			try
			{
				Connectivity.Core.Objects.PropertyGroup dmPropertyGroup = m_propertyService.AddPropertyGroup(displayName,
					documentColumnName, state, propertyDefIds);
				return new PropertyGroup(dmPropertyGroup);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to update a property group.
		/// </summary>
		/// <param name="propertyGroup">The property group to update, contains the new information of the 
		/// update group.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void UpdatePropertyGroup(PropertyGroup propertyGroup)
		{
            try
            {
                Connectivity.Core.Objects.PropertyGroup propertyGroupDM = null;
                // A null group is forwarded as null. Otherwise its fields are copied into a new
                // domain object, keeping m_ID so the existing group is the one updated.
                if (propertyGroup != null)
                {
                    propertyGroupDM = new Connectivity.Core.Objects.PropertyGroup(
                        propertyGroup.m_ID,
                        propertyGroup.m_displayName,
                        propertyGroup.m_systemName,
                        propertyGroup.m_active,
                        PropertyDefinition.ToArray(propertyGroup.m_propertyDefinitions));
                }
                m_propertyService.UpdatePropertyGroup(propertyGroupDM);
            }
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

        /// <summary>
        /// This method is used to update the property groups.  Every property group must have an id set.
        /// </summary>
        /// <param name="propertyGroups">The property groups to update, contains the new information of the 
        /// updated groups.</param>
        [WebMethod, SoapHeader("securityHeader", Direction = SoapHeaderDirection.In)]
        public void UpdatePropertyGroups(PropertyGroup[] propertyGroups)
        {
            try
            {
                // Every group in the array must already carry an id, because the update is matched
                // by id.
                Connectivity.Core.Objects.PropertyGroup[] propertyGroupsDM = PropertyGroup.ToArray(propertyGroups);
                m_propertyService.UpdatePropertyGroups(propertyGroupsDM);
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to delete a property group.
		/// </summary>
		/// <param name="propertyGroupId">The of the property group to delete.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeletePropertyGroup(long propertyGroupId)
		{
			try
			{
				m_propertyService.DeletePropertyGroup(propertyGroupId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to delete a set of property groups.
		/// </summary>
		/// <param name="propertyGroupIds">The Ids of the property groups to delete.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeletePropertyGroups(long[] propertyGroupIds)
		{
			try
			{
				m_propertyService.DeletePropertyGroups(propertyGroupIds);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to void a set of Property Definitions.  Voiding prevents the user from setting a
		/// property but still keeps any data which was already set for that property.  If you need to delete the 
		/// property values for a Property Definition, use the PropertyService.DeletePropertyDefinitions 
		/// method instead.
		/// NOTE: Property Definitions may be voided though document association, by setting an ACTIVE 
		/// Property Group as void, or by setting active, out-of-date, or checked out documents as void.
		/// Obsolete or checked in documents are never directly set.
		/// Use ReIndexProperties to force the Document Association changes to propogate.
		/// </summary>
		/// <param name="propertyDefinitions">An array of Property Definition ids.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void VoidPropertyDefinitions(long[] propertyDefinitions)
		{
			try
			{
				// Voiding blocks new values but keeps the stored ones. Document association
				// changes only take effect after ReIndexProperties.
				m_propertyService.VoidPropertyDefinitions(propertyDefinitions);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}


		/// <summary>
		/// This method is used to unvoid a set of Property Definitions.  Unvoiding allows the user to set the 
		/// property values again.
		/// </summary>
		/// <param name="propertyDefinitions">An array of Property Definition ids.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void UnvoidPropertyDefinitions(long[] propertyDefinitions)
		{
			try
			{
				m_propertyService.UnvoidPropertyDefinitions(propertyDefinitions);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method indexes all property items in the file system.  It can take a long time to complete.
		/// </summary>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void ReIndexProperties()
		{
			try
			{
				// The reindex covers all files; the service refuses a null progress callback, so one that
				// reports nowhere is passed. The call can run for a long time inside this request.
				m_propertyService.ReIndexProperties(delegate { });
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
        #endregion

		#region Labels
		/// <summary>
		/// This method is used to get all of the labels defined.
		/// </summary>
		/// <returns>An array of all of the labels.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Label[] GetAllLabels()
		{
			try
			{
				ArrayList dmLabels = m_labelService.GetAllLabels();
				Label[] soapLabels;
				Label.SetArray(out soapLabels, dmLabels);
				return soapLabels;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
		
		/// <summary>
		/// This method is used to get a label object by its string name.
		/// This method is case insensitive and will return the first match.
		/// </summary>
		/// <param name="labelName">The name of a label.</param>
		/// <returns>A label object or null if a label was not found.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Label FindLabelByName(string labelName)
		{
			try
			{
				// Label lookup ignores case and returns the first match.
				Connectivity.Document.Objects.Label dmLabel = m_labelService.FindLabelByName(labelName);
				return new Label(dmLabel);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}


		/// <summary>
		/// This method is used to get a list of label objects based upon a list of label names
		/// NOTE: matched row indexes in the results and labelNames list.
		/// </summary>
		/// <param name="labelNames">The string names of the labels to search for.</param>
		/// <returns>An array of label objects that have null values for label names not found.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public Label[] FindLabelsByNames(string[] labelNames)
        {
            try
            {
                // The result is matched to labelNames by index. Names that are not found give null
                // entries.
                ArrayList dmLabels = m_labelService.FindLabelsByNames(labelNames);
                Label[] soapLabels;
                Label.SetArray(out soapLabels, dmLabels);
                return soapLabels;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to create a new label.
		/// </summary>
		/// <param name="folderId">The folder id to create this folder in.</param>
		/// <param name="labelName">The name of the new label.  This name must not already exist.</param>
		/// <param name="comment">A comment to add with the label.</param>
		/// <returns>The new label object.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Label AddLabel(long folderId, string labelName, string comment)
		{
			try
			{
				Connectivity.Document.Objects.Label dmLabel = m_labelService.AddLabel(folderId, labelName, comment);
				return new Label(dmLabel);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to delete an existing label.  This label must not have any
		/// files applied to it.
		/// </summary>
		/// <param name="labelId">The id of a label to delete.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteLabel(long labelId)
		{
			try
			{
				m_labelService.DeleteLabel(labelId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to update a label's name and comment information.
		/// </summary>
		/// <param name="labelId">The id of a label to update.</param>
		/// <param name="labelName">The label's new name.  This name must not already exist.</param>
		/// <param name="comment">The label's new comment.</param>
		/// <returns>A new instance of the updated label.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public Label UpdateLabel(long labelId, string labelName, string comment)
		{
			try
			{
				Connectivity.Document.Objects.Label label = m_labelService.UpdateLabel(labelId, labelName, comment);
				return new Label(label);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
        #endregion
		#region Searches - Get Files With Labels

		/// <summary>
		/// This API is used get the file folders that the label id has been applied to.
		/// </summary>
		/// <param name="labelId">The label id to look for.</param>
		/// <returns>An array of FileFolder, where file folder is an array of file and folder objects.  If
		/// the folder parameter is null, then the file paramater is a file from the label's file
		/// list.  If the folder parameter is not null then the file parameter has to do with
		/// a label search for folder where the file parameter is at the root of the hierarchy
		/// search.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileFolder[] GetFileFoldersByLabelId(long labelId)
		{
			try
			{
				ArrayList folders;
				ArrayList files;
				// files[i] and folders[i] describe one result. A null folder marks a file taken
				// directly from the label's file list.
				m_fileService.GetFileFoldersByLabelId(labelId, out files, out folders);
				FileFolder[] soapFileFolders;
				FileFolder.SetArray(out soapFileFolders, files, folders);
				return soapFileFolders;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		#endregion

		#region Bulk Move Folder Service
		/// <summary>
		/// This method is used to move a folder hierarchy to a new path.
		/// </summary>
		/// <param name="folderId">The id of the folder to move.</param>
		/// <param name="newParentFolderId">The id of the new location.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void MoveFolder(long folderId, long newParentFolderId)
        {
            try
            {
                m_folderService.MoveFolder(folderId, newParentFolderId);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a set of restrictions on whether or not a folder can be moved.
		/// </summary>
		/// <param name="folderId">The id of the folder to move.</param>
		/// <param name="newParentFolderId">The new parent folder id of the location to move the folder to.</param>
		/// <returns>An array of DocumentRestriction objects that descripts the restrictions encountered when 
		/// moving the folder.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public DocumentRestriction[] GetFolderMoveRestrictions(long folderId, long newParentFolderId)
		{
			try
			{
				// The restrictions are returned rather than thrown, so a client can check them
				// before calling MoveFolder.
				Connectivity.Document.Util.DocumentRestrictions restrictions = 
					m_folderService.GetFolderMoveRestrictions(folderId, newParentFolderId);
				DocumentRestriction[] soapRestrictions;
				DocumentRestriction.SetArray( out soapRestrictions, restrictions);
				return soapRestrictions;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get a set of restrictions on whether or not a folder can be renamed.
		/// </summary>
		/// <param name="folderId">The id of the folder to rename.</param>
		/// <param name="newFolderName">The new name of the folder.</param>
		/// <returns>An array of DocumentRestriction objects that descripts the restrictions encountered when 
		/// renaming the folder.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public DocumentRestriction[] GetFolderRenameRestrictions(long folderId, string newFolderName)
        {
            try
            {
                Connectivity.Document.Util.DocumentRestrictions restrictions = 
                    m_folderService.GetFolderRenameRestrictions(folderId, newFolderName);
                DocumentRestriction[] soapRestrictions;
                DocumentRestriction.SetArray( out soapRestrictions, restrictions);
                return soapRestrictions;
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        #endregion

		#region Document Adminstration

		/// <summary>
		/// This method is used to get whether or not file names are required to be unique
		/// across the Document Management File System.  
		/// </summary>
		/// <returns>True if unique file names are required, false otherwise.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public bool GetUniqueFileNameRequired()
        {
            try
            {
                return m_fileService.GetUniqueFileNameRequired();
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

  
		/// <summary>
		/// This method is used to set a flag that indicates that file names are required to be unique
		/// across the Document Management Site or not.
		/// </summary>
		/// <param name="required">True to indicate to use a unique file name, otherwise false indicates
		/// it is not required to use a unique file name at this repository.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void SetUniqueFileNameRequired(bool required)
        {
            try
            {
                m_fileService.SetUniqueFileNameRequired(required);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get whether or not to enable the DWF attachment to a file when it
		/// is checked in to DM.  The current server version of the DWF must be up-to-date with the version
		/// in DM for this attachment to succeed.
		/// </summary>
		/// <returns>True if the DWF attachment is enabled, false otherwise.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public bool GetEnableDWFAttachment()
        {
            try
            {
                return m_fileService.GetEnableDWFAttachment();
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to set whether or not to enable the DWF attachment to a file when it
		/// is checked in to DM.  The current server version of the DWF must be up-to-date with the version
		/// in DM for this attachment to succeed.
		/// </summary>
		/// <param name="enabled">Flag indicating whether or to enable DWF checkins or not.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void SetEnableDWFAttachment(bool enabled)
        {
            try
            {
                m_fileService.SetEnableDWFAttachment(enabled);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get a location that the server-side app will copy DWF files to.  This
		/// location should be a network share point that the running process has access to.
		/// Null or an empty string is returned if the configuration setting has not been set.
		/// </summary>
		/// <returns>The path set in the configuration setting.  Null or an empty string if it is not set.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public string GetDWFPublishFolderLocation()
        {
            try
            {
                return m_fileService.GetDWFPublishFolderLocation();
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to set a location that the server-side app will copy DWF files to.  This
		/// location should be a network share point that the running process has access to.
		/// Once the path has been set, please restart IIS for the setting to take effect.
		/// </summary>
		/// <param name="location">The new location to copy files to.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void SetDWFPublishFolderLocation(string location)
        {
            try
            {
                // The new location only takes effect after IIS is restarted.
                m_fileService.SetDWFPublishFolderLocation(location);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
        /// This method is used to get whether or not to preserve the Folder Hierarchy when publishing 
        /// the .dwf files to the specified location.
        /// </summary>
        /// <returns>True if the Folder Hierarchy is preserved, false otherwise.</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public bool GetDWFPublishPreserveFolderHierarchy()
        {
            try
            {
                return m_fileService.GetDWFPublishPreserveFolderHierarchy();
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to set whether or not to preserve the Folder Hierarchy when publishing 
		/// the .dwf files to the specified location.  The default setting is false.
		/// Once the value has been set, please restart IIS for the setting to take effect.
		/// </summary>
		/// <param name="preserve">Flag indicating whether to preserve the Folder Hierarchy.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void SetDWFPublishPreserveFolderHierarchy(bool preserve)
        {
            try
            {
                m_fileService.SetDWFPublishPreserveFolderHierarchy(preserve);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get whether or not to enforce the working folder or not.  With the enforcement set to
		/// true (default setting), the user is not allowed to check in files to DM that are located in a working folder
		/// different from the specified (enforced) working folder. If a value of false is set for the enforcement, files
		/// located in different working folders than the specified working folder can be checked in to DM.
		/// </summary>
		/// <returns>True if working folder enforcement is enabled, false otherwise.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public bool GetEnforceWorkingFolder()
        {
            try
            {
                return m_fileService.GetEnforceWorkingFolder();
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to set whether or not to enforce the working folder or not.  With the enforcement set to
		/// true (default setting), the user is not allowed to check in files to DM that are located in a working folder
		/// different from the specified (enforced) working folder. If a value of false is set for the enforcement, files
		/// located in different working folders than the specified working folder can be checked in to DM.
		/// </summary>
		/// <param name="enforce">Flag indicating whether to enforce the working folder or not.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void SetEnforceWorkingFolder(bool enforce)
        {
            try
            {
                m_fileService.SetEnforceWorkingFolder(enforce);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get the required working folder location that the server-side app checks
		/// in user files against.  If the user tries to check in a file not located in the working folder and
		/// the EnforceWorkingFolder flag is set, then checkin will fail with an error.
		/// </summary>
		/// <returns>A path of the required working folder location.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public string GetRequiredWorkingFolderLocation()
        {
            try
            {
                return m_fileService.GetRequiredWorkingFolderLocation();
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to set the required working folder location that the server-side app checks
		/// in user files against.  If the user tries to check in a file not located in the working folder and
		/// the EnforceWorkingFolder flag is set, then checkin will fail with an error.  Setting the path to null
		/// or an empty string indicates that there is no required working folder location and that checkin may
		/// happen from any working folder on the users machine.
		/// Once the value has been set, please restart IIS for the setting to take effect.
		/// </summary>
		/// <param name="location">The new working folder location to enforce.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void SetRequiredWorkingFolderLocation(string location)
        {
            try
            {
                // Null or an empty string removes the working folder requirement. The setting
                // takes effect after an IIS restart.
                m_fileService.SetRequiredWorkingFolderLocation(location);
            }
            catch(Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This method is used to get the associations of a specific file in DM -- just the file path of the files.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// This method only works on the latest versions of the files with the specified file master id.
		/// </summary>
		/// <param name="fileMasterId">The file id to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of associations of latest files with the specified master id.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileAssociation[] GetLatestFileAssociationsByMasterId(long fileMasterId,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmAssociations = m_fileService.GetLatestFileAssociationsByMasterId(fileMasterId, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse, includeHidden);

				FileAssociation[] soapArray;
				FileAssociation.SetArray(out soapArray, dmAssociations);
				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get the associations of a set of files in DM -- just the file path of the files.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// This method only works on the latest versions of the files with the specified file master id.
		/// </summary>
		/// <param name="fileMasterIds">The file ids to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of associations of latest files with the specified master ids.  The index
		/// of the list correlates to the index of the file master ids parameter passed in.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileAssociationArray[] GetLatestFileAssociationsByMasterIds(long[] fileMasterIds,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmAssociations = m_fileService.GetLatestFileAssociationsByMasterIds(fileMasterIds, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse,
					includeHidden);

				// There is one FileAssociationArray per master id, in the order of fileMasterIds.
				// Each element of dmAssociations must be an ArrayList.
				FileAssociationArray[] soapArray = new FileAssociationArray[dmAssociations.Count];

				for(int i = 0; i < dmAssociations.Count; i++ )
				{
					ArrayList innerArray = (ArrayList)dmAssociations[i];
					FileAssociation[] fileAssocArray;
					FileAssociation.SetArray(out fileAssocArray, innerArray);

					soapArray[i] = new FileAssociationArray(fileAssocArray);
				}

				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get the associations file paths within a specific version of files in DM.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// </summary>
		/// <param name="fileId">The file id to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of associated file paths.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FilePath[] GetAssociatedFilePathsById(long fileId,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmFilePaths;
				ArrayList dmCheckedIn;

				m_fileService.GetAssociatedFilePathsById(fileId, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse,
					includeHidden, out dmFilePaths, out dmCheckedIn);

				FilePath[] soapArray;
				FilePath.SetArray(out soapArray, dmFilePaths, dmCheckedIn);

				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get the associations file paths within a set of files in DM.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// </summary>
		/// <param name="fileIds">The file ids to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of list of associated file paths.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FilePathArray[] GetAssociatedFilePathsByIds(long[] fileIds,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmFilePaths;
				ArrayList dmCheckedIn;

				m_fileService.GetAssociatedFilePathsByIds(fileIds, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse,
					includeHidden, out dmFilePaths, out dmCheckedIn);

				// dmFilePaths[i] and dmCheckedIn[i] are parallel lists for the i-th file id.
				FilePathArray[] soapArray = new FilePathArray[dmFilePaths.Count];

				for(int i = 0; i < dmFilePaths.Count; i++)
				{
					FilePath[] innerArray;
					FilePath.SetArray(out innerArray, (ArrayList)dmFilePaths[i], (ArrayList)dmCheckedIn[i]);
					soapArray[i] = new FilePathArray(innerArray);
				}
				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
		
		/// <summary>
		/// This method is used to get the associations of a specific version of files in DM.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// Note that the nth array return corresponds to the nth id parameter passed in.
		/// </summary>
		/// <param name="fileId">The file id to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of associated file paths.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileAssociation[] GetFileAssociationsById(long fileId,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmAssociations = m_fileService.GetFileAssociationsById(fileId, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse,
					includeHidden);

				FileAssociation[] soapArray;
				FileAssociation.SetArray(out soapArray, dmAssociations);

				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get the associations of a set of files in DM.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// </summary>
		/// <param name="fileIds">The file ids to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of arrays of associated file paths.  The arrays correlates to the passed
		/// in fileIds.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileAssociationArray[] GetFileAssociationsByIds(long[] fileIds,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmAssociations = m_fileService.GetFileAssociationsByIds(fileIds, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse,
					includeHidden);

				FileAssociationArray[] soapArray = new FileAssociationArray[dmAssociations.Count];

				for(int i = 0; i < dmAssociations.Count; i++)
				{
					ArrayList innerArray = (ArrayList)dmAssociations[i];
					FileAssociation[] fileAssocArray;
					FileAssociation.SetArray(out fileAssocArray, innerArray);

					soapArray[i] = new FileAssociationArray(fileAssocArray);
				}

				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get the associated file paths of a specific latest version of files in DM.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// </summary>
		/// <param name="fileMasterId">The file id to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of associated file paths.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FilePath[] GetLatestAssociatedFilePathsByMasterId(long fileMasterId,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmFilePaths;
				ArrayList dmCheckedIn;

				m_fileService.GetLatestAssociatedFilePathsByMasterId(fileMasterId, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse,
					includeHidden, out dmFilePaths, out dmCheckedIn);

				FilePath[] soapArray;
				FilePath.SetArray(out soapArray, dmFilePaths, dmCheckedIn);

				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get the associated file paths of a set of latest versions of files in DM.
		/// This can be used to determine a heirarchy or files referred to the source file.
		/// </summary>
		/// <param name="fileMasterIds">The file ids to get associations for.</param>
		/// <param name="relation">The relation of files to get -- dependencies, attachments, or both.</param>
		/// <param name="recurse">Whether to recurse to get the associations of the returned files.</param>
		/// <param name="includeHidden">Whether to include hidden associations or not.</param>
		/// <returns>The list of arrays of associated file paths.  The index of the top array correlates
		/// with the index of the file id parameter passed in.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FilePathArray[] GetLatestAssociatedFilePathsByMasterIds(long[] fileMasterIds,
			AssociationRelationEnum relation, bool recurse, bool includeHidden)
		{
			try
			{
				ArrayList dmFilePaths;
				ArrayList dmCheckedIn;

				m_fileService.GetLatestAssociatedFilePathsByMasterIds(fileMasterIds, (Connectivity.Document.Objects.AssociationRelationEnum)relation, recurse,
					includeHidden, out dmFilePaths, out dmCheckedIn);

				FilePathArray[] soapArray = new FilePathArray[dmFilePaths.Count];

				for(int i = 0; i < dmFilePaths.Count; i++)
				{
					FilePath[] innerArray;
					FilePath.SetArray(out innerArray, (ArrayList)dmFilePaths[i], (ArrayList)dmCheckedIn[i]);
					soapArray[i] = new FilePathArray(innerArray);
				}
				return soapArray;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method checks to see if the BOM associated with the passed in fileId is valid.
		/// </summary>
		/// <param name="fileId">The fileId BOM to validate.</param>
		/// <returns>True if the BOM is valid, and false otherwise.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public bool ValidateBOMByFileId(long fileId)
		{
			try
			{
				return m_fileService.ValidateBOMByFileId(fileId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
		/// <summary>
        /// This method gets the component properties of a file.
        /// </summary>
		/// <param name="fileId">The fileId of the file to get component properties for.</param>
		/// <param name="uniqueId">The uniqueId of the component belonging to the file.</param>
		/// <returns>Return a ComponentPropertyInfo Object</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public ComponentPropertyInfo GetComponentProperties(long fileId, string uniqueId)
		{
			try
			{
				Connectivity.Document.Objects.ComponentPropertyInfo compPropDef = m_propertyService.GetComponentProperties(fileId, uniqueId);
				ComponentPropertyInfo soapObj = null;

				// A file or component without properties returns null.
				if(compPropDef != null)
				{
					soapObj = new ComponentPropertyInfo(compPropDef);
				}
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to add a new custom component property definition.
		/// </summary>
		/// <param name="name">The name of the new custom component property.</param>
		/// <param name="dataType">The data type of the new custom component property.</param>
		/// <returns>Returns the PropertyDefinition object for the custom component added.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public PropertyDefinition AddComponentCustomPropertyDefinition(string name, string dataType)
		{
			try
			{
				Connectivity.Core.Objects.PropertyDefinition compPropDef = 
					m_propertyService.AddComponentCustomPropertyDefinition(name, dataType);
				PropertyDefinition soapObj = null;

				// If the domain service returns no definition, the caller gets null.
				if(compPropDef != null)
				{
					soapObj = new PropertyDefinition(compPropDef);
				}
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to delete an existing component custom property definition. 
		/// Property definition can be deleted only if it is not referenced by any document.
		/// </summary>
		/// <param name="propertyDefId">The Property Definition's Id.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void DeleteComponentCustomPropertyDefinition(long propertyDefId )
		{
			try
			{
				m_propertyService.DeleteComponentCustomPropertyDefinition(propertyDefId);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This API is used to get the list of restrictions in deleting the old versions if specific files 
		/// will be deleted.
		/// </summary>
		/// <param name="fileMasterIds">FileMasterIds of the specified files.</param>
		/// <param name="keepCount">Number of not deleted versions.</param>
		/// <param name="minAge">Defines the period (in days) starting from the Create Time of the version that has been last 
		/// saved. Versions which were created after that period, will not be deleted. To consider all versions minAge should be 0.</param>
		/// <param name="comment">The comment for operation .</param>
		/// <returns>An FileDeleteRestrictionEx array of delete restrictions.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileDeleteRestrictionEx[] GetFileVersionDeleteRestrictionsByMasterIds(
            long[] fileMasterIds, int keepCount, int minAge, string comment)
        {
            try
            {
                // A "version delete" here is the domain service's purge. keepCount versions are
                // kept, and a minAge of 0 makes every version eligible by age.
                ArrayList restrictions = m_fileService.GetFilePurgeRestrictionsByMasterIds(
                    fileMasterIds, keepCount, minAge, comment);
                FileDeleteRestrictionEx[] soapObj = FileDeleteRestrictionEx.ToArray(restrictions);
                return soapObj;
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

		/// <summary>
		/// This API is used to delete the old versions of the specific files.
		/// </summary>
		/// <param name="fileMasterIds">The array of the array of FileMasterIds of the specified files.</param>
		/// <param name="keepCount">Number of not deleted versions.</param>
		/// <param name="minAge">Defines the period (in days) starting from the Create Time of the version that has been last 
		/// saved. Versions which were created after that period, will not be deleted. To consider all versions minAge should be 0.</param>
		/// <param name="comment">The comment for operation .</param>
		/// <returns>An FileDeleteStatus array with delete statuses.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileDeleteStatus[] DeleteFileVersionsByMasterIds(long[] fileMasterIds, int keepCount, int minAge, string comment)
		{
			try
			{
				// The returned list holds delete statuses, one for each processed item, even
				// though the variable is named restrictions.
				ArrayList restrictions = m_fileService.PurgeFilesByMasterIds(fileMasterIds, keepCount, 
					minAge, comment);
				FileDeleteStatus[] soapObj = FileDeleteStatus.ToArray(restrictions);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}
	
		/// <summary>
		/// This API is used to delete the old versions of the specific files.
		/// </summary>
		/// <param name="fileMasterIds">The array of the array of FileMasterIds of the specified files.</param>
		/// <param name="keepCount">Number of not deleted versions.</param>
		/// <param name="minAge">Defines the period (in days) starting from the Create Time of the version that has been last 
		/// saved. Versions which were created after that period, will not be deleted. To consider all versions minAge should be 0.</param>
		/// <param name="comment">The comment for operation .</param>
		/// <returns>An FileDeleteStatus array with delete statuses.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileDeleteStatus[] DeleteFileVersionsByMasterIdsUnconditional(long[] fileMasterIds, int keepCount, int minAge, string comment)
		{
			try
			{
				// This is the same purge without restriction checks.
				ArrayList restrictions = m_fileService.PurgeFilesByMasterIdsUnconditional(fileMasterIds, keepCount, 
					minAge, comment);
				FileDeleteStatus[] soapObj = FileDeleteStatus.ToArray(restrictions);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get whether or not to track file status when file is commited to DM.
		/// </summary>
		/// <returns>True if it is set to track file status, false otherwise.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public bool GetTrackFileStatus()
		{
			try
			{
				return m_fileService.GetTrackFileStatus();
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to set whether or not to track file status when file is commited to DM.
		/// </summary>
		/// <param name="trackStatus">The flag to indicate whether to track file status when file is commited to DM or not.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public void SetTrackFileStatus(bool trackStatus)
		{
			try
			{
				m_fileService.SetTrackFileStatus(trackStatus);
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

        /// <summary>
        /// This method is used to retreive xml representation of the high performance search filter settings.
		/// </summary>
		/// <returns>The xml representation of the high performance search filter.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public string GetFilterConfigXml()
		{
			try
			{
				return m_propertyService.GetFilterConfigXml();
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to delete a set of files from Document Management File System.
		/// </summary>
		/// <param name="fileIds">The file ids of the files to remove.</param>
		/// <returns>An array of file delete statuses.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileDeleteStatus[] DeleteFileVersions(long[] fileIds)
		{
			try
			{
				// These ids are iteration ids, so individual versions are purged rather than whole
				// files.
				ArrayList restrictions = m_fileService.PurgeFilesByIterationIds(fileIds);
				FileDeleteStatus[] soapObj = FileDeleteStatus.ToArray(restrictions);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to delete a set of files from Document Management File System without checking for  the restrictions.
		/// </summary>
		/// <param name="fileIds">The file ids of the files to remove.</param>
		/// <returns>An array of file delete statuses.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileDeleteStatus[] DeleteFileVersionsUnconditional(long[] fileIds)
		{
			try
			{
				ArrayList restrictions = m_fileService.PurgeFilesByIterationIdsUnconditional(fileIds);
				FileDeleteStatus[] soapObj = FileDeleteStatus.ToArray(restrictions);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to set file status for the latest version of document with specified file master id.
		/// </summary>
		/// <param name="fileMasterId">File master id.</param>
		/// <param name="fileStatus">Called to set specified file status.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File SetFileStatusByMasterId( long fileMasterId, FileStatus fileStatus )
		{
			try
			{
				// The status applies to the latest version of the master id only.
				Connectivity.Document.Objects.File file = m_fileService.SetFileStatusByMasterId( fileMasterId, (Connectivity.Document.Objects.FileStatus)fileStatus );
				File soapObj = new File(file);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to set file status for the latest versions of files with specified file master ids.
		/// </summary>
		/// <param name="fileMasterIds">File master ids.</param>
		/// <param name="fileStatus">Called to set specified file status.</param>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public File[] SetFileStatusByMasterIds( long[] fileMasterIds, FileStatus fileStatus )
		{
			try
			{
				ArrayList files = m_fileService.SetFileStatusByMasterIds( fileMasterIds, (Connectivity.Document.Objects.FileStatus)fileStatus );
				File[] soapFiles;
				File.SetArray(out soapFiles, files);
				return soapFiles;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This method is used to get the restrictions on setting file status for latest versions of files with specified file master ids.
		/// </summary>
		/// <param name="fileMasterIds">File master ids.</param>
		/// <param name="fileStatus">Called to set specified file status.</param>
		/// <returns>Array of document restrictions.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public DocumentRestrictionArray[] GetFileStatusSetRestrictionsByMasterIds( long[] fileMasterIds, FileStatus fileStatus )
		{
			try
			{
				ArrayList restrictions = m_fileService.GetSetFileStatusByMasterIdsRestrictions( fileMasterIds, (Connectivity.Document.Objects.FileStatus)fileStatus );
				DocumentRestrictionArray[] soapRestrictions;
				DocumentRestrictionArray.SetArray(out soapRestrictions, restrictions);
				return soapRestrictions;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

		/// <summary>
		/// This API is used to get the list of restrictions in deleting the old versions if specific files will be deleted.
		/// </summary>
		/// <param name="fileIds">FileIds of the specified files.</param>
		/// <returns>An FileDeleteRestrictionEx array with delete statuses.</returns>
		[WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
		public FileDeleteRestrictionEx[] GetFileVersionDeleteRestrictionsByFileIds(long[] fileIds)
		{
			try
			{
				ArrayList restrictions = m_fileService.GetFilePurgeRestrictionsByIterationIds(fileIds);
				FileDeleteRestrictionEx[] soapObj = FileDeleteRestrictionEx.ToArray(restrictions);
				return soapObj;
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

        /// <summary>
        /// This method is used to add a new File Naming Scheme.
        /// </summary>
        /// <param name="scheme">The FileNamingScheme to use the fillable attributes of this instance to fill the added scheme.</param>
        /// <returns>The new file naming scheme with the id set.</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileNamingScheme AddFileNamingScheme(FileNamingScheme scheme)
        {
            try
            {
                // A null scheme is rejected with the invalid-arguments code before any domain
                // object is built.
                if (scheme == null)
                {
                    throw new DocumentException(DocServiceErrCodes.E_ServiceHasInvalidArgs);
                }
                // All fields, including Id, are copied across. The domain service returns the
                // stored scheme with its assigned id.
                Connectivity.Document.Objects.FileNamingScheme newScheme = m_fileService.AddFileNamingScheme(
                    new Connectivity.Document.Objects.FileNamingScheme(
                        scheme.Id,
                        scheme.Name,
                        scheme.Description,
                        scheme.Prefix,
                        scheme.Suffix,
                        scheme.StartNumber,
                        scheme.FieldLength,
                        scheme.IsDefault));
                return new FileNamingScheme(newScheme);
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
        /// This method is used to update the File Naming Scheme.
        /// </summary>
        /// <param name="scheme">The FileNamingScheme to use the attributes of this instance to modify the existing 
        /// File Naming Scheme denoted by the scheme's Id.  This file naming scheme must already exist.</param>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void UpdateFileNamingScheme(FileNamingScheme scheme)
        {
            try
            {
                // As in AddFileNamingScheme, a null scheme is refused. Here the Id picks which
                // existing scheme is overwritten.
                if (scheme == null)
                {
                    throw new DocumentException(DocServiceErrCodes.E_ServiceHasInvalidArgs);
                }
                m_fileService.UpdateFileNamingScheme(
                    new Connectivity.Document.Objects.FileNamingScheme(
                        scheme.Id,
                        scheme.Name,
                        scheme.Description,
                        scheme.Prefix,
                        scheme.Suffix,
                        scheme.StartNumber,
                        scheme.FieldLength,
                        scheme.IsDefault));
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
        /// This method is used to delete the specified File Naming Scheme.
        /// </summary>
        /// <param name="schemeId">The id of the file naming scheme to delete.</param>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void DeleteFileNamingScheme(long schemeId)
        {
            try
            {
                m_fileService.DeleteFileNamingScheme(schemeId);
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
        /// This method sets the specified file naming scheme as the default scheme to be the scheme used.
        /// </summary>
        /// <param name="schemeId">The id of the file naming scheme to set as the working default.</param>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void SetDefaultFileNamingScheme(long schemeId)
        {
            try
            {
                m_fileService.SetDefaultFileNamingScheme(schemeId);
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }

        /// <summary>
        /// This method is used to get all of the currently existing file naming schemes.
        /// </summary>
        /// <returns>An array of FileNamingScheme</returns>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileNamingScheme[] GetAllFileNamingSchemes()
        {
            try
            {
                ArrayList dmschemes = m_fileService.GetFileNamingSchemes();
                return FileNamingScheme.ToArray(dmschemes);
            }
            catch (Exception e)
            {
                throw new ExceptionEncoder(e).ToSoapException(Context);
            }
        }
        
        /// <summary>
        /// This method is used to get a file name that is guaranteed not to exist in the file system or in
        /// storage because it will be reserved for the use of the caller.  The current user must have the 
        /// API_SPECIFIC_FUNCTIONS privilege.
        /// NOTE: this method must be followed either by AddFile or RollbackFileNamingDescription.
        /// </summary>
        /// <param name="fileNamingSchemeId">The file naming scheme to reserve the name from.</param>
        /// <param name="size">The number of names to reserve.</param>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public FileNamingDescription[] ReserveFileNamingDescriptions(long fileNamingSchemeId, int size)
		{
			try
			{
                // Each reserved name must later be used by AddFile or released through
                // RollbackFileNamingDescriptions.
                return FileNamingDescription.ToArray(m_fileService.ReserveFileNamingDescriptions(fileNamingSchemeId, size));
			}
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
		}

        /// <summary>
        /// This method is used to rollback the storage decription's value for a given file naming scheme.
        /// NOTE: this method is normally following a call to ReserveFileNamingDescription when one of the
        /// following has happened: the file couldn't be saved to storage OR the file could be saved in
        /// storage, but the descriptive information could not be saved back to Vault due to a server fault.
        /// </summary>
        /// <param name="descriptions">The array of descriptions to rollback.</param>
        [WebMethod, SoapHeader("securityHeader", Direction=SoapHeaderDirection.In)]
        public void RollbackFileNamingDescriptions(FileNamingDescription[] descriptions)
        {
			try
			{
                // A null or empty array is rejected, so a rollback always names at least one
                // description.
                if (descriptions == null || descriptions.Length == 0)
                {
                    throw new DocumentException(DocServiceErrCodes.E_ServiceHasInvalidArgs);
                }
                // All entries are checked before anything is rolled back. A single null entry
                // rejects the whole call and leaves no partial rollback.
                foreach (FileNamingDescription desc in descriptions)
                {
                    if (desc == null)
                    {
                        throw new DocumentException(DocServiceErrCodes.E_ServiceHasInvalidArgs);
                    }
                }

                m_fileService.RollbackFileNamingDescriptions(FileNamingDescription.FromArray(descriptions));
            }
			catch(Exception e)
			{
				throw new ExceptionEncoder(e).ToSoapException(Context);
			}
        }
        #endregion
		#endregion
		#endregion
	}
}
