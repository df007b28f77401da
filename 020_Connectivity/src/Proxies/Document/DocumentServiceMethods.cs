/*
 * Exposes a document web service as static methods. Each public wrapper builds a new proxy through
 * GetService, wraps it with GetSyncService, calls the web method by its string name through
 * CallMethod, and casts the returned object to the expected proxy type. No state is kept between
 * calls; the only per-call settings are the URL host, timeout and security header, which
 * GetService takes from the caller's security context. File content either travels whole in one
 * call or is split into parts. Uploads whose length plus any BOM allowance exceeds the part size
 * go through UploadFileInParts and then an "Uploaded" web method that takes the returned upload
 * id. Downloads fall back to DownloadFileInParts when the server answers the by-reference call
 * with SOAP error code 1101. Overloads without source arrays build null-filled string arrays sized
 * to the id arrays and forward to the full overloads.
 */
namespace Connectivity.Proxies.Document
{
    using System;
    using System.IO;
    using System.Security.Cryptography.X509Certificates;
    using System.Runtime.InteropServices;
    using System.Web;
    using System.Web.Services; 
    using System.Web.Services.Protocols;
    using Microsoft.Web.Services3;
    using Microsoft.Web.Services3.Design;
    using Microsoft.Web.Services3.Security.Tokens;
    using Microsoft.Web.Services3.Messaging;
    

    /// <summary>
    /// Static facade with no instance state. Besides its static methods, it declares one public
    /// constant and one nested interface, so no call depends on another having run first.
    /// </summary>
    public class DocumentServiceMethods
    {

        /// <summary>
        /// Added to a file's byte length when a BOM is sent along with the content, so the
        /// single-call size test leaves room for the serialized BOM. The value is 5120 and is added
        /// directly to a byte count: a 100-byte file with a BOM is tested as 5220.
        /// </summary>
        public const long BOM_BLOB_OVERHEAD_SIZE_KB = 5 * 1024; //5 MB


        /// <summary>
        /// Gets a configured Web Service.
        /// </summary>
        /// <param name="secCtxt">Security context of the caller.</param>
        /// <returns>The configured service.</returns>
        static public DocumentServiceProxy.DocumentServiceWse GetService(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            // Every call builds a brand-new proxy from the security context and nothing is cached
            // here. Settings changed on one returned proxy never reach another.
            DocumentServiceProxy.DocumentServiceWse service = new DocumentServiceProxy.DocumentServiceWse(secCtxt);
            // Passes the generated default URL and the context's RemoteHost to the adjustment
            // helper and keeps the result, so the target server follows the caller's context
            // rather than the proxy's built-in address.
            service.Url = Connectivity.Proxies.Utils.SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, secCtxt.RemoteHost);
            // The helper receives the proxy's current timeout and returns the value that is then
            // used for every web method call on this proxy.
            service.Timeout = Connectivity.Proxies.Utils.SecurityUtilities.GetWebMethodTimeout(service.Timeout);

            // Added for disabling and enabling X509 Certificate Authentication
            service.SecurityHeaderValue = new DocumentServiceProxy.SecurityHeader();
            // Runs only after a new SecurityHeader instance has been attached, so each proxy's
            // header starts from a fresh object before it is updated.
            service.UpdateSecurityHeaderValue();      

            return service;
        }

        static public Connectivity.Proxies.Utils.SyncWebService GetSyncService(DocumentServiceProxy.DocumentServiceWse wse)
        {
            // Every wrapper below calls this once per invocation. The returned object takes a web
            // method name as a string plus arguments, so a misspelled or renamed method is only
            // discovered when the call runs, not at compile time.
            return new Connectivity.Proxies.Utils.SyncWebService(wse);
        }

        static public void Discover(string host)
        {
            // Uses the parameterless constructor, so no security context, timeout or security
            // header is applied; only the URL host is set from the given host before Discover
            // runs.
            DocumentServiceProxy.DocumentServiceWse service = new DocumentServiceProxy.DocumentServiceWse();
            service.Url = Connectivity.Proxies.Utils.SecurityUtilities.AdjustWebMethodUrlHostName(service.Url, host);
            service.Discover();
        }

        static public DocumentServiceProxy.Folder GetFolderRoot(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // This is the pattern every wrapper follows: new proxy, wrap, call by name, cast. A
            // null result casts to null, while a result of another type throws
            // InvalidCastException at this cast.
            return (DocumentServiceProxy.Folder)GetSyncService(service).CallMethod("GetFolderRoot") ;
        }

        static public DocumentServiceProxy.Folder GetFolderByPath(Connectivity.Proxies.Utils.SecurityContext secCtxt, string path)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The single path string goes as the only argument after the method name; no local
            // validation is done on it.
            return (DocumentServiceProxy.Folder)GetSyncService(service).CallMethod("GetFolderByPath", path);
        }

        static public DocumentServiceProxy.Folder[] GetFoldersByPaths(Connectivity.Proxies.Utils.SecurityContext secCtxt, string[] paths)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // paths is wrapped in a one-element object[] because a bare string[] converts
            // implicitly to object[] and would be taken as the argument list itself, sending each
            // path as a separate argument.
            return (DocumentServiceProxy.Folder[])GetSyncService(service).CallMethod("GetFoldersByPaths", new object[] { paths });
        }

        static public DocumentServiceProxy.Folder[] FindFoldersByPaths(Connectivity.Proxies.Utils.SecurityContext secCtxt, string[] paths)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same argument wrapping as GetFoldersByPaths; only the web method name differs, so
            // any difference in results comes from the server.
            return (DocumentServiceProxy.Folder[])GetSyncService(service).CallMethod("FindFoldersByPaths", new object[] { paths });
        }


        static public DocumentServiceProxy.Folder GetFolderById(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 id)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The id is boxed as an Int64 argument; the result is cast to a single Folder.
            return (DocumentServiceProxy.Folder)GetSyncService(service).CallMethod("GetFolderById", id);
        }
        
        static public DocumentServiceProxy.Folder[] GetFoldersByIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] id)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // An Int64[] cannot convert to object[] because value-type arrays are not covariant,
            // so unlike the string arrays it needs no wrapping and arrives as one argument.
            return (DocumentServiceProxy.Folder[])GetSyncService(service).CallMethod("GetFoldersByIds", id);
        }

        static public DocumentServiceProxy.Folder[] FindFoldersByIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] id)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same argument shape as GetFoldersByIds; only the web method name differs.
            return (DocumentServiceProxy.Folder[])GetSyncService(service).CallMethod("FindFoldersByIds", id);
        }
        
        static public DocumentServiceProxy.Folder[] GetFoldersByParentId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 id, bool recurse)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // recurse is forwarded unchanged; how deep the returned list goes is decided by the
            // server, not here.
            return (DocumentServiceProxy.Folder[])GetSyncService(service).CallMethod("GetFoldersByParentId", id, recurse);
        }
        
        static public DocumentServiceProxy.FolderArray[] GetFoldersByParentIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] id, bool recurse)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The plural form returns FolderArray[] rather than a flat Folder[], so results stay
            // grouped as the server sends them.
            return (DocumentServiceProxy.FolderArray[])GetSyncService(service).CallMethod("GetFoldersByParentIds", id, recurse);
        }

        
        static public DocumentServiceProxy.Folder[] GetFoldersByFileMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 fileMasterId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A single master id is sent; the result is a flat Folder[].
            return (DocumentServiceProxy.Folder[])GetSyncService(service).CallMethod("GetFoldersByFileMasterId", fileMasterId);
        }
        
        static public DocumentServiceProxy.FolderArray[] GetFoldersByFileMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] fileMasterIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same grouping as GetFoldersByParentIds: the id list yields a FolderArray[].
            return (DocumentServiceProxy.FolderArray[])GetSyncService(service).CallMethod("GetFoldersByFileMasterIds", fileMasterIds);
        }

        static public DocumentServiceProxy.Folder AddFolder(Connectivity.Proxies.Utils.SecurityContext secCtxt, string name, Int64 parentId, bool isLibrary)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The created Folder comes back from the server; name, parentId and isLibrary are sent
            // without any local check.
            return (DocumentServiceProxy.Folder)GetSyncService(service).CallMethod("AddFolder", name, parentId, isLibrary);
        }

        static public void DeleteFolderHierarchy(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 folderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Void wrappers discard whatever CallMethod returns, so a failure can only reach the
            // caller as an exception.
            GetSyncService(service).CallMethod("DeleteFolderHierarchy", folderId);
        }

        static public void DeleteFolderHierarchyUnconditional(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 folderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A separate web method from DeleteFolderHierarchy; the same folderId is sent and only
            // the name differs.
            GetSyncService(service).CallMethod("DeleteFolderHierarchyUnconditional", folderId);
        }

        static public DocumentServiceProxy.FolderDelRestric[] GetFolderDeleteRestrictionsById(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 folderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns the restriction records the server reports for this folder; nothing is
            // deleted by this call.
            return (DocumentServiceProxy.FolderDelRestric[])GetSyncService(service).CallMethod("GetFolderDeleteRestrictionsById", folderId);
        }
        
        static public DocumentServiceProxy.FolderDelRestricArray[] GetFolderDeleteRestrictionsByIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] folderIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The plural form returns FolderDelRestricArray[], grouping restrictions as the server
            // returns them.
            return (DocumentServiceProxy.FolderDelRestricArray[])GetSyncService(service).CallMethod("GetFolderDeleteRestrictionsByIds", folderIds);
        }   
        
        static public DocumentServiceProxy.Folder UpdateFolderUNCPath(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 folderId, string uncPath)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The updated Folder is returned by the server; uncPath is sent as given.
            return (DocumentServiceProxy.Folder)GetSyncService(service).CallMethod("UpdateFolderUNCPath", folderId, uncPath);
        }

        static public DocumentServiceProxy.Folder UpdateFolderName(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 folderId, string folderName)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The updated Folder returned by the server carries the new name.
            return (DocumentServiceProxy.Folder)GetSyncService(service).CallMethod("UpdateFolderName", folderId, folderName);
        }

        static public DocumentServiceProxy.File GetFileById(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 fileId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A single id is sent; the result is cast to one File.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("GetFileById", fileId);
        }
        
        static public DocumentServiceProxy.File[] GetFilesByIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] fileIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The Int64[] goes as one argument without wrapping.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("GetFilesByIds", fileIds);
        }

        static public DocumentServiceProxy.File LockFileByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 fileId, bool locked)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The locked flag is forwarded as is, so one web method serves both states; the
            // updated File is returned.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("LockFileByMasterId", fileId, locked);
        }
        
        static public DocumentServiceProxy.File[] LockFilesByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] fileIds, bool locked)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same locked flag for every id in the array.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("LockFilesByMasterIds", fileIds, locked);
        }

        static public DocumentServiceProxy.File SetFileStatusByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 fileId, DocumentServiceProxy.FileStatus fileStatus)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // fileStatus is a proxy enum sent unchanged.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("SetFileStatusByMasterId", fileId, fileStatus);
        }
        
        static public DocumentServiceProxy.File[] SetFileStatusByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] fileIds, DocumentServiceProxy.FileStatus fileStatus)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // One status is applied to every id in the array.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("SetFileStatusByMasterIds", fileIds, fileStatus);
        }

        static public DocumentServiceProxy.FileLockRestric[] GetFileLockRestrictionsByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 fileMasterId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns the server's lock restrictions for one master id.
            return (DocumentServiceProxy.FileLockRestric[])GetSyncService(service).CallMethod("GetFileLockRestrictionsByMasterId", fileMasterId);
        }
        
        static public DocumentServiceProxy.FileLockRestricArray[] GetFileLockRestrictionsByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] fileMasterIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The plural form returns FileLockRestricArray[], grouped as the server returns them.
            return (DocumentServiceProxy.FileLockRestricArray[])GetSyncService(service).CallMethod("GetFileLockRestrictionsByMasterIds", fileMasterIds);
        }

        static public DocumentServiceProxy.File[] FindLatestFilesByPaths(Connectivity.Proxies.Utils.SecurityContext secCtxt, string[] filePaths)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Wrapped in a one-element object[] for the same reason as GetFoldersByPaths.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("FindLatestFilesByPaths", new object[] { filePaths });
        }

        static public DocumentServiceProxy.File[] FindFilesByPathsAndChecksums(Connectivity.Proxies.Utils.SecurityContext secCtxt, string[] paths, int[] checksums)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Two arrays go as two arguments, so the string[] cannot be mistaken for the whole
            // argument list and needs no wrapping.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("FindFilesByPathsAndChecksums", paths, checksums);
        }

        static public DocumentServiceProxy.File[] FindFilesByFoldersNamesAndChecksums(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] folderIds, string[] filenames, int[] checksums)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // With three arguments the string[] stays one argument, so it is passed directly.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("FindFilesByFoldersNamesAndChecksums", 
                                                                                    folderIds, filenames, checksums);
        }

        static public DocumentServiceProxy.FilePath[] FindFilePathsByNameAndChecksum(Connectivity.Proxies.Utils.SecurityContext secCtxt, string fileName, int checksum)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A single name and an int checksum are sent; the result is FilePath[].
            return (DocumentServiceProxy.FilePath[])GetSyncService(service).CallMethod("FindFilePathsByNameAndChecksum", fileName, checksum);
        }

        static public DocumentServiceProxy.File[] GetLatestFilesByFolderId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 folderId, bool includeHidden)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // includeHidden is forwarded unchanged to the server.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("GetLatestFilesByFolderId", folderId, includeHidden);
        }
        static public DocumentServiceProxy.FileArray[] GetLatestFilesByFolderIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] folderIds, bool includeHidden)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns FileArray[] for the folder list, grouped as the server returns them.
            return (DocumentServiceProxy.FileArray[])GetSyncService(service).CallMethod("GetLatestFilesByFolderIds", folderIds, includeHidden);

        }


        static public DocumentServiceProxy.File[] GetFilesByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 masterId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns every File the server lists for one master id.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("GetFilesByMasterId", masterId);
        }

        static public DocumentServiceProxy.FileArray[] GetFilesByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] masterIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The plural form returns FileArray[] rather than a flat array.
            return (DocumentServiceProxy.FileArray[])GetSyncService(service).CallMethod("GetFilesByMasterIds", masterIds);
        }
        
        static public DocumentServiceProxy.File GetFileByVersion(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 masterId, Int32 versionNumber)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // versionNumber is sent as an Int32 next to the Int64 master id.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("GetFileByVersion", masterId, versionNumber);
        }
        
        static public DocumentServiceProxy.File[] GetFilesByVersions(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] masterIds, Int32[] versionNumbers)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Two arrays as two arguments; no wrapping is needed for value-type arrays.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("GetFilesByVersions", masterIds, versionNumbers);
        }

        static public DocumentServiceProxy.File GetLatestFileByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 masterId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns one File for the master id.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("GetLatestFileByMasterId", masterId);
        }
        
        static public DocumentServiceProxy.File[] GetLatestFilesByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64[] masterIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns a flat File[] for the master id list.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("GetLatestFilesByMasterIds", masterIds);
        }

        static public void DownloadFile(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 fileId, string downloadToPath,
                                                string fileName, bool downloadIfRemote)
        {

			// Both checks run before any proxy is built, so bad arguments fail without a network
			// call. Null and empty strings are rejected alike, since a Length is never negative.
			if ( (null == downloadToPath) || (0 >= downloadToPath.Length) )
            {
                // The second format argument is a literal naming the operation in the message
                // text, not a value derived from this call.
                throw new Exception(string.Format(ResourceUtil.GetString("docSvcInvalidDirError"), "DocumentGetSyncService(service).DownloadFileVersion()"));
            }

            if ((null == fileName) || (0 >= fileName.Length))
            {
                throw new Exception(string.Format(ResourceUtil.GetString("docSvcInvalidFileNameError"), "DocumentGetSyncService(service).DownloadFileVersion()"));
            }

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            try
            {
                byte[] fileBytes = null;
                // Pre-sized to one slot so the ref argument already has the shape read back below;
                // CallMethod may replace it with the server's result.
                object resBytes = new Object[1];         

                // The by-reference overload takes its arguments as an object[], and the file
                // content comes back through resBytes rather than as the return value.
                GetSyncService(service).CallMethod("DownloadFile", new object[] { fileId, downloadIfRemote }, ref resBytes);

                // Guards against a null or empty result. If the slot is missing, fileBytes stays
                // null and that null is what SaveFileToDisk receives.
                if ((null != resBytes) && (1 <= ((object[])resBytes).Length))
                {
                    // The first slot is cast to byte[]; content of any other type throws
                    // InvalidCastException here.
                    fileBytes = (byte[])((object[])resBytes)[0];
                }

                // Writes under downloadToPath with the caller's fileName; the server's own name
                // for the file is not used.
                Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, downloadToPath, fileName);
            }
            catch (SoapException e)
            {
                // See if we got back an invalid web method "call by reference" error due to parameter absence.
                // This most likely is the result of a backwards client/server where the server is not of the right version.
                // If so, retry the call using the byte oriented calls.
                if (Connectivity.Proxies.Utils.SoapExceptionParser.GetErrorCode(e) == "1101")
                {
                    // Fallback: fetches the same file in byte ranges with the same destination,
                    // file name and downloadIfRemote flag, building its own proxy.
                    DownloadFileInParts(secCtxt, fileId, downloadToPath, fileName, downloadIfRemote);
                }
                else
                {
                    // A bare throw keeps the original stack trace for every other SOAP error.
                    // Exceptions other than SoapException are not caught at all.
                    throw;
                }
            }
        }

        static public void DownloadFilePart(Connectivity.Proxies.Utils.SecurityContext secCtxt, Int64 fileId, Int64 firstByte, Int64 lastByte, string downloadToPath,
                                           string fileName, bool downloadIfRemote)
        {

			// Same argument checks as DownloadFile, made before any proxy is created.
			if ((null == downloadToPath) || (0 >= downloadToPath.Length))
            {
                throw new Exception(string.Format(ResourceUtil.GetString("docSvcInvalidDirError"), "DocumentService.DownloadFilePart()"));
            }

            if ((null == fileName) || (0 >= fileName.Length))
            {
                throw new Exception(string.Format(ResourceUtil.GetString("docSvcInvalidFileNameError"), "DocumentService.DownloadFilePart()"));
            }

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // firstByte and lastByte are passed through unchanged; DownloadFileInParts uses
            // lastByte as inclusive, for example 0 and 1023 for a 1024-byte part.
            byte[] fileBytes = (byte[])GetSyncService(service).CallMethod("DownloadFilePart", fileId, firstByte, lastByte, downloadIfRemote);

            // Saves just this range as a complete file named fileName; nothing here merges it with
            // other ranges.
            Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, downloadToPath, fileName);
        }


        static public Guid UploadFilePart(Connectivity.Proxies.Utils.SecurityContext secCtxt, Guid uploadIdentifier, string partName)
        {
            // Existence is checked before the proxy is created, so a missing file throws without
            // contacting the server.
            if (!File.Exists(partName))
            {
                throw new Exception(string.Format(ResourceUtil.GetString("docSvcFileDoesNotExistError"), "DocumentService.UploadFilePart()", partName));
            }

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Reads the entire part file into one array, which is sent in a single call.
            byte[] fileBytes = Connectivity.Proxies.Utils.SecurityUtilities.GetFileStream(partName);

            // Returns the server's upload id. Passing it back as uploadIdentifier on the next call
            // joins parts together, as UploadFileInParts does starting from Guid.Empty. The
            // unboxing cast throws if the result is null.
            return (Guid)GetSyncService(service).CallMethod("UploadFilePart", uploadIdentifier, fileBytes);
        }


        static public DocumentServiceProxy.File AddFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, string filename,
                                                          string comment, long[] dependFileIds, string[] dependSources,
                                                          long[] attachFileIds, string[] attachSources,
                                                          DocumentServiceProxy.BOM bom, DocumentServiceProxy.FileClassification fileClass, bool hidden)
        {
            // Retrieve last write time of the file so that we can store it with the file version.
            if (!File.Exists(filename))
            {
                // The file must exist locally because both its write time and its content are read
                // below.
                throw new Exception(string.Format(ResourceUtil.GetString("docSvcFileDoesNotExistError"), "DocumentGetSyncService(service).AddFile()", filename));
            }

            // Converted to UTC before sending, so the stored time does not depend on the client's
            // time zone.
            DateTime lastWrite = File.GetLastWriteTime(filename).ToUniversalTime();

            DocumentServiceProxy.File res = null;

            // Created before the file is opened and used only on the single-call path; the parts
            // path builds its own proxies inside UploadFileInParts and AddUploadedFile.
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // FileShare.ReadWrite lets other processes keep the file open for writing while it is
            // read here. The using block closes the stream after either upload path.
            using (System.IO.FileStream fileStream = File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                // Need to calculate upload as additional bytes to be careful wth max size and overhead of the web service call.
                long bomOverhead = 0;
                if (bom != null)
                {
                    // Without a BOM, the file length is compared on its own.
                    bomOverhead = BOM_BLOB_OVERHEAD_SIZE_KB;
                }

                // Worked example: with a BOM, a file 5000 bytes under PartSizeInBytes ends up 120
                // bytes over once the 5120 allowance is added, so it takes the parts path. A total
                // exactly equal to the part size still goes in one call.
                if ((fileStream.Length + bomOverhead) <= Connectivity.Proxies.Utils.ResourcePartsUtils.PartSizeInBytes)
                { 
                    // Reads the whole stream into one array, using the stream's length at this
                    // moment.
                    byte[] fileBytes = Connectivity.Proxies.Utils.ResourcePartsUtils.GetFileBytes(fileStream, fileStream.Length);

                    // The filename string is sent exactly as the caller passed it, including any
                    // directory part. lastWrite is placed after comment to follow the web method's
                    // argument order.
                    res = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("AddFile", 
                                                                                         folderId, filename, comment, lastWrite, dependFileIds, dependSources, attachFileIds, attachSources, bom, fileClass, hidden, fileBytes);
                }
                else
                {
                    // It is likely we will not be able to send this file as a simple call, so break up the stream into parts and upload.
                    Guid uploadId = Guid.Empty;

                    // The stream is still at its start here because nothing on this branch has
                    // read from it, so the parts loop sends the file from its first byte.
                    uploadId = UploadFileInParts(secCtxt, fileStream);
                    // Completes the add by naming the upload id instead of sending bytes; the same
                    // metadata and UTC write time are passed along.
                    res = AddUploadedFile(secCtxt, folderId, filename, lastWrite, comment, dependFileIds, dependSources,
                                     attachFileIds, attachSources, bom, fileClass, hidden, uploadId);
                }
            }

            return res;
        }

        //Add File Overload without sources

        static public DocumentServiceProxy.File AddFile( Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, string filename,
                                                         string comment, long[] dependFileIds, long[] attachFileIds,
                                                         DocumentServiceProxy.BOM bom, DocumentServiceProxy.FileClassification fileClass, bool hidden)
        {
            // A null id array yields an empty sources array rather than null.
            int dependSrcCount = dependFileIds != null ? dependFileIds.Length : 0;
            int attachSrcCount = attachFileIds != null ? attachFileIds.Length : 0;
            // The arrays are created with null elements, one per id. For example, three
            // dependFileIds give a string[3] of nulls, so the sources match the ids in length.
            string[] dependSrcs = new string[dependSrcCount];
            string[] attachSrcs = new string[attachSrcCount];
            // Forwards to the full overload, which does the existence check and the size-based
            // choice of path.
            return AddFile(secCtxt, folderId, filename, comment, dependFileIds, dependSrcs, attachFileIds, attachSrcs, bom, fileClass, hidden);
        }


        static public DocumentServiceProxy.File AddUploadedFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, string filename,
                                                                  DateTime lastWrite, string comment,
                                                                  long[] dependFileIds, string[] dependSources,
                                                                  long[] attachFileIds, string[] attachSources,
                                                                  DocumentServiceProxy.BOM bom,
                                                                  DocumentServiceProxy.FileClassification fileClass, bool hidden, Guid uploadIdentifier)
        {
            // No local file is touched: the content is already on the server under
            // uploadIdentifier.
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Arguments are sent in the web method's order, folderId, filename, comment,
            // lastWrite, which differs from this method's parameter order; the two orders must
            // stay matched when either changes.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("AddUploadedFile", folderId, filename, comment, lastWrite, dependFileIds, dependSources, attachFileIds, attachSources, bom, fileClass, hidden, uploadIdentifier);
        }

        //Add uploaded file overload without sources.
        static public DocumentServiceProxy.File AddUploadedFile( Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, string filename,
                                                                 DateTime lastWrite, string comment,
                                                                 long[] dependFileIds, long[] attachFileIds,
                                                                 DocumentServiceProxy.BOM bom,
                                                                 DocumentServiceProxy.FileClassification fileClass, bool hidden, Guid uploadIdentifier)
        {
            int dependSrcCount = dependFileIds != null ? dependFileIds.Length : 0;
            int attachSrcCount = attachFileIds != null ? attachFileIds.Length : 0;
            string[] dependSrcs = new string[dependSrcCount];
            string[] attachSrcs = new string[attachSrcCount];
            // Same null-filled sources construction as the AddFile overload, then forwards to the
            // full AddUploadedFile.
            return AddUploadedFile(secCtxt, folderId, filename, lastWrite, comment, dependFileIds, dependSrcs, attachFileIds, attachSrcs, bom, fileClass, hidden, uploadIdentifier);
        }


        static public DocumentServiceProxy.File CheckinFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId,
                                                              string comment, bool keepCheckedOut, string fullPathFileName,
                                                              long[] dependFileIds, string[] dependSources,
                                                              long[] attachFileIds, string[] attachSources,
                                                              DocumentServiceProxy.BOM bomData, bool copyBom, string newFileName, 
                                                              DocumentServiceProxy.FileClassification fileClassification, bool hidden )
        {
            // If a filename is passed-in, check that it exists.
            bool useFileName = ((null != fullPathFileName) && (0 < fullPathFileName.Length));

            // Only a non-empty path is checked. A null or empty one skips the check and selects
            // the metadata-only call further down.
            if (useFileName)
            {
                if (!File.Exists(fullPathFileName))
                {
                    throw new Exception("DocumentGetSyncService(service).CheckinFileVersion() - File does not exist: " + fullPathFileName);
                }
            }

            // Guard against a null or empty filename.
            // Try to get the last modified time of the file to post to the web method.
            DateTime lastModified = System.DateTime.Now;
            DocumentServiceProxy.File res = null;

            // The same proxy serves both the single-call content path and the metadata-only path.
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            if (useFileName)
            {
                // Replaces the default with the file's last write time in UTC. The metadata-only
                // path keeps DateTime.Now, which is local time.
                lastModified = File.GetLastWriteTime(fullPathFileName).ToUniversalTime();

                long bomOverhead = 0;
                if (bomData != null)
                {
                    // Same allowance as in AddFile: 5120 is added to the length whenever bomData
                    // is present.
                    bomOverhead = BOM_BLOB_OVERHEAD_SIZE_KB;
                }

                // Opened with FileShare.ReadWrite so a file that another writer still holds open
                // can be read.
                using (System.IO.FileStream fileStream = File.Open(fullPathFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    // Same threshold rule as AddFile; copyBom and newFileName are forwarded on
                    // both branches.
                    if ((fileStream.Length + bomOverhead) <= Connectivity.Proxies.Utils.ResourcePartsUtils.PartSizeInBytes)
                    { 
                        // Loads the whole file; fileBytes becomes the last argument of the
                        // CheckinFile web method.
                        byte[] fileBytes = Connectivity.Proxies.Utils.ResourcePartsUtils.GetFileBytes(fileStream, fileStream.Length);

                        res = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckinFile", 
                                                                                            fileMasterId, comment, keepCheckedOut, lastModified, dependFileIds, dependSources, attachFileIds, attachSources, 
                                                                                            bomData, copyBom, newFileName, fileClassification, hidden, fileBytes);
                    }
                    else
                    { 
                        // Upload the file in parts so we don't bump into any max Web Method call sizes.
                        Guid uploadId = UploadFileInParts(secCtxt, fileStream);
                        // Passes the upload id from the parts loop with the same metadata;
                        // lastModified here is the file's UTC write time.
                        res = CheckinUploadedFile(secCtxt, fileMasterId, comment, keepCheckedOut, lastModified, dependFileIds, dependSources,
                                                  attachFileIds, attachSources, bomData, copyBom, newFileName, uploadId, fileClassification, hidden);
                    }
                }
            }
            else
            {
                // No filename passed, so just update the metadata.
                res = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckinFile",
                                                                                     fileMasterId, comment, keepCheckedOut, lastModified,
                                                                                     dependFileIds, dependSources, attachFileIds, attachSources,
                                                                                     bomData, copyBom, newFileName, fileClassification, hidden, null);
            }

            return res;
        }

        //Checkin File overload without sources

        static public DocumentServiceProxy.File CheckinFile (Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId,
                                                             string comment, bool keepCheckedOut, string fullPathFileName,
                                                             long[] dependFileIds, string[] dependSources,
                                                             long[] attachFileIds, string[] attachSources,
                                                             DocumentServiceProxy.BOM bomData, string newFileName,
                                                             DocumentServiceProxy.FileClassification fileClassification, bool hidden)
        {
            // Supplies copyBom as false; every other argument is passed through unchanged.
            return CheckinFile(secCtxt,
                fileMasterId, comment, keepCheckedOut, fullPathFileName,
                dependFileIds, dependSources,
                attachFileIds, attachSources,
                bomData, false, newFileName, fileClassification, hidden);
        }

        static public DocumentServiceProxy.File CheckinFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId,
                                                              string comment, bool keepCheckedOut, string fullPathFileName,
                                                              long[] dependFileIds,
                                                              long[] attachFileIds,
                                                              DocumentServiceProxy.BOM bomData, string newFileName,
                                                              DocumentServiceProxy.FileClassification fileClassification, bool hidden)
        {
            // Null id arrays give empty sources; otherwise each sources array is null-filled to
            // match the length of its id array.
            int dependSrcCount = dependFileIds != null ? dependFileIds.Length : 0;
            int attachSrcCount = attachFileIds != null ? attachFileIds.Length : 0;
            string[] dependSrcs = new string[dependSrcCount];
            string[] attachSrcs = new string[attachSrcCount];

            // Calls the overload without copyBom, which in turn sets it to false.
            return CheckinFile(secCtxt, fileMasterId, comment, keepCheckedOut, fullPathFileName, dependFileIds, dependSrcs, attachFileIds, attachSrcs, bomData, newFileName, fileClassification, hidden);
        }


        static public DocumentServiceProxy.File CheckinUploadedFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId,
                                                                      string comment, bool keepCheckedOut, DateTime lastWrite,
                                                                      long[] dependFileIds, string[] dependSources,
                                                                      long[] attachFileIds, string[] attachSources,
                                                                      DocumentServiceProxy.BOM bomData, bool copyBom, string fileName,
                                                                      Guid uploadIdentifier, DocumentServiceProxy.FileClassification fileClass, bool hidden )
        {
            // No local file is read; the content was uploaded earlier and is identified by
            // uploadIdentifier.
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Unlike AddUploadedFile, the argument order here follows this method's parameter
            // order, with uploadIdentifier placed before fileClass and hidden.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckinUploadedFile",
                                                                                  fileMasterId,
                                                                                  comment, keepCheckedOut, lastWrite,
                                                                                  dependFileIds, dependSources,
                                                                                  attachFileIds, attachSources,
                                                                                  bomData, copyBom, fileName, uploadIdentifier, fileClass, hidden);
        }

        // Checkin uploaded file overload without sources

        static public DocumentServiceProxy.File CheckinUploadedFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId,
                                                                      string comment, bool keepCheckedOut, DateTime lastWrite,
                                                                      long[] dependFileIds, string[] dependSources,
                                                                      long[] attachFileIds, string[] attachSources,
                                                                      DocumentServiceProxy.BOM bomData, string fileName,
                                                                      Guid uploadIdentifier, DocumentServiceProxy.FileClassification fileClass, bool hidden )
        {
            // copyBom is fixed to false; all other values are passed through.
            return CheckinUploadedFile(secCtxt,
                fileMasterId,
                comment, keepCheckedOut, lastWrite,
                dependFileIds, dependSources,
                attachFileIds, attachSources,
                bomData, false, fileName, uploadIdentifier, fileClass, hidden);
        }

        static public DocumentServiceProxy.File CheckinUploadedFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId,
                                                                      string comment, bool keepCheckedOut, DateTime lastWrite,
                                                                      long[] dependFileIds,
                                                                      long[] attachFileIds,
                                                                      DocumentServiceProxy.BOM bomData, string fileName,
                                                                      Guid uploadIdentifier, DocumentServiceProxy.FileClassification fileClass, bool hidden )
        {
            // Same null-filled sources construction; the call forwards through the overload that
            // fixes copyBom to false.
            int dependSrcCount = dependFileIds != null ? dependFileIds.Length : 0;
            int attachSrcCount = attachFileIds != null ? attachFileIds.Length : 0;
            string[] dependSrcs = new string[dependSrcCount];
            string[] attachSrcs = new string[attachSrcCount];

            return CheckinUploadedFile(secCtxt, fileMasterId, comment, keepCheckedOut, lastWrite, dependFileIds, dependSrcs, 
                                       attachFileIds, attachSrcs, bomData, fileName, uploadIdentifier, fileClass, hidden);
        }

        static public DocumentServiceProxy.FileRenameRestric[] GetFileRenameRestrictionsByMasterId (Connectivity.Proxies.Utils.SecurityContext secCtxt,
                                                                                                     long fileId, string newFileName )
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // fileId and newFileName are sent as given; the result lists the restrictions the
            // server reports.
            return (DocumentServiceProxy.FileRenameRestric[])GetSyncService(service).CallMethod("GetFileRenameRestrictionsByMasterId", fileId, newFileName);
        }

        static public DocumentServiceProxy.FileRenameRestricArray[] GetFileRenameRestrictionsByMasterIds ( Connectivity.Proxies.Utils.SecurityContext secCtxt,
                                                                                                           long[] fileIds, string[] newFileNames )
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The two arrays go as separate arguments, so neither needs object[] wrapping.
            return (DocumentServiceProxy.FileRenameRestricArray[])GetSyncService(service).CallMethod("GetFileRenameRestrictionsByMasterIds", fileIds, newFileNames);
        }


        static public DocumentServiceProxy.File CheckoutFile(Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, long fileMasterId, string machine, string localPath,
                                                                     string comment, bool downloadFile, bool downloadIfRemote)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            DocumentServiceProxy.File file = null;
            byte[] fileBytes = null;
            // A one-slot array, so the by-reference result can carry content back alongside the
            // returned File.
            object resBytes = new Object[1];


            try
            {
                // The seven checkout arguments go in the object[]; file metadata is the return
                // value and any content arrives in resBytes.
                file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckoutFile",
                    new object[] { folderId, fileMasterId, machine, localPath, comment, downloadFile, downloadIfRemote }, ref resBytes);

                // fileBytes stays null if resBytes is null or empty.
                if ((null != resBytes) && (1 <= ((object[])resBytes).Length))
                {
                    fileBytes = (byte[])((object[])resBytes)[0];
                }

                if (downloadFile)
                {
                    // Saved under localPath with the server's file name. If no content slot came
                    // back, null is what SaveFileToDisk receives.
                    Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, localPath, file.Name);
                }
            }
            catch (SoapException e)
            {
                // See if we got back an invalid web method "call by reference" error due to parameter absence.
                // This most likely is the result of a backwards client/server where the server is not of the right version.
                // If so, retry the call without the by reference parameter and use the byte oriented call instead.
                if (Connectivity.Proxies.Utils.SoapExceptionParser.GetErrorCode(e) == "1101")
                {
                    downloadFile = false; // done only to ensure attempt at a byte retrieval.
                    // A fresh one-slot array for the retry, so nothing left over from the failed
                    // call is read.
                    resBytes = new Object[1];

                    // Repeats the checkout with downloadFile now false, so the server is not asked
                    // to return content in this call.
                    file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckoutFile",
                        new object[] { folderId, fileMasterId, machine, localPath, comment, downloadFile, downloadIfRemote }, ref resBytes);

                    // Fetches the content by the returned file.Id into localPath. This runs on
                    // every 1101 retry, whatever downloadFile the caller passed, because that flag
                    // was overwritten above.
                    DownloadFileInParts(secCtxt, file.Id, localPath, file.Name, downloadIfRemote);
                }
                else
                {
                    throw e;
                }
            }

            // On success this is the File from whichever checkout call ran last; it is null only
            // if the server returned null.
            return file;
        }

        static public DocumentServiceProxy.File CheckoutFile(Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, long fileMasterId, string machine, string localPath, string comment)
        {
            // Each call builds its own proxy, so this overload shares nothing with the downloading
            // overloads.
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            object resBytes = new Object[1];

            // Never downloads: downloadFile and downloadIfRemote are sent as false and resBytes is
            // ignored, so this overload needs no 1101 fallback.
            return (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckoutFile",
                new object[] { folderId, fileMasterId, machine, localPath, comment, false, false }, ref resBytes);
        }


        static public DocumentServiceProxy.File CheckoutFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, long fileMasterId,
                                                       string machine, string localPath,
                                                       string comment, string downloadToPath, bool downloadIfRemote )
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            DocumentServiceProxy.File file = null;

            // Whether to download is implied by a non-empty downloadToPath rather than passed as a
            // flag.
            bool downloadFile = (null != downloadToPath) && (0 < downloadToPath.Length);

            byte[] fileBytes = null;
            object resBytes = new Object[1];


            try
            {
                // localPath is sent to the server as part of the checkout, while the content is
                // written to downloadToPath.
                file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckoutFile",
                    new object[] { folderId, fileMasterId, machine, localPath, comment, downloadFile, downloadIfRemote }, ref resBytes);

                if ((null != resBytes) && (1 <= ((object[])resBytes).Length))
                {
                    fileBytes = (byte[])((object[])resBytes)[0];
                }

                if (downloadFile)
                {
                    // Written to downloadToPath, not localPath, under the server's file name.
                    Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, downloadToPath, file.Name);
                }
            }
            catch (SoapException e)
            {
                // See if we got back an invalid web method "call by reference" error due to parameter absence.
                // This most likely is the result of a backwards client/server where the server is not of the right version.
                // If so, retry the call without the by reference parameter and use the byte oriented call instead.
                if (Connectivity.Proxies.Utils.SoapExceptionParser.GetErrorCode(e) == "1101")
                {
                    downloadFile = false; // done only to ensure attempt at a byte retrieval.
                    resBytes = new Object[1];

                    // The retry also sends false for downloadIfRemote, while the caller's original
                    // value is still used for the parts download below.
                    file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckoutFile",
                        new object[] { folderId, fileMasterId, machine, localPath, comment, downloadFile, false }, ref resBytes);

                    // Runs on every 1101 retry, even when downloadToPath was empty and no download
                    // was requested.
                    DownloadFileInParts(secCtxt, file.Id, downloadToPath, file.Name, downloadIfRemote);
                }
                else
                {
                    throw e;
                }
            }

            return file;
        }

        static public DocumentServiceProxy.File CheckoutFile ( Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, long fileMasterId,
                                                       string machine, string localPath,
                                                       string comment, string downloadToPath, string downloadFileName, bool downloadIfRemote )
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            DocumentServiceProxy.File file = null;

            // Starts as the caller's name and falls back to the server's file name once the File
            // is known.
            string downloadFileAs = downloadFileName;

            // Download is implied by a non-empty downloadToPath, as in the overload above.
            bool downloadFile = (null != downloadToPath) && (0 < downloadToPath.Length);

            byte[] fileBytes = null;
            object resBytes = new Object[1];


            try
            {
                // The checkout arguments are the same as in the overload without a download name;
                // only the local name used on save differs.
                file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckoutFile",
                    new object[] { folderId, fileMasterId, machine, localPath, comment, downloadFile, downloadIfRemote }, ref resBytes);

                if ((null != resBytes) && (1 <= ((object[])resBytes).Length))
                {
                    fileBytes = (byte[])((object[])resBytes)[0];
                }

                // Resolved only after the checkout because the fallback name comes from the
                // returned File; a null or empty downloadFileName means the file is saved under
                // the server's name.
                if ((null == downloadFileAs) || (0 == downloadFileAs.Length))
                {
                    downloadFileAs = file.Name;
                }

                if (downloadFile)
                {
                    // For example, a downloadFileName of a.txt saves the content as a.txt inside
                    // downloadToPath, and an empty one saves it under file.Name.
                    Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, downloadToPath, downloadFileAs);
                }
            }
            catch (SoapException e)
            {
                // See if we got back an invalid web method "call by reference" error due to parameter absence.
                // This most likely is the result of a backwards client/server where the server is not of the right version.
                // If so, retry the call without the by reference parameter and use the byte oriented call instead.
                if (Connectivity.Proxies.Utils.SoapExceptionParser.GetErrorCode(e) == "1101")
                {
                    downloadFile = false; // done only to ensure attempt at a byte retrieval.
                    resBytes = new Object[1];

                    // Same retry shape as the other overloads: downloadFile and downloadIfRemote
                    // are both sent as false.
                    file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("CheckoutFile",
                        new object[] { folderId, fileMasterId, machine, localPath, comment, downloadFile, false }, ref resBytes);

                    // The fallback is repeated here because the first call threw before it was
                    // reached.
                    if ((null == downloadFileAs) || (0 == downloadFileAs.Length))
                    {
                        downloadFileAs = file.Name;
                    }

                    // Uses the resolved name, so the parts download honours the caller's name just
                    // as the single-call path does.
                    DownloadFileInParts(secCtxt, file.Id, downloadToPath, downloadFileAs, downloadIfRemote);
                }
                else
                {
                    throw e;
                }
            }

            return file;
        }

        static public DocumentServiceProxy.File UndoCheckoutFile(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId, string downloadToPath)
        {
            DocumentServiceProxy.File file = null;

            // Whether the content is restored locally depends only on downloadToPath being
            // non-empty.
            bool downloadFile = (null != downloadToPath) && (0 < downloadToPath.Length);

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            byte[] fileBytes = null;
            object resBytes = new Object[1];

            try
            {
                // Only the master id and the download flag are sent; content comes back through
                // resBytes.
                file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("UndoCheckoutFile",
                    new object[] { fileMasterId, downloadFile }, ref resBytes);

                if ((null != resBytes) && (1 <= ((object[])resBytes).Length))
                {
                    fileBytes = (byte[])((object[])resBytes)[0];
                }

                if (downloadFile)
                {
                    // Saved under the server's name for the file returned by the undo.
                    Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, downloadToPath, file.Name);
                }
            }
            catch (SoapException e)
            {
                // See if we got back an invalid web method "call by reference" error due to parameter absence.
                // This most likely is the result of a backwards client/server where the server is not of the right version.
                // If so, retry the call without the by reference parameter and use the byte oriented call instead.
                if (Connectivity.Proxies.Utils.SoapExceptionParser.GetErrorCode(e) == "1101")
                {
                    downloadFile = false; // done only to ensure attempt at a byte retrieval.

                    // The retry uses the plain overload with no by-reference slot, and
                    // downloadFile is false.
                    file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("UndoCheckoutFile", fileMasterId, downloadFile);

                    // Content is fetched in parts with downloadIfRemote fixed to false. As in the
                    // checkout fallbacks, this runs whenever error 1101 occurs, even with an empty
                    // downloadToPath.
                    DownloadFileInParts(secCtxt, file.Id, downloadToPath, file.Name, false);
                }
                else
                {
                    throw e;
                }
            }

            return file;
        }

        static public DocumentServiceProxy.File UndoCheckoutFile(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId, string downloadToPath, string downloadFileName)
        {
            DocumentServiceProxy.File file = null;

            bool downloadFile = (null != downloadToPath) && (0 < downloadToPath.Length);

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            byte[] fileBytes = null;
            object resBytes = new Object[1];

            // Same rule as the CheckoutFile overload with a download name: empty means the
            // server's name.
            string downloadFileAs = downloadFileName;

            try
            {
                // Identical call to the two-argument UndoCheckoutFile; only the saved name can
                // differ.
                file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("UndoCheckoutFile",
                                                                                      new object[] { fileMasterId, downloadFile }, ref resBytes);

                if ((null != resBytes) && (1 <= ((object[])resBytes).Length))
                {
                    fileBytes = (byte[])((object[])resBytes)[0];
                }

                // Resolved after the call because the fallback name comes from the returned File.
                if ((null == downloadFileAs) || (0 == downloadFileAs.Length))
                {
                    downloadFileAs = file.Name;
                }

                if (downloadFile)
                {
                    // Saves under the resolved name in downloadToPath.
                    Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, downloadToPath, downloadFileAs);
                }
            }
            catch (SoapException e)
            {
                // See if we got back an invalid web method "call by reference" error due to parameter absence.
                // This most likely is the result of a backwards client/server where the server is not of the right version.
                // If so, retry the call without the by reference parameter and use the byte oriented call instead.
                if (Connectivity.Proxies.Utils.SoapExceptionParser.GetErrorCode(e) == "1101")
                {
                    downloadFile = false; // done only to ensure attempt at a byte retrieval.

                    // Plain call without a by-reference slot, as in the overload above.
                    file = (DocumentServiceProxy.File)GetSyncService(service).CallMethod("UndoCheckoutFile", fileMasterId, downloadFile);

                    // Repeated because the first attempt threw before the name could be resolved.
                    if ((null == downloadFileAs) || (0 == downloadFileAs.Length))
                    {
                        downloadFileAs = file.Name;
                    }

                    // Parts download under the resolved name, with downloadIfRemote fixed to
                    // false.
                    DownloadFileInParts(secCtxt, file.Id, downloadToPath, downloadFileAs, false);
                }
                else
                {
                    throw e;
                }
            }

            return file;
        }

        static public void DeleteFileFromFolder(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId, long folderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Sent as fileMasterId then folderId. Both are long, so a swapped order would still
            // compile.
            GetSyncService(service).CallMethod("DeleteFileFromFolder", fileMasterId, folderId);
        }


        static public void DeleteFilesFromFolder(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileMasterIds, long folderId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A long[] is a value-type array, so it goes as one argument next to folderId.
            GetSyncService(service).CallMethod("DeleteFilesFromFolder", fileMasterIds, folderId);
        }

        static public void DeleteFileFromFolderUnconditional(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId, long folderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Separate web method from DeleteFileFromFolder; the arguments and their order are the
            // same.
            GetSyncService(service).CallMethod("DeleteFileFromFolderUnconditional", fileMasterId, folderId);
        }


        static public void DeleteFilesFromFolderUnconditional(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileMasterIds, long folderId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same argument shape as DeleteFilesFromFolder; only the web method name differs.
            GetSyncService(service).CallMethod("DeleteFilesFromFolderUnconditional", fileMasterIds, folderId);
        }
        static public DocumentServiceProxy.FileDelRestric[] GetFileDeleteRestrictionsByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, long folderId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // fileId then folderId; the returned restrictions are whatever the server reports for
            // that pair.
            return (DocumentServiceProxy.FileDelRestric[])GetSyncService(service).CallMethod("GetFileDeleteRestrictionsByMasterId", fileId, folderId);
        }

        static public DocumentServiceProxy.FileDelRestricArray[] GetFileDeleteRestrictionsByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds, long[] folderIds)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Two long arrays as two arguments; the result is grouped as FileDelRestricArray[].
            return (DocumentServiceProxy.FileDelRestricArray[])GetSyncService(service).CallMethod("GetFileDeleteRestrictionsByMasterIds", fileIds, folderIds);
        }

        static public void ShareFile(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, long folderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // fileId then folderId; nothing is returned, so failures appear only as exceptions.
            GetSyncService(service).CallMethod("ShareFile", fileId, folderId);
        }
        static public void MoveFile(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, long sourceFolderId, long destinationFolderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Three long arguments in the order file, source folder, destination folder; the
            // compiler cannot catch a swapped order.
            GetSyncService(service).CallMethod("MoveFile", fileId, sourceFolderId, destinationFolderId);
        }

        static public DocumentServiceProxy.FileAssocRestric[] GetFileAssociationRestrictionsById(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, long[] dependFileIds, long[] attachFileIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Both id arrays are sent even when null; the server decides how an absent list is
            // treated.
            return (DocumentServiceProxy.FileAssocRestric[])GetSyncService(service).CallMethod("GetFileAssociationRestrictionsById", fileId, dependFileIds, attachFileIds);
        }

        static public DocumentServiceProxy.FilePathArray[] GetLatestFilePathsByNames(Connectivity.Proxies.Utils.SecurityContext secCtxt, string[] fileNames)
        {
            // Built before the input check, so the proxy is created even when no web call follows.
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            DocumentServiceProxy.FilePathArray[] retVal = null;

            // Null or empty input returns an empty array without any web call, so callers never
            // get null for that case from this branch.
            if ((null == fileNames) || (fileNames.Length <= 0))
            {
                retVal = new DocumentServiceProxy.FilePathArray[0];
            }
            else
            {
                // Wrapped so the string[] stays a single argument.
                retVal = (DocumentServiceProxy.FilePathArray[])GetSyncService(service).CallMethod("GetLatestFilePathsByNames", new object[] { fileNames });
            }

            return retVal;
        }

        static public DocumentServiceProxy.FilePath[] GetLatestDuplicateFilePaths(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Takes no arguments beyond the method name.
            return (DocumentServiceProxy.FilePath[])GetSyncService(service).CallMethod("GetLatestDuplicateFilePaths");
        }

        static public DocumentServiceProxy.File[] FindFilesBySearchConditions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] folderIds, bool recurseFolders, DocumentServiceProxy.SrchCond[] searchConditions,
                                                                              bool latestOnly, bool includeCheckedOutVersions)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Five arguments sent in this order; searchConditions is passed as given, including
            // null.
            return (DocumentServiceProxy.File[])GetSyncService(service).CallMethod("FindFilesBySearchConditions", folderIds, recurseFolders,
                searchConditions, latestOnly, includeCheckedOutVersions);
        }

        static public DocumentServiceProxy.FileFolder[] FindFileFoldersBySearchConditions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] folderIds, bool recurseFolders, DocumentServiceProxy.SrchCond[] searchConditions,
                                                                                          bool latestOnly, bool includeCheckedOutVersions)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same arguments as FindFilesBySearchConditions, but the result is cast to
            // FileFolder[].
            return (DocumentServiceProxy.FileFolder[])GetSyncService(service).CallMethod("FindFileFoldersBySearchConditions", folderIds, recurseFolders,
                                                                                          searchConditions, latestOnly, includeCheckedOutVersions);
        }

        static public DocumentServiceProxy.BOM GetBOMByFileId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns one BOM for the file id, or null if the server returns null.
            return (DocumentServiceProxy.BOM)GetSyncService(service).CallMethod("GetBOMByFileId", fileId);
        }

        static public DocumentServiceProxy.BOM[] GetBOMByFileIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns a flat BOM[] for the id list.
            return (DocumentServiceProxy.BOM[])GetSyncService(service).CallMethod("GetBOMByFileIds", fileIds);
        }


        static public DocumentServiceProxy.PropDef[] GetAllPropertyDefinitions(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // No arguments; returns the server's full list of property definitions.
            return (DocumentServiceProxy.PropDef[])GetSyncService(service).CallMethod("GetAllPropertyDefinitions");
        }

        static public DocumentServiceProxy.PropDef[] GetAllPropertyDefinitionsExtended(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A separate web method from GetAllPropertyDefinitions with the same return type and
            // no arguments.
            return (DocumentServiceProxy.PropDef[])GetSyncService(service).CallMethod("GetAllPropertyDefinitionsExtended");
        }
        static public DocumentServiceProxy.PropDef[] FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes(Connectivity.Proxies.Utils.SecurityContext secCtxt, string[] propertySetIds, string[] propIds, string[] dataTypes)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Three string arrays as three arguments, so none needs wrapping.
            return (DocumentServiceProxy.PropDef[])GetSyncService(service).CallMethod("FindPropertyDefinitionsByPropertySetIdsPropIdsAndDataTypes", propertySetIds, propIds, dataTypes);
        }
        static public DocumentServiceProxy.PropInst[] GetProperties(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds, long[] propertyDefinitionIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // File ids and definition ids go as two separate long arrays.
            return (DocumentServiceProxy.PropInst[])GetSyncService(service).CallMethod("GetProperties", fileIds, propertyDefinitionIds);
        }


        static public DocumentServiceProxy.PropGrp[] GetAllPropertyGroups(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // No arguments; returns every property group the server lists.
            return (DocumentServiceProxy.PropGrp[])GetSyncService(service).CallMethod("GetAllPropertyGroups");
        }

        static public void AddPropertyGroup(Connectivity.Proxies.Utils.SecurityContext secCtxt, string displayName, string documentColumnName, int state, long[] propertyDefIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // state is sent as a plain int whose meaning is defined by the server.
            GetSyncService(service).CallMethod("AddPropertyGroup", displayName, documentColumnName, state, propertyDefIds);
        }

        static public void UpdatePropertyGroups(Connectivity.Proxies.Utils.SecurityContext secCtxt, DocumentServiceProxy.PropGrp[] propertyGroups)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // PropGrp[] is a reference-type array, so it is wrapped like the string arrays to stay
            // a single argument.
            GetSyncService(service).CallMethod("UpdatePropertyGroups", new object[] { propertyGroups });
        }

        static public void DeletePropertyGroups(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] propertyGroupIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A long[] needs no wrapping.
            GetSyncService(service).CallMethod("DeletePropertyGroups", propertyGroupIds);
        }

        static public DocumentServiceProxy.PropDef SetPropertyDefinitionDisplayName(Connectivity.Proxies.Utils.SecurityContext secCtxt, long propertyDefId, string displayName)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The updated definition is returned by the server.
            return (DocumentServiceProxy.PropDef)GetSyncService(service).CallMethod("SetPropertyDefinitionDisplayName", propertyDefId, displayName);
        }

        static public DocumentServiceProxy.PropDef[] SetPropertyDefinitionsDisplayNames(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] propertyDefIds, string[] displayNames)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Two arrays as separate arguments; the result is a flat PropDef[].
            return (DocumentServiceProxy.PropDef[])GetSyncService(service).CallMethod("SetPropertyDefinitionsDisplayNames", propertyDefIds, displayNames);
        }

        static public void VoidPropertyDefinitions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] propertyDefIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Void: the outcome is known only by the absence of an exception.
            GetSyncService(service).CallMethod("VoidPropertyDefinitions", propertyDefIds);
        }

        static public void UnvoidPropertyDefinitions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] propertyDefIds)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same argument shape as VoidPropertyDefinitions; only the web method name differs.
            GetSyncService(service).CallMethod("UnvoidPropertyDefinitions", propertyDefIds);
        }

        static public void ReindexProperties(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The web method name sent is spelled ReIndexProperties, with a capital I, unlike this
            // wrapper's name.
            GetSyncService(service).CallMethod("ReIndexProperties");
        }

        static public DocumentServiceProxy.Label[] GetAllLabels(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // No arguments; returns all labels.
            return (DocumentServiceProxy.Label[])GetSyncService(service).CallMethod("GetAllLabels");
        }

        static public DocumentServiceProxy.Label FindLabelByName(Connectivity.Proxies.Utils.SecurityContext secCtxt, string labelName)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A single name is sent; the result is one Label or null.
            return (DocumentServiceProxy.Label)GetSyncService(service).CallMethod("FindLabelByName", labelName);
        }

        static public DocumentServiceProxy.Label[] FindLabelsByNames(Connectivity.Proxies.Utils.SecurityContext secCtxt, string[] labelNames)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // labelNames is wrapped for the same reason as the path arrays.
            return (DocumentServiceProxy.Label[])GetSyncService(service).CallMethod("FindLabelsByNames", new object[] { labelNames });
        }

        static public DocumentServiceProxy.Label AddLabel(Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, string labelName, string comment)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The new Label is returned by the server.
            return (DocumentServiceProxy.Label)GetSyncService(service).CallMethod("AddLabel", folderId, labelName, comment);
        }

        static public void DeleteLabel(Connectivity.Proxies.Utils.SecurityContext secCtxt, long labelId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // Void delete by id.
            GetSyncService(service).CallMethod("DeleteLabel", labelId);
        }

        static public DocumentServiceProxy.Label UpdateLabel(Connectivity.Proxies.Utils.SecurityContext secCtxt, long labelId, string labelName, string comment)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The updated Label is returned by the server.
            return (DocumentServiceProxy.Label)GetSyncService(service).CallMethod("UpdateLabel", labelId, labelName, comment);
        }

        static public DocumentServiceProxy.FileFolder[] GetFileFoldersByLabelId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long labelId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns the file and folder pairs the server associates with the label.
            return (DocumentServiceProxy.FileFolder[])GetSyncService(service).CallMethod("GetFileFoldersByLabelId", labelId);
        }

        static public void MoveFolder(Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, long newParentFolderId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Moves folderId under newParentFolderId; GetFolderMoveRestrictions takes the same two
            // values.
            GetSyncService(service).CallMethod("MoveFolder", folderId, newParentFolderId);
        }

        static public DocumentServiceProxy.DocRestric[] GetFolderMoveRestrictions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, long newParentFolderId)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Takes the same arguments as MoveFolder, so a caller can query with the values it is
            // about to move with.
            return (DocumentServiceProxy.DocRestric[])GetSyncService(service).CallMethod("GetFolderMoveRestrictions", folderId, newParentFolderId);
        }

        static public DocumentServiceProxy.DocRestric[] GetFolderRenameRestrictions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long folderId, string newFolderName)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Takes the folder id and the proposed name; nothing is renamed by this call.
            return (DocumentServiceProxy.DocRestric[])GetSyncService(service).CallMethod("GetFolderRenameRestrictions", folderId, newFolderName);
        }

        static public bool GetUniqueFileNameRequired(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The cast unboxes the result, so a null response throws NullReferenceException rather
            // than returning false.
            return (bool)GetSyncService(service).CallMethod("GetUniqueFileNameRequired");
        }
        static public void SetUniqueFileNameRequired(Connectivity.Proxies.Utils.SecurityContext secCtxt, bool required)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Sends the setting as a boxed bool.
            GetSyncService(service).CallMethod("SetUniqueFileNameRequired", required);
        }

        static public bool GetEnableDWFAttachment(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same unboxing rule: a null result throws instead of giving false.
            return (bool)GetSyncService(service).CallMethod("GetEnableDWFAttachment");
        }

        static public void SetEnableDWFAttachment(Connectivity.Proxies.Utils.SecurityContext secCtxt, bool enabled)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Sends the flag unchanged.
            GetSyncService(service).CallMethod("SetEnableDWFAttachment", enabled);
        }

        static public string GetDWFPublishFolderLocation(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A string cast lets null pass through unchanged.
            return (string)GetSyncService(service).CallMethod("GetDWFPublishFolderLocation");
        }

        static public void SetDWFPublishFolderLocation(Connectivity.Proxies.Utils.SecurityContext secCtxt, string location)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // location is sent as given, with no local path check.
            GetSyncService(service).CallMethod("SetDWFPublishFolderLocation", location);
        }

        static public bool GetDWFPublishPreserveFolderHierarchy(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Unboxes to bool; a null result throws.
            return (bool)GetSyncService(service).CallMethod("GetDWFPublishPreserveFolderHierarchy");
        }

        static public void SetDWFPublishPreserveFolderHierarchy(Connectivity.Proxies.Utils.SecurityContext secCtxt, bool preserve)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Sends the flag unchanged.
            GetSyncService(service).CallMethod("SetDWFPublishPreserveFolderHierarchy", preserve);
        }
        static public DocumentServiceProxy.FilePath[] GetAssociatedFilePathsById(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // relation, recurse and includeHidden are forwarded unchanged to the server.
            return (DocumentServiceProxy.FilePath[])GetSyncService(service).CallMethod("GetAssociatedFilePathsById", fileId, relation, recurse, includeHidden);
        }

        static public DocumentServiceProxy.FilePathArray[] GetAssociatedFilePathsByIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The plural form returns FilePathArray[], keeping results grouped.
            return (DocumentServiceProxy.FilePathArray[])GetSyncService(service).CallMethod("GetAssociatedFilePathsByIds", fileIds, relation, recurse, includeHidden);
        }

        static public DocumentServiceProxy.FilePath[] GetLatestAssociatedFilePathsByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Works from a master id rather than a file id; the arguments otherwise match
            // GetAssociatedFilePathsById.
            return (DocumentServiceProxy.FilePath[])GetSyncService(service).CallMethod("GetLatestAssociatedFilePathsByMasterId", fileMasterId, relation, recurse, includeHidden);
        }

        static public DocumentServiceProxy.FilePathArray[] GetLatestAssociatedFilePathsByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileMasterIds, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns FilePathArray[] for the master id list.
            return (DocumentServiceProxy.FilePathArray[])GetSyncService(service).CallMethod("GetLatestAssociatedFilePathsByMasterIds", fileMasterIds, relation, recurse, includeHidden);
        }
        static public DocumentServiceProxy.FileAssoc[] GetFileAssociationsById(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same arguments as GetAssociatedFilePathsById, cast to FileAssoc[].
            return (DocumentServiceProxy.FileAssoc[])GetSyncService(service).CallMethod("GetFileAssociationsById", fileId, relation, recurse, includeHidden);
        }

        static public DocumentServiceProxy.FileAssocArray[] GetFileAssociationsByIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The plural form returns FileAssocArray[].
            return (DocumentServiceProxy.FileAssocArray[])GetSyncService(service).CallMethod("GetFileAssociationsByIds", fileIds, relation, recurse, includeHidden);
        }

        static public DocumentServiceProxy.FileAssoc[] GetLatestFileAssociationsByMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileMasterId, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Master id counterpart of GetFileAssociationsById.
            return (DocumentServiceProxy.FileAssoc[])GetSyncService(service).CallMethod("GetLatestFileAssociationsByMasterId", fileMasterId, relation, recurse, includeHidden);
        }

        static public DocumentServiceProxy.FileAssocArray[] GetLatestFileAssociationsByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileMasterIds, DocumentServiceProxy.AssociationRelationEnum relation, bool recurse, bool includeHidden)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns FileAssocArray[] for the master id list.
            return (DocumentServiceProxy.FileAssocArray[])GetSyncService(service).CallMethod("GetLatestFileAssociationsByMasterIds", fileMasterIds, relation, recurse, includeHidden);
        }

        static public bool ValidateBOMByFileId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Unboxes to bool; a null result throws.
            return (bool)GetSyncService(service).CallMethod("ValidateBOMByFileId", fileId);
        }

        static public DocumentServiceProxy.CompPropInfo GetComponentProperties(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, string uniqueId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // fileId and uniqueId are sent in that order.
            return (DocumentServiceProxy.CompPropInfo)GetSyncService(service).CallMethod("GetComponentProperties", fileId, uniqueId);
        }

        static public DocumentServiceProxy.CompPropInfo GetUpdatedComponentProperties(Connectivity.Proxies.Utils.SecurityContext secCtxt, long iterationId, string uniqueId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // Calls the same GetComponentProperties web method as the method above, sending
            // iterationId in the position where that method sends fileId.
            return (DocumentServiceProxy.CompPropInfo)GetSyncService(service).CallMethod("GetComponentProperties", iterationId, uniqueId);
        }

        static public DocumentServiceProxy.PropDef AddComponentCustomPropertyDefinition(Connectivity.Proxies.Utils.SecurityContext secCtxt, string name, string dataType)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // name and dataType are sent as strings; the new definition is returned.
            return (DocumentServiceProxy.PropDef)GetSyncService(service).CallMethod("AddComponentCustomPropertyDefinition", name, dataType);
        }

        static public void DeleteComponentCustomPropertyDefinition(Connectivity.Proxies.Utils.SecurityContext secCtxt, long propertyDefId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // Void delete by definition id.
            GetSyncService(service).CallMethod("DeleteComponentCustomPropertyDefinition", propertyDefId);
        }

        static public bool GetEnforceWorkingFolder(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Unboxes to bool; a null result throws.
            return (bool)GetSyncService(service).CallMethod("GetEnforceWorkingFolder");
        }

        static public void SetEnforceWorkingFolder(Connectivity.Proxies.Utils.SecurityContext secCtxt, bool enforce)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Sends the flag unchanged.
            GetSyncService(service).CallMethod("SetEnforceWorkingFolder", enforce);
        }

        static public string GetRequiredWorkingFolderLocation(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A null result passes through as null.
            return (string)GetSyncService(service).CallMethod("GetRequiredWorkingFolderLocation");
        }

        static public void SetRequiredWorkingFolderLocation(Connectivity.Proxies.Utils.SecurityContext secCtxt, string location)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // location is sent as given.
            GetSyncService(service).CallMethod("SetRequiredWorkingFolderLocation", location);
        }

        static public bool GetTrackFileStatus(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Unboxes to bool; a null result throws.
            return (bool)GetSyncService(service).CallMethod("GetTrackFileStatus");
        }

        static public void SetTrackFileStatus(Connectivity.Proxies.Utils.SecurityContext secCtxt, bool trackStatus)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Sends the flag unchanged.
            GetSyncService(service).CallMethod("SetTrackFileStatus", trackStatus);
        }

        static public string GetFilterConfigXml(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Returns the server's string as is; nothing is parsed here.
            return (string)GetSyncService(service).CallMethod("GetFilterConfigXml");
        }

        static public DocumentServiceProxy.FileDelRestricEx[] GetFileVersionDeleteRestrictionsByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileMasterIds, int keepCount, int minAge, string comment)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Takes the same four arguments as DeleteFileVersionsByMasterIds, so both can be
            // called with one set of values.
            return (DocumentServiceProxy.FileDelRestricEx[])GetSyncService(service).CallMethod("GetFileVersionDeleteRestrictionsByMasterIds", fileMasterIds, keepCount, minAge, comment);
        }


        static public DocumentServiceProxy.FileDelStatus[] DeleteFileVersionsByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileMasterIds, int keepCount, int minAge, string comment)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // keepCount, minAge and comment are forwarded untouched; the result reports a status
            // for each entry as the server returns them.
            return (DocumentServiceProxy.FileDelStatus[])GetSyncService(service).CallMethod("DeleteFileVersionsByMasterIds", fileMasterIds, keepCount, minAge, comment);
        }


        static public DocumentServiceProxy.FileDelStatus[] DeleteFileVersionsByMasterIdsUnconditional(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileMasterIds, int keepCount, int minAge, string comment)
        {

            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same arguments as DeleteFileVersionsByMasterIds; only the web method name differs.
            return (DocumentServiceProxy.FileDelStatus[])GetSyncService(service).CallMethod("DeleteFileVersionsByMasterIdsUnconditional", fileMasterIds, keepCount, minAge, comment);
        }

        static public DocumentServiceProxy.FileDelRestricEx[] GetFileVersionDeleteRestrictionsByFileIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Takes file ids rather than master ids and no keep or age limits.
            return (DocumentServiceProxy.FileDelRestricEx[])GetSyncService(service).CallMethod("GetFileVersionDeleteRestrictionsByFileIds", fileIds);

        }


        static public DocumentServiceProxy.FileDelStatus[] DeleteFileVersions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // A long[] of file ids as one argument.
            return (DocumentServiceProxy.FileDelStatus[])GetSyncService(service).CallMethod("DeleteFileVersions", fileIds);
        }

        static public DocumentServiceProxy.FileDelStatus[] DeleteFileVersionsUnconditional(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIds)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Same argument as DeleteFileVersions; only the web method name differs.
            return (DocumentServiceProxy.FileDelStatus[])GetSyncService(service).CallMethod("DeleteFileVersionsUnconditional", fileIds);
        }

        static public DocumentServiceProxy.DocRestricArray[] GetFileStatusSetRestrictionsByMasterIds(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] masterIds, DocumentServiceProxy.FileStatus status)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // One status is checked against every master id in the array.
            return (DocumentServiceProxy.DocRestricArray[])GetSyncService(service).CallMethod("GetFileStatusSetRestrictionsByMasterIds", masterIds, status);
        }

        static public DocumentServiceProxy.FileNmngSchm AddFileNamingScheme(Connectivity.Proxies.Utils.SecurityContext secCtxt, DocumentServiceProxy.FileNmngSchm scheme)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // The scheme object is sent whole and the stored scheme is returned.
            return (DocumentServiceProxy.FileNmngSchm)GetSyncService(service).CallMethod("AddFileNamingScheme", scheme);
        }

        static public void DeleteFileNamingScheme(Connectivity.Proxies.Utils.SecurityContext secCtxt, long schemeId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // Void delete by scheme id.
            GetSyncService(service).CallMethod("DeleteFileNamingScheme", schemeId);
        }

        static public void UpdateFileNamingScheme(Connectivity.Proxies.Utils.SecurityContext secCtxt, DocumentServiceProxy.FileNmngSchm scheme)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // Sends the whole scheme object; nothing is returned.
            GetSyncService(service).CallMethod("UpdateFileNamingScheme", scheme);
        }

        static public void SetDefaultFileNamingScheme(Connectivity.Proxies.Utils.SecurityContext secCtxt, long schemeId)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // Void call naming the scheme id.
            GetSyncService(service).CallMethod("SetDefaultFileNamingScheme", schemeId);
        }

        static public DocumentServiceProxy.FileNmngSchm[] GetAllFileNamingSchemes(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // No arguments; returns every scheme.
            return (DocumentServiceProxy.FileNmngSchm[])GetSyncService(service).CallMethod("GetAllFileNamingSchemes");
        }

        ///
        /// Deprecated
        ///
        static public DocumentServiceProxy.FileNmngSchm[] GetFileNamingSchemes(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Sends the same GetAllFileNamingSchemes call as the method above and returns the same
            // result.
            return (DocumentServiceProxy.FileNmngSchm[])GetSyncService(service).CallMethod("GetAllFileNamingSchemes");
        }

        static public DocumentServiceProxy.FileNmngDescr[] ReserveFileNamingDescriptions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long schemeId, int size)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // schemeId and size go as two separate arguments; the reserved descriptions are
            // returned.
            return (DocumentServiceProxy.FileNmngDescr[])GetSyncService(service).CallMethod("ReserveFileNamingDescriptions", schemeId, size);
        }

        static public void RollbackFileNamingDescriptions(Connectivity.Proxies.Utils.SecurityContext secCtxt, DocumentServiceProxy.FileNmngDescr[] descriptions)
        {
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
            // FileNmngDescr[] is a reference-type array, so it is wrapped to stay a single
            // argument.
            GetSyncService(service).CallMethod("RollbackFileNamingDescriptions", new object[] { descriptions });
        }

        #region helpers

        static private void DownloadFileInParts(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fileId, string downloadToPath, string fileName, bool downloadIfRemote)
        {
            // Download parts use PartSizeInBytes, while uploads in parts use
            // FileReadBufferSizeInBytes.
            long partSize = Connectivity.Proxies.Utils.ResourcePartsUtils.PartSizeInBytes;
            long firstByte = 0;
            // lastByte is inclusive: the first range is 0 to partSize - 1, which is exactly
            // partSize bytes.
            long lastByte = partSize - 1;
            // Parts are written here and removed in the finally block, so the directory is cleaned
            // up even when the download fails.
            string tmpDir = Connectivity.Proxies.Utils.ResourcePartsUtils.GetChunkingTempDir();
            // Counts the parts actually received; RebuildFileFromParts uses it to know how many
            // chunk files to join.
            int partTotal = 0;

            try
            {

                // One proxy serves every part request in the loop.
                DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);
                // Chunk files are numbered from 1.
                int partNumber = 1;
                long byteTotal = 0;

                try
                {

                    while (true)
                    {
                        // Requests bytes firstByte through lastByte, both inclusive.
                        byte[] fileBytes = (byte[])GetSyncService(service).CallMethod("DownloadFilePart", fileId, firstByte, lastByte, downloadIfRemote);
                        // Incremented only after the call succeeds, so a request that throws is
                        // never counted.
                        ++partTotal;
                        // Holds the size of this part only, not a running total.
                        byteTotal = fileBytes.Length;
                        // Each part goes to its own numbered chunk file in tmpDir.
                        Connectivity.Proxies.Utils.SecurityUtilities.SaveFileToDisk(fileBytes, tmpDir, Connectivity.Proxies.Utils.ResourcePartsUtils.BuildChunkFileName(partNumber));

                        // If this was a partial file we can exit the loop.
                        if (byteTotal < partSize)
                            break;

                        // Otherwise, just shift the start and final byte by the part size to compute the next part to be fetched.
                        firstByte = lastByte + 1;
                        // Worked example with a part size of 4: the ranges are 0-3, 4-7, then
                        // 8-11. A 10-byte file returns 2 bytes for the third range, the short-part
                        // test ends the loop, and partTotal is 3.
                        lastByte += partSize;
                        ++partNumber;
                    }
                }
                catch (SoapException e)
                {
                    // Is this the failed message request case?
                    // If so, this just means we are finished with the final part (we were lucky enough to get back the
                    // the size of the download the first time around).
                    // The server answers a range past the end with INVALID_BYTE_RANGE (1192).
                    string errorCode = Connectivity.Proxies.Utils.SoapExceptionParser.GetErrorCode(e);
                    // Either code ends the loop normally with the parts already received. For
                    // example, an 8-byte file with part size 4 fills two parts, the third request
                    // fails here, and partTotal stays 2. Any other exception skips the rebuild and
                    // leaves after the finally cleanup.
                    if (errorCode == "1099" || errorCode == "1192")
                    {
                        // Nothing to do, it is expected.
                    }
                    else
                    {
                        // Pass exception on up the chain.
                        throw;
                    }
                }

                // Rebuild the file output from the downloaded parts.
                Connectivity.Proxies.Utils.ResourcePartsUtils.RebuildFileFromParts(fileName, partTotal, -1, downloadToPath, tmpDir);
            }
            finally
            {
                // Runs on success and on failure alike, including when the rebuild itself throws.
                Connectivity.Proxies.Utils.ResourcePartsUtils.CleanupTempDir(tmpDir);
            }
        }

        static private Guid UploadFileInParts(Connectivity.Proxies.Utils.SecurityContext secCtxt, System.IO.FileStream fileStream)
        {
            // One proxy serves all parts of this upload.
            DocumentServiceProxy.DocumentServiceWse service = GetService(secCtxt);

            // Guid.Empty starts a new upload; each call's returned id is sent with the next part.
            Guid uploadId = Guid.Empty;

            byte[] fileBytes = null;

            // Size of each uploaded part; the cast keeps it in int range.
            int bytesToRead = (int)Connectivity.Proxies.Utils.ResourcePartsUtils.FileReadBufferSizeInBytes;
            long fileLen = fileStream.Length;
            // Tracks the bytes consumed so far; the loop ends once it reaches the stream length.
            int amtRead = 0;

            while (amtRead < fileLen)
            {
                // Shrinks the last read to the bytes left. For example, with a 4-byte buffer and a
                // 10-byte file the reads are 4, 4 and 2.
                if (bytesToRead > (fileLen - amtRead))
                {
                    bytesToRead = (int)fileLen - amtRead;
                }

                // Need to re-alloc the memory stream buffer for the last partial.
                fileBytes = Connectivity.Proxies.Utils.ResourcePartsUtils.GetFileBytes(fileStream, (long)bytesToRead);
                // Grows by the requested count, not by a count returned from the read.
                amtRead += bytesToRead;

                // The id returned for this part replaces uploadId, so later parts join the same
                // upload.
                uploadId = (Guid)GetSyncService(service).CallMethod("UploadFilePart", uploadId, fileBytes);
            }

            // The id after the final part is what AddUploadedFile and CheckinUploadedFile receive.
            // An empty stream skips the loop and returns Guid.Empty.
            return uploadId;
        }
        #endregion

        /// <summary>
        /// Nested callback contract that takes an opaque context object and a file name. The
        /// implementation decides per file, and its bool result is the whole answer.
        /// </summary>
        public interface IMultiSiteSyncProvider
        {
            // Return true if we can go on with upload of the file.
            bool AskToAllowSynchWithRemoteSite(object contextObject, string fileName);
        }
    }
}
