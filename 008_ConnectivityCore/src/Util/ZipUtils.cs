namespace Connectivity.Core.Util
{
    using System;
    using System.IO;
    using ICSharpCode.SharpZipLib.Zip;
    using ICSharpCode.SharpZipLib.Zip.Compression;

    /// <summary>
    /// Utility support for creating .zip/.sscn files
    /// </summary>
    public class ZipUtils
    {

        #region Public Methods


        /// <summary>
        /// Creates a .zip/.sscn file with the contents of the folder specified.
        /// fromFolder - null or not exists
        /// toZipFile - null or directory doesn't exist
        /// throws
        /// retuns true if success.
        /// </summary>
        /// <param name="fromFolder">Folder whose the content is going to be zipped.</param>
        /// <param name="toZipFile">Zip file to be saved. Must have extension .zip/.sscn</param>
        /// <returns>bool a flag indicating success</returns>
        public static bool ZipContents(DirectoryInfo fromFolder, FileInfo toZipFile)
        {
            if (fromFolder == null || !fromFolder.Exists)
            {
                throw new Exception();
            }

            // toZipFile.Directory is null for a root path, which would throw
            // NullReferenceException here.
            if (toZipFile == null || !toZipFile.Directory.Exists)
            {
                throw new Exception();
            }

            ZipOutputStream zipStream = null;
            try
            {
                zipStream = new ZipOutputStream(File.Create(toZipFile.FullName));
                ZipToStream(fromFolder, fromFolder, toZipFile, ref zipStream);
            }
            finally
            {
                if (zipStream != null)
                {
                    zipStream.Close();
                    zipStream = null;
                }
            }
            // This only ever returns true; every failure surfaces as an exception instead.
            return true;
        }


        /// <summary>
        /// Unzip a .zip/.sscn file to the directory specified. The destination folder must exist.
        /// </summary>
        /// <param name="fromZipFile">Zip file. Must exist and have a .zip/.sscn extension.</param>
        /// <param name="toFolder">Folder where unzipped folders/files will be placed.</param>
        /// <returns>bool a fag indicating success</returns>
        public static bool UnzipContents(FileInfo fromZipFile, DirectoryInfo toFolder)
        {
            if (fromZipFile == null || !fromZipFile.Exists)
            {
                throw new Exception();
            }

            if (toFolder == null || !toFolder.Exists)
            {
                throw new Exception();
            }

            ZipInputStream zipStream = null;
            try
            {
                zipStream = new ZipInputStream(File.OpenRead(fromZipFile.FullName));
                ZipEntry zipEntry;
                // The full, normalised base path is what entry paths are compared against, so
                // "..", or a rooted entry name, cannot write outside toFolder.
                string baseFolder = Path.GetFullPath(toFolder.FullName);

                while ((zipEntry = zipStream.GetNextEntry()) != null)
                {
                    // to create the directory "as is"
                    string directoryPath = Path.GetFullPath(Path.Combine(toFolder.FullName, Path.GetDirectoryName(zipEntry.Name)));
                    // The directory is checked before it is created, so no folder is made outside
                    // the target.
                    if (!IsInsideFolder(directoryPath, baseFolder))
                    {
                        throw new Exception();
                    }
                    if (!Directory.Exists(directoryPath))
                    {
                        Directory.CreateDirectory(directoryPath);
                    }
                    string fileName = Path.GetFileName(zipEntry.Name);

                    // An entry name that ends in a separator is a directory. Its file name is
                    // empty, so only the directory is created.
                    if (fileName != null && fileName.Length > 0)
                    {
                        string filePath = Path.GetFullPath(Path.Combine(toFolder.FullName, zipEntry.Name));
                        if (!IsInsideFolder(filePath, baseFolder))
                        {
                            throw new Exception();
                        }
                        using (FileStream fileStream = File.Create(filePath))
                        {
                            // Entries with size 0 give an empty file, and their data is not read.
                            // Entries with an unknown size (-1) are read like any other.
                            if (zipEntry.Size != 0)
                            {
                                int size = 2048;
                                byte[] data = new byte[size];
                                while (true)
                                {
                                    // Read returns 0 at the end of the current entry, which ends
                                    // this loop.
                                    size = zipStream.Read(data, 0, data.Length);

                                    if (size > 0)
                                    {
                                        fileStream.Write(data, 0, size);
                                    }
                                    else
                                    {
                                        break;
                                    }
                                } //while (true)
                            } //if (zipEntry.Size != 0)
                        }
                    } //if (fileName != null && fileName.Length > 0)
                } //while ((zipEntry = zipStream.GetNextEntry()) != null) 
            }
            finally
            {
                if (zipStream != null)
                {
                    zipStream.Close();
                    zipStream = null;
                }
            }
            return true;
        }

        /// <summary>
        /// Gets a stream to a file inside a .zip/.sscn file named fileName.
        /// </summary>
        /// <param name="fromZipFile">The .zip/.sscn file to read from. It should exist and not be null.</param>
        /// <param name="fileName">The file relative to the zip file.</param>
        /// <returns>Stream a stream to the file inside the zip file</returns>
        public static Stream GetFileStream(FileInfo fromZipFile, string fileName)
        {
            if (fromZipFile == null || !fromZipFile.Exists)
            {
                throw new Exception();
            }

            if (fileName == null || fileName.Trim() == String.Empty)
            {
                throw new Exception();
            }

            Stream readStream = null;
            // This repeats the check above and is always true here.
            if (fromZipFile != null && fromZipFile.Exists)
            {
                // The ZipFile stays open so the returned stream can read from it. The caller owns
                // the stream, and null is returned when the entry is missing.
                ZipFile file = new ZipFile(fromZipFile.FullName);
                ZipEntry entry = file.GetEntry(fileName);
                if (entry != null)
                {
                    readStream = file.GetInputStream(entry);
                }
            }
            return readStream;
        }

        /// <summary>
        /// Compress the specified array of bytes
        /// </summary>
        /// <param name="inArray">The array of bytes to compress</param>
        /// <returns>The compressed array</returns>
        public static byte[] CompressBytes(byte[] inArray)
        {
            if (inArray == null)
            {
                throw new ArgumentNullException("inArray");
            }
            Deflater compresser = new Deflater(Deflater.BEST_SPEED);
            compresser.SetInput(inArray);
            compresser.Finish();

            using (MemoryStream outStream = new MemoryStream())
            {
                // Presetting the length to the input size only reserves capacity. The SetLength
                // call after the loop trims the stream back to what was written.
                outStream.SetLength(inArray.Length);
                byte[] compressedBytes = new byte[CHUNCK_SIZE];

                // Deflate is called until the compressor reports it is finished, so output longer
                // than CHUNCK_SIZE comes out across several passes. For example, 3000 compressed
                // bytes take 3 passes.
                while (!compresser.IsFinished)
                {
                    int nc = compresser.Deflate(compressedBytes);
                    outStream.Write(compressedBytes, 0, nc);
                }
                outStream.SetLength(outStream.Position);

                return outStream.ToArray();
            }
        }

        /// <summary>
        /// Decompress the specified array of bytes
        /// </summary>
        /// <param name="inArray">The array of bytes to decompress</param>
        /// <returns>The de-compressed array</returns>
        public static byte[] DecompressBytes(byte[] inArray)
        {
            if (inArray == null)
            {
                throw new ArgumentNullException("inArray");
            }
            Inflater inflater = new Inflater();
            inflater.SetInput(inArray);

            using (MemoryStream outStream = new MemoryStream())
            {
                outStream.SetLength(inArray.Length);
                byte[] decompressedBytes = new byte[CHUNCK_SIZE];
                // The loop ends once the inflater reports that it is finished, and input that
                // runs out before the end of the stream throws.
                while (!inflater.IsFinished)
                {
                    int nc = inflater.Inflate(decompressedBytes);
                    if (nc == 0 && inflater.IsNeedingInput)
                    {
                        throw new Exception();
                    }
                    outStream.Write(decompressedBytes, 0, nc);
                }
                outStream.SetLength(outStream.Position);

                return outStream.ToArray();
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Checks whether a full path lies within the given base folder.
        /// </summary>
        /// <param name="fullPath">The full path to check.</param>
        /// <param name="baseFolder">The full path of the base folder.</param>
        /// <returns>true if the path is the base folder or below it.</returns>
        private static bool IsInsideFolder(string fullPath, string baseFolder)
        {
            string separator = Path.DirectorySeparatorChar.ToString();
            // Both paths end with a separator before the prefix test, so "C:\data2" is not taken
            // as inside "C:\data". The test ignores case.
            string basePrefix = baseFolder.EndsWith(separator) ? baseFolder : baseFolder + separator;
            string pathPrefix = fullPath.EndsWith(separator) ? fullPath : fullPath + separator;
            return pathPrefix.StartsWith(basePrefix, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Zips up everything in the specified folder to the stream.
        /// </summary>
        /// <param name="tempFolder">The root folder that contains all files to zip.</param>
        /// <param name="fromFolder">Each folder and file in every sub-folder is zipped.</param>
        /// <param name="toZipFile">The zip file being written.</param>
        /// <param name="zipStream">Folders/files that are found are stored in a zip stream.</param>
        private static void ZipToStream(DirectoryInfo tempFolder, DirectoryInfo fromFolder, FileInfo toZipFile, ref ZipOutputStream zipStream)
        {
            foreach (FileInfo file in fromFolder.GetFiles())
            {
                // Entry names are relative to the root folder, with leading separators removed.
                // For example, root C:\t and file C:\t\a\b.txt give "a\b.txt".
                string entryName = file.FullName.Substring(tempFolder.FullName.Length);

                while (entryName.StartsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                {
                    entryName = entryName.TrimStart(System.IO.Path.DirectorySeparatorChar);
                }
                ZipEntry entry = new ZipEntry(entryName);
                entry.CompressionMethod = CompressionMethod.Deflated;
                DateTime fileDateTime = entry.DateTime;
                // DateTime is immutable and the result of AddTicks is thrown away, so the entry
                // keeps its default time.
                fileDateTime.AddTicks(file.CreationTime.Ticks);
                zipStream.PutNextEntry(entry);

                try
                {
                    using (FileStream fileStream = File.OpenRead(file.FullName))
                    {
                        byte[] fileData = new byte[8192];
                        int size;
                        while ((size = fileStream.Read(fileData, 0, fileData.Length)) > 0)
                        {
                            zipStream.Write(fileData, 0, size);
                        }
                    }
                }
                finally
                {
                    // The entry is closed even if reading fails, so the stream is not left with an
                    // open entry.
                    zipStream.CloseEntry();
                }
            }

            foreach (DirectoryInfo directory in fromFolder.GetDirectories())
            {
                // Empty subfolders are skipped, so they do not appear in the archive.
                if (directory.GetDirectories().Length > 0 || directory.GetFiles().Length > 0)
                {
                    ZipToStream(tempFolder, directory, toZipFile, ref zipStream);
                }
            }
        }
        #endregion

        #region Member variables
        private const int CHUNCK_SIZE = 1024;
        #endregion

    }
}
