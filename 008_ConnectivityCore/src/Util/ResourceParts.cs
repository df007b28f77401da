namespace Connectivity.Core.Util
{
    using System;
    using System.IO;
    using System.Data.SqlTypes;
    using System.Data.SqlClient;

    using System.Web;
    using System.Web.Services.Protocols;

    /// <summary>
    /// Constant and helper methods for resource file parts.
    /// </summary>
    public class ResourceParts
    {
        public const string TEMP_FOLDER_BASE = "TemporaryUploadDir";

        private const int BUFFER_SIZE = 1024;

        // 1024 is used as a buffer on the default maximum dime attachment size (128000 bytes).
        public const long MAXIMUM_DIME_ATTACHMENT_SIZE_KB = 122880;
        public const long SOAP_MESSAGE_OVERHEAD_BUFFER_KB = 1024;
        public const long MAXIMUM_FILE_READ_SIZE_KB = 20480;

        /// <summary>
        /// Does the part directory exist for this file.
        /// Ignore any errors.  Assume that no parts exist if any errors occur accessing the storage.
        /// </summary>
        /// <param name="basePath">the base directory path for temporary storage of parts</param> 
        /// <param name="identifier">resource identifier</param> 
        /// <returns>true if the part directory exists for this file</returns> 
        public static bool PartsExist(string basePath, Guid identifier)
        {
            bool partsExist = false;
         
            if (!System.IO.Directory.Exists(GetTemporaryPartsPath(basePath, identifier)))
            {
                return false;
            }

            if (System.IO.Directory.GetFiles(GetTemporaryPartsPath(basePath, identifier)).Length > 0)
            {
                partsExist = true;
            }
                
            return partsExist;
        }

  
        /// <summary>
        /// Create a stream containing a part of a file.
        /// </summary>
        /// <param name="fileStream">The opened file stream to copy a parital stream from</param>
        /// <param name="firstByte">The starting byte in the stream to copy from</param>
        /// <param name="lastByte">The last byte in the stream to include</param>
        /// <returns>a memory stream holding the requested part, positioned at its start</returns>
        public static Stream GetPartFromStream(Stream fileStream, long firstByte, long lastByte)
        {
            // Grab the file part from it's parent stream and put it into it's own stream.
            MemoryStream bitStream = new MemoryStream();

            int bytesRead = 0;
            int bytesToRead = BUFFER_SIZE;
            long pos = firstByte;

            // Position it to the beginning of the part we want to upload.
            fileStream.Position = pos;

            byte[] buffer = new byte[BUFFER_SIZE];
            while (fileStream.Position <= lastByte)
            {
                // The remaining byte count is compared with a KB constant, 1024, which equals
                // BUFFER_SIZE. So a full buffer is read while at least 1025 bytes remain,
                // otherwise exactly the rest. For firstByte 0 and lastByte 2999 that means reads
                // of 1024, 1024 and 952.
                bytesToRead = ((lastByte - fileStream.Position) >= SOAP_MESSAGE_OVERHEAD_BUFFER_KB) ? 
                    BUFFER_SIZE : (int)((lastByte - fileStream.Position) + 1);

                // If Read returns 0 before lastByte (stream shorter than lastByte), Position stops
                // advancing and this loop never ends.
                bytesRead = fileStream.Read(buffer, 0, bytesToRead);
                bitStream.Write(buffer, 0, bytesRead);
            }

            bitStream.Position = 0;
            // The source stream is rewound on return, so it must be seekable and callers cannot
            // rely on its position.
            fileStream.Position = 0; // sanity position reset back to start for anyone else (like the next call) who uses it.

            return bitStream;
        }

        /// <summary>
        /// Append the contents of a part stream to the end of the temporary part file.
        /// </summary>
        /// <param name="basePath">base path for the file parts</param>
        /// <param name="identifier">identifier for upload parts</param>
        /// <param name="partStream">The stream from which bytes are to be read</param>
        public static void AppendFilePart(string basePath, Guid identifier, Stream partStream)
        {
            string temporaryPartsPath = GetTemporaryPartsPath(basePath, identifier);

            if (!Directory.Exists(temporaryPartsPath))
            {
                Directory.CreateDirectory(temporaryPartsPath);
            }

            string filePath = System.IO.Path.Combine(temporaryPartsPath, "CHUNK");
            // All parts go into one CHUNK file in arrival order, so parts must be appended in
            // sequence and exactly once.
            using (FileStream partFile = new FileStream(filePath, FileMode.Append))
            {
                byte[] buffer = new byte[BUFFER_SIZE];
                int bytesRead = 0;
                while ((bytesRead = partStream.Read(buffer, 0, BUFFER_SIZE)) > 0)
                {
                    partFile.Write(buffer, 0, bytesRead);
                }
            }
            // The part stream must be seekable; it is rewound so the caller can reuse it.
            partStream.Position = 0;
        }

        /// <summary>
        /// Open the combined part file as a stream and return it.
        /// Note: Callers of this method are expected to dispose of the resulting stream.
        /// </summary>
        /// <param name="basePath">base path for the file parts</param>
        /// <param name="identifier">identifier for upload parts</param>
        public static Stream GetUploadedStream(string basePath, Guid identifier)
        {
            string temporaryPartsPath = GetTemporaryPartsPath(basePath, identifier);

            return File.OpenRead(System.IO.Path.Combine(temporaryPartsPath, "CHUNK"));
        }

        /// <summary>
        /// Cleans up the temporary files created by the uploads.
        /// </summary>
        /// <param name="basePath">base path for the file parts</param>
        /// <param name="identifier">identifier for upload parts</param>
        public static void CleanUp(string basePath, Guid identifier)
        {
            string temporaryPartsPath = GetTemporaryPartsPath(basePath, identifier);
            try
            {
                if(System.IO.Directory.Exists(temporaryPartsPath))
                {
                    string [] files = System.IO.Directory.GetFiles(temporaryPartsPath);
                    foreach(string file in files)
                        System.IO.File.Delete(file);
                    System.IO.Directory.Delete(temporaryPartsPath);
                }

                // The shared base folder is removed only when no other upload remains in it. Races
                // with other uploads are swallowed by the catch.
                string[] subDirs = System.IO.Directory.GetFileSystemEntries(basePath);
                if ( subDirs.Length == 0 )
                    System.IO.Directory.Delete(basePath);
            }
            catch
            {
                // clean up is not essential at this point
            }
        }


        /// <summary>
        /// Cleans up temporary files that are over 24 hours old.
        /// </summary>
        /// <param name="basePath">the base path</param>
        public static void CleanUpAbandonedParts(string basePath)
        {
            // The cutoff uses last access time, so a file read recently survives even if it is
            // old.
            DateTime abandonedTime = DateTime.UtcNow.AddHours(-24);

            if (System.IO.Directory.Exists(basePath))
            {
                DateTime fileTime;

                foreach (string dir in System.IO.Directory.GetDirectories(basePath))
                {
                    foreach (string file in System.IO.Directory.GetFiles(dir))
                    {
                        // time zone must be UTC for this call to be valid!!!!
                        fileTime = System.IO.File.GetLastAccessTimeUtc(file);
                        if (DateTime.Compare(abandonedTime, fileTime) > 0)
                            // The file is more than 24 hours old.
                            System.IO.File.Delete(file);
                    }

                    // A folder is removed only when every file in it has expired.
                    if (System.IO.Directory.GetFileSystemEntries(dir).Length == 0)
                        System.IO.Directory.Delete(dir);
                }

                // If after this last run, the webservice temp dir is empty, go ahead and delete it.
                if (System.IO.Directory.GetFileSystemEntries(basePath).Length == 0)
                    System.IO.Directory.Delete(basePath);
            }
        }

        public static string GetTemporaryPartsPath(string basePath, Guid identifier)
        {
            return System.IO.Path.Combine(basePath, identifier.ToString());
        }


    }
}
