/*
 * Keeps each file version of a vault as a file under a context root, at a path derived from its
 * resource id, version id, version and extension. Every store, delete, copy and move is mirrored
 * into two database records: iter-site rows naming which server holds a version, and the resource
 * change log read for incremental backup. GetRelativeResourcePath defines the path layout for
 * every file operation, and GetResource reverses it. Whole-store routines walk the same
 * fixed-depth tree to count, copy or delete resource folders. A sentinel file at the store root
 * records the owning vault.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data.Common;
using System.IO;
using System.Xml.Serialization;

using Connectivity.Core.Database;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Core.Security;
using System.Data;

namespace Connectivity.Core.DataAccess
{
    public class ResourceStore
    {
        /// <summary>
        /// Result of GetResourceStoreOwnership. The sentinel file either names the given vault,
        /// names some other vault or deserializes to null, or is absent.
        /// </summary>
        public enum Ownership
        {
            ThisVault,
            AnotherVault,
            NoVault
        }

        #region Procedure Defines
        private const string ADD_ITERSITE_SP = "AddIterSite";
        private const string GET_ITERSITE_SP = "GetIterSites";
        private const string HAS_ITERSONLYFOUNDONSITE_SP = "HasItersOnlyFoundOnSite";
        private const string DELETE_ITERSITE_SP = "DeleteIterSite";
        private const string DELETE_ALLITERSITE_SP = "DeleteAllIterSite";
        private const string GET_RESOURCE_CHANGELOG_RECORDS_SP = "GetResourceChangeLogRecords";
        private const string ADD_RESOURCE_CHANGELOG_RECORD_SP = "AddResourceChangeLogRecord";
        private const string ADD_DELETE_RESOURCE_CHANGELOG_RECORD_SP = "AddDeleteResourceChangeLogRecord";
        private const string CLEAR_RESOURCE_CHANGE_LOG_SP = "ClearResourceChangeLog";
        #endregion

        #region File Store Level Defines
        /// <summary>
        /// Number of three-digit directory levels above each resource folder. With the store root
        /// at level 0, GetObjectCount counts the children of level-6 directories. CopyFileStore and
        /// DeleteFileStore treat level 7, the resource-id folders, as leaves.
        /// </summary>
        private const int FILE_STORE_LEAF_LEVEL = 6;
        #endregion

        #region Special File Defines
        /// <summary>
        /// Sentinel file at the store root holding the XML-serialized ResourceStoreInfo with the
        /// owning vault guid.
        /// </summary>
        private const string SENTINEL_FILE_NAME = "FileStoreInfo.fsg";
        #endregion

        #region Invalid Names
        /// <summary>
        /// Built on first access by InvalidNameChars and reused afterwards.
        /// </summary>
        private static char[] m_illegalNameChars;
        public static char[] InvalidNameChars
        {
            get
            {
                if (m_illegalNameChars == null)
                {
                    char[] specialFileChars = new char[] {
					    Path.DirectorySeparatorChar, 
					    Path.AltDirectorySeparatorChar, 
					    Path.VolumeSeparatorChar,
					    '*', '?'  };

                    // The array holds the five separator and wildcard characters first, then the
                    // platform's invalid file name characters, so a character found in both lists
                    // appears twice.
                    m_illegalNameChars = new char[Path.GetInvalidFileNameChars().Length + specialFileChars.Length];
                    Array.Copy(specialFileChars, 0, m_illegalNameChars, 0, specialFileChars.Length);
                    Array.Copy(Path.GetInvalidFileNameChars(), 0, m_illegalNameChars, specialFileChars.Length, Path.GetInvalidFileNameChars().Length);
                }
                return m_illegalNameChars;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Writes the stream to the version's path, creating missing directories and replacing any
        /// existing file, then stamps the file with lastWriteTime read as a UTC time. The path is
        /// resolved before the try, so its own CoreException passes through unwrapped. Any
        /// file-system failure is rethrown as BadResourceRelativePath with the original as inner
        /// exception.
        /// </summary>
        public static void StoreResource(IResourceCtx context, Stream sourceResourceStream, Resource resource, DateTime lastWriteTime)
        {
            string fsLocation = GetAbsoluteResourcePath(context, resource);
            #region Store File
            try
            {
                FileInfo fi = new FileInfo(fsLocation);
                if (!Directory.Exists(fi.DirectoryName))
                {
                    Directory.CreateDirectory(fi.DirectoryName);
                }

                using (FileStream destFS = File.Create(fsLocation))
                {
                    StoreStream(sourceResourceStream, destFS);
                }

                // Store the file creation time so we can later detect if a file has been locally modified
                File.SetLastWriteTimeUtc(fsLocation, lastWriteTime);
            }
            catch (Exception ex)
            {
                throw new CoreException(CoreErrCodes.BadResourceRelativePath, ex);
            }
            #endregion

            // Deleting before adding leaves context.Server as the only site recorded for this
            // version.
            DeleteFromIterSite(resource.VersionId);
            AddIterSite(context.Server, resource.VersionId);    //may want to add only if its remote.
            LogResourceCreation(resource, lastWriteTime);
        }

        /// <summary>
        /// A missing file is not an error; the iter-site rows are still removed and the deletion is
        /// still logged.
        /// </summary>
        public static void DeleteResource(IResourceCtx context, Resource resource)
        {
            string fsLocation = GetAbsoluteResourcePath(context, resource);

            #region Delete the file
            try
            {
                if (File.Exists(fsLocation))
                {
                    File.Delete(fsLocation);
                }
            }
            catch (Exception ex)
            {
                throw new CoreException(CoreErrCodes.BadResourceRelativePath, ex);
            }
            #endregion

            DeleteFromIterSite(resource.VersionId);
            LogResourceDeletion(resource);
        }

        /// <summary>
        /// Copies the source file over any existing destination file. Unlike StoreResource, it adds
        /// a destination iter-site row without first removing existing ones, and it logs the
        /// creation with no last write time.
        /// </summary>
        public static void CopyResource(IResourceCtx context, Resource source, Resource destination)
        {
            string fsSourcePath = GetAbsoluteResourcePath(context, source);
            string fsDestinationPath = GetAbsoluteResourcePath(context, destination);

            #region Copy the file
            try
            {
                FileInfo fi = new FileInfo(fsDestinationPath);
                if (!Directory.Exists(fi.DirectoryName))
                {
                    Directory.CreateDirectory(fi.DirectoryName);
                }
                File.Copy(fsSourcePath, fsDestinationPath, true);
            }
            catch (Exception ex)
            {
                throw new CoreException(CoreErrCodes.BadResourceRelativePath, ex);
            }
            #endregion
            AddIterSite(context.Server, destination.VersionId);
            LogResourceCreation(destination, null);
        }

        /// <summary>
        /// Returns without touching disk or database when source and destination match in all four
        /// path fields, since they resolve to the same file. File.Move fails if the destination
        /// file already exists, and that failure is rethrown as BadResourceRelativePath.
        /// </summary>
        public static void MoveResource(IResourceCtx context, Resource source, Resource destination)
        {
            //NOP if resourcestore is the same.
            if (source.ResourceId == destination.ResourceId &&
                source.VersionId == destination.VersionId &&
                source.Version == destination.Version &&
                source.Extension == destination.Extension)
            {
                return;
            }

            string fsSourcePath = GetAbsoluteResourcePath(context, source);
            string fsDestinationPath = GetAbsoluteResourcePath(context, destination);

            #region Move the file
            try
            {
                FileInfo fi = new FileInfo(fsDestinationPath);
                if (!Directory.Exists(fi.DirectoryName))
                {
                    Directory.CreateDirectory(fi.DirectoryName);
                }
                File.Move(fsSourcePath, fsDestinationPath);
            }
            catch (Exception ex)
            {
                throw new CoreException(CoreErrCodes.BadResourceRelativePath, ex);
            }
            #endregion

            // Site rows move from the source version to the destination version. The log records a
            // deletion of the source, then a creation of the destination.
            DeleteFromIterSite(source.VersionId);
            AddIterSite(context.Server, destination.VersionId); //may want to add only if its remote.

            LogResourceDeletion(source);
            LogResourceCreation(destination, null);
        }

        /// <summary>
        /// The caller owns the returned read stream and must dispose it. A missing file throws from
        /// File.OpenRead without being wrapped in CoreException.
        /// </summary>
        public static Stream GetResourceStream(IResourceCtx context, Resource source)
        {
            return File.OpenRead(GetAbsoluteResourcePath(context, source));
        }

        /// <summary>
        /// Reads the whole file into memory; I/O failures are not wrapped in CoreException.
        /// </summary>
        public static byte[] GetResourceByteArray(IResourceCtx context, Resource source)
        {
            return File.ReadAllBytes(GetAbsoluteResourcePath(context, source));
        }

        public static bool ResourceExists(IResourceCtx context, Resource resource)
        {
            string absoluteResourcePath = GetAbsoluteResourcePath(context, resource);
            return File.Exists(absoluteResourcePath);
        }
        #region Private Methods
        /// <summary>
        /// Requires a seekable source. It rewinds to 0, copies in 2048-byte chunks, then rewinds
        /// again, so the caller can read the same stream once more.
        /// </summary>
        private static void StoreStream(Stream sourceStream, Stream destinationStream)
        {
            sourceStream.Position = 0;
            byte[] buff = new byte[2048];
            int bytes = 0;
            while ((bytes = sourceStream.Read(buff, 0, 2048)) > 0)
            {
                destinationStream.Write(buff, 0, bytes);
            }
            sourceStream.Position = 0;
        }

        /// <summary>
        /// Every file operation resolves its path here, so the layout under context.RootPath is
        /// defined by GetRelativeResourcePath alone.
        /// </summary>
        public static string GetAbsoluteResourcePath(IResourceCtx context, Resource resource)
        {
            string relativePath = GetRelativeResourcePath(resource);
            if (relativePath == null)
            {
                throw new CoreException(CoreErrCodes.BadResourceRelativePath);
            }

            return Path.Combine(context.RootPath, relativePath);
        }

        /// <summary>
        /// Reverses GetRelativeResourcePath for a file found on disk and returns null for anything
        /// not shaped like a stored resource. Example: .../1234567/1234567_89_2.dwg splits into
        /// 1234567, 89 and 2, the first token equals the parent folder name, and the result is
        /// Resource(1234567, 89, 2, ".dwg"). The result is null for a name without exactly three
        /// underscore-separated parts, a non-numeric part or folder, or a folder differing from the
        /// first token.
        /// </summary>
        public static Resource GetResource(string filePath)
        {
            string fileName = Path.GetFileNameWithoutExtension(filePath);

            string[] names = fileName.Split('_');

            if (names.Length != 3)
            {
                return null;
            }

            string versionId = names[0];
            string resourceId = names[1];
            string version = names[2];

            string extension = Path.GetExtension(filePath);

            //only because we want the file's folder.
            FileInfo fi = new FileInfo(filePath);

            DirectoryInfo di = fi.Directory;
            string folderName = di.Name;

            // The first file-name token is parsed into resourceIdFromFolder, the folder name into
            // resourceIdFromFilename, and the second token into versionIdFromFilename. The first
            // two must then be equal.
            long resourceIdFromFolder;
            long resourceIdFromFilename;
            long versionIdFromFilename;
            int versionFromFilename;

            //will fail if something other than digits is in the string
            if (!Int64.TryParse(versionId, out resourceIdFromFolder) ||
                !Int64.TryParse(folderName, out resourceIdFromFilename) ||
                !Int64.TryParse(resourceId, out versionIdFromFilename) ||
                !Int32.TryParse(version, out versionFromFilename))
            {
                return null;
            }

            if (resourceIdFromFolder != resourceIdFromFilename)
            {
                return null;
            }

            return new Resource(resourceIdFromFolder, versionIdFromFilename, versionFromFilename, extension);

        }

        /// <summary>
        /// Gets the size of the on-disk resource represented by the resource object.
        /// </summary>
        /// <param name="context">The resource context in which the resource exists.</param>
        /// <param name="resource">The resource record from the database.</param>
        /// <returns>The size in bytes of the resource.</returns>
        public static long GetResourceSize(IResourceCtx context, Resource resource)
        {
            try
            {
                // A missing file makes FileInfo.Length throw, and that failure is rethrown, like a
                // bad path, as BadResourceRelativePath.
                string resourceFS = GetAbsoluteResourcePath(context, resource);
                FileInfo fi = new FileInfo(resourceFS);
                return fi.Length;
            }
            catch (Exception ex)
            {
                throw new CoreException(CoreErrCodes.BadResourceRelativePath, ex);
            }
        }

        /// <summary>
        /// Names the file ResourceId_VersionId_Version plus the extension, which must carry its own
        /// dot. The file sits under six three-character directories cut from the resource id padded
        /// to 21 digits, then a folder named by the unpadded id. Example: resource 1234567, version
        /// id 89, version 2, ".dwg" pads to 000000000000001234567 and gives
        /// 000/000/000/000/001/234/1234567/1234567_89_2.dwg. Only the first 18 padded digits form
        /// directories, so up to 1000 consecutive resource ids share one level-6 directory.
        /// </summary>
        public static string GetRelativeResourcePath(Resource resource)
        {
            string resourceFile;
            string resourceId, versionId, version;

            resourceId = resource.ResourceId.ToString();
            versionId = resource.VersionId.ToString();
            version = resource.Version.ToString();

            resourceFile = resourceId + "_" + versionId + "_" + version + resource.Extension;

            string resourceDir = string.Format("{0,0:D21}", resource.ResourceId);
            string relativeDir = string.Empty;
            for (int i = 0; i < FILE_STORE_LEAF_LEVEL; i++)
            {
                relativeDir = Path.Combine(relativeDir, resourceDir.Substring(i * 3, 3));
            }
            relativeDir = Path.Combine(relativeDir, resourceId);

            return Path.Combine(relativeDir, resourceFile);
        }

        /// <summary>
        /// Counts resource folders, not files: the directories found at level 7 of the tree under
        /// fsRootDir. Returns 0 when the root does not exist.
        /// </summary>
        public static int GetTotalFileStoreObjectCount(string fsRootDir)
        {
            return GetObjectCount(new DirectoryInfo(fsRootDir), 0);
        }

        /// <summary>
        /// Recurses one level per directory. At leaf level 6 it returns that directory's child
        /// count instead of descending, and a missing directory counts as 0.
        /// </summary>
        private static int GetObjectCount(DirectoryInfo parentDir, int level)
        {
            if (!parentDir.Exists)
            {
                return 0;
            }

            DirectoryInfo[] childDirs = parentDir.GetDirectories();

            if (FILE_STORE_LEAF_LEVEL == level)
            {
                return childDirs.Length;
            }

            int objectCount = 0;
            foreach (DirectoryInfo childDir in childDirs)
            {
                objectCount += GetObjectCount(childDir, level + 1);
            }
            return objectCount;
        }

        /// <summary>
        /// Recursively copies a directory and its sub directories
        /// </summary>
        public static void CopyFileStore(DirectoryInfo sourceDir, DirectoryInfo destDir, int level, ProgressState progressState)
        {
            //Leaf directory achieved lets do some work
            if ((FILE_STORE_LEAF_LEVEL + 1) == level)
            {
                // Each level-7 resource folder is copied whole. Progress advances once per
                // resource folder, the same unit GetTotalFileStoreObjectCount counts.
                IOUtil.CopyDirectory(sourceDir, destDir);
                if (null != progressState)
                {
                    progressState.IncrementAndNotify();
                }
                return;
            }

            //otherwise execute the recursion

            //lets go deep first to set the target directory structure
            DirectoryInfo[] sourceSubDirs = sourceDir.GetDirectories();
            // Each source subdirectory is recreated under destDir before recursing, so the
            // destination mirrors the source level by level. Files lying directly in non-leaf
            // directories, other than the root sentinel, are not copied.
            if (sourceSubDirs != null && sourceSubDirs.Length > 0)
            {
                DirectoryInfo destSubDir;
                foreach (DirectoryInfo sourceSubDir in sourceSubDirs)
                {
                    //create nest sub directory
                    destSubDir = destDir.CreateSubdirectory(sourceSubDir.Name);
                    //recursion down
                    CopyFileStore(sourceSubDir, destSubDir, level + 1, progressState);
                }
            }

            //bottom-up, copy sentinal file for level zero
            if (0 == level)
            {
                // The sentinel is copied after all resource folders and overwrites any sentinel
                // already at the destination.
                FileInfo sentinelFile = ResourceStore.GetSentinelFile(sourceDir.FullName);
                if (sentinelFile.Exists)
                {
                    sentinelFile.CopyTo(Path.Combine(destDir.FullName, sentinelFile.Name), true);
                }
            }
        }

        /// <summary>
        /// Recursively deletes a directory and its sub directories
        /// </summary>
        public static void DeleteFileStore(DirectoryInfo targetDir, int level, ProgressState progressState)
        {
            //Leaf directory achieved return
            //We don't have to move back up the levels because we're going to take the whole dir structure with us.
            if (FILE_STORE_LEAF_LEVEL + 1 == level)
            {
                // Progress advances once per resource folder deleted, matching the count from
                // GetTotalFileStoreObjectCount.
                targetDir.Delete(true);
                if (null != progressState)
                {
                    progressState.IncrementAndNotify();
                }
                return;
            }

            //Otherwise, go deep first
            DirectoryInfo[] subDirs = targetDir.GetDirectories();
            // The recursion visits every level-7 folder so progress can be reported. The
            // Delete(true) below then removes whatever remains at this level, including the root
            // sentinel.
            if (subDirs != null && subDirs.Length > 0)
            {
                foreach (DirectoryInfo subDir in subDirs)
                {
                    //Recurse down
                    ResourceStore.DeleteFileStore(subDir, level + 1, progressState);
                }
            }
            //now delete current dir (along with remaining directories and sentinel file at level 0)
            targetDir.Delete(true);
        }

        /// <summary>
        /// Reads the sentinel under rootDir. No file gives NoVault, a guid equal to vaultGuid gives
        /// ThisVault, and any other guid or a null result gives AnotherVault. Malformed sentinel
        /// XML makes XmlSerializer throw instead.
        /// </summary>
        public static Ownership GetResourceStoreOwnership(string rootDir, Guid vaultGuid)
        {
            FileInfo fi = ResourceStore.GetSentinelFile(rootDir);

            if (!fi.Exists)
            {
                return Ownership.NoVault;
            }

            using (FileStream reader = fi.Open(FileMode.Open, FileAccess.Read))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(ResourceStoreInfo));
                ResourceStoreInfo resourceStoreInfo =
                        (ResourceStoreInfo)serializer.Deserialize(reader);

                if (resourceStoreInfo != null)
                {
                    if (vaultGuid.Equals(resourceStoreInfo.VaultGuid))
                    {
                        return Ownership.ThisVault;
                    }
                }
            }
            return Ownership.AnotherVault;
        }

        /// <summary>
        /// Claims a store only when it has no sentinel at all. A store owned by this or another
        /// vault throws IllegalPath, with rootDir as the inner exception's message. The new
        /// sentinel is written with FileMode.Create while letting readers share it.
        /// </summary>
        public static void TakeResourceStoreOwnership(string rootDir, Guid vaultGuid)
        {
            if (ResourceStore.GetResourceStoreOwnership(rootDir, vaultGuid) != Ownership.NoVault)
            {
                throw new CoreException(CoreErrCodes.IllegalPath, new Exception(rootDir));
            }

            FileInfo fi = ResourceStore.GetSentinelFile(rootDir);

            using (FileStream writer = fi.Open(FileMode.Create, FileAccess.Write, FileShare.Read))
            {
                ResourceStoreInfo fileStore = new ResourceStoreInfo();
                fileStore.VaultGuid = vaultGuid;
                XmlSerializer serializer = new XmlSerializer(typeof(ResourceStoreInfo));
                serializer.Serialize(writer, fileStore);
            }
        }
        #region File Store Helper Methods
        private static FileInfo GetSentinelFile(string rootDir)
        {
            return new FileInfo(Path.Combine(rootDir, SENTINEL_FILE_NAME));
        }
        #endregion
        /// <summary>
        /// Skips negative version ids; otherwise adds a row pairing the server with the version id.
        /// </summary>
        public static void AddIterSite(
            string server,
            long iterid)
        {
            if (iterid > -1)
            {
                SqlParameter[] parms;
                parms = SqlParameterCache.GetSpParameterSet(ADD_ITERSITE_SP);
                parms[0].Value = server;
                parms[1].Value = iterid;

                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, ADD_ITERSITE_SP, parms);
            }
        }

        /// <summary>
        /// Removes the version's site rows by version id alone, with no server given; negative ids
        /// are skipped as in AddIterSite.
        /// </summary>
        private static void DeleteFromIterSite(long iterid)
        {
            if (iterid > -1)
            {
                SqlParameter[] parms;
                parms = SqlParameterCache.GetSpParameterSet(DELETE_ITERSITE_SP);
                parms[0].Value = iterid;

                SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_ITERSITE_SP, parms);
            }
        }

        /// <summary>
        /// A null server is sent explicitly as DBNull rather than left unset.
        /// </summary>
        public static void DeleteAllIterSite(string server)
        {
            SqlParameter[] parms;
            parms = SqlParameterCache.GetSpParameterSet(DELETE_ALLITERSITE_SP);
            parms[0].Value = server ?? (object)DBNull.Value;

            SqlAccess.ExecuteNonQuery(CommandType.StoredProcedure, DELETE_ALLITERSITE_SP, parms);
        }

        /// <summary>
        /// Returns the server names from the first column in reader order, or an empty list when no
        /// rows come back.
        /// </summary>
        public static List<String> GetIterSites(long iterid)
        {
            List<String> servernames = new List<String>();

            SqlParameter[] parms;
            parms = SqlParameterCache.GetSpParameterSet(GET_ITERSITE_SP);
            parms[0].Value = iterid;

            using (DbDataReader dr = SqlAccess.ExecuteReader(
                    CommandType.StoredProcedure,
                    GET_ITERSITE_SP,
                    parms))
            {
                while (dr.Read())
                {
                    servernames.Add(dr.GetString(0).ToString());
                }
            }
            return servernames;
        }

        /// <summary>
        /// Asks the cache for a parameter set that includes the return value, which sits at index 0
        /// ahead of the server. The result is true only when the procedure returns 1.
        /// </summary>
        public static bool HasItersOnlyFoundOnSite(string server)
        {
            SqlParameter[] parms;
            parms = SqlParameterCache.GetSpParameterSet(HAS_ITERSONLYFOUNDONSITE_SP, true);
            parms[0].Direction = ParameterDirection.ReturnValue;
            parms[1].Value = server;

            SqlAccess.ExecuteNonQuery(
                    CommandType.StoredProcedure,
                    HAS_ITERSONLYFOUNDONSITE_SP,
                    parms);

            return (int)parms[0].Value == 1;
        }

        /// <summary>
        /// Materializes every change-log row as a ResourceChange before the reader is disposed.
        /// </summary>
        public static ArrayList GetResourceChangeLogRecords()
        {
            ArrayList recs = new ArrayList();

            using (DbDataReader dr = SqlAccess.ExecuteReader(
                    CommandType.StoredProcedure,
                    GET_RESOURCE_CHANGELOG_RECORDS_SP))
            {
                while (dr.Read())
                {
                    recs.Add(ConvertSqlDataReaderToResourceChange(dr));
                }
            }
            return recs;
        }

        // necessary because this operation is effectively part of the ResourceStore, so never touches the database
        // (except via the ResourceChangeLog)
        // and so can't be a transactable operation
        public static void ClearResourceChangeLogs()
        {
            foreach (KnowledgeVault vault in KnowledgeVaults.GetAllKnowledgeVaults())
            {
                // Each vault's log is cleared inside its own AdhocTransaction on that vault's
                // database, one vault after another.
                using (new AdhocTransaction(TransactionReqs.RequiresNone, vault.DatabaseName))
                {
                    ClearResourceChangeLog();
                }
            }
        }

        /// <summary>
        /// Sends no parameters. ClearResourceChangeLogs calls it once per vault.
        /// </summary>
        public static void ClearResourceChangeLog()
        {
            SqlAccess.ExecuteNonQuery(
                CommandType.StoredProcedure,
                CLEAR_RESOURCE_CHANGE_LOG_SP,
                null);
        }

        /// <summary>
        /// Reads columns by position: id, modification, resource id, version id, version,
        /// extension, timestamp. A null modification or extension becomes an empty string. A stored
        /// timestamp goes through ToLocalTime, which treats a value of unspecified kind as UTC. The
        /// ResourceChange carries the relative path rather than the resource itself.
        /// </summary>
        private static ResourceChange ConvertSqlDataReaderToResourceChange(DbDataReader dr)
        {
            long id = dr.GetInt64(0);
            string modification = dr.IsDBNull(1) ? string.Empty : dr.GetSqlString(1).ToString();
            long resourceId = dr.GetInt64(2);
            long versionId = dr.GetInt64(3);
            int version = dr.GetInt32(4);
            string extension = dr.IsDBNull(5) ? string.Empty : dr.GetSqlString(5).ToString();

            // the timestamp which services the when column of the resource change is the last write time of the
            // file associated with the resource being changed
            DateTime when;
            if (!dr.IsDBNull(6))
            {
                when = dr.GetDateTime(6).ToLocalTime();
            }
            else
            {
                // this deals with old ResourceChangeLog records from clients which don't know about the file last
                // write time - these will be stored as null, so just set the when to the current datetime; it's a
                // fallback
                when = DateTime.UtcNow.ToLocalTime();
            }
            // Resource id and version id are passed in this order, the same as the column read
            // order, and this order determines the relative path produced.
            Resource resource = new Resource(resourceId, versionId, version, extension);
            string relativeFilePath = ResourceStore.GetRelativeResourcePath(resource);
            return new ResourceChange(id, modification, when, relativeFilePath);
        }

        /// <summary>
        /// Writes a 'C' record with the resource's four path fields, but only when the incremental
        /// backup-restore facility is available. Without lastWriteTime, the sixth parameter keeps
        /// whatever value the cached parameter set already holds.
        /// </summary>
        public static void LogResourceCreation(Resource resource, DateTime? lastWriteTime)
        {
            // do not write to log if the backup and restore facility is not supported
            if (!KnowledgeMasters.IncrementalBackupRestore.CheckFacility())
            {
                return;
            }

            SqlParameter[] parms;
            parms = SqlParameterCache.GetSpParameterSet(ADD_RESOURCE_CHANGELOG_RECORD_SP);
            parms[0].Value = 'C';
            parms[1].Value = resource.ResourceId;
            parms[2].Value = resource.VersionId;
            parms[3].Value = resource.Version;
            parms[4].Value = resource.Extension;

            if (lastWriteTime.HasValue)
            {
                parms[5].Value = lastWriteTime.Value;
            }

            SqlAccess.ExecuteNonQuery(
                    CommandType.StoredProcedure,
                    ADD_RESOURCE_CHANGELOG_RECORD_SP,
                    parms);
        }

        /// <summary>
        /// Uses the same facility check and the same four fields as LogResourceCreation, but with a
        /// 'D' marker, no timestamp and a separate procedure.
        /// </summary>
        public static void LogResourceDeletion(Resource resource)
        {
            // do not write to log if the backup and restore facility is not supported
            if (!KnowledgeMasters.IncrementalBackupRestore.CheckFacility())
            {
                return;
            }

            SqlParameter[] parms;
            parms = SqlParameterCache.GetSpParameterSet(ADD_DELETE_RESOURCE_CHANGELOG_RECORD_SP);
            parms[0].Value = 'D';
            parms[1].Value = resource.ResourceId;
            parms[2].Value = resource.VersionId;
            parms[3].Value = resource.Version;
            parms[4].Value = resource.Extension;

            SqlAccess.ExecuteNonQuery(
                    CommandType.StoredProcedure,
                    ADD_DELETE_RESOURCE_CHANGELOG_RECORD_SP,
                    parms);
        }
        #endregion Methods
    }
    #endregion
}
