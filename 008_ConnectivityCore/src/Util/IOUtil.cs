using System;
using System.IO;
using System.Linq;
using System.Management;
using System.Text.RegularExpressions;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.Util
{
	/// <summary>
	/// Static helpers for copying, clearing, sizing and checking folders and share paths.
	/// </summary>
	public class IOUtil
	{
		public IOUtil()
		{
		}

		/// <summary>
		/// Copy the contents of a directory to a new directory
		/// </summary>
		public static void CopyDirectory(DirectoryInfo sourceDir, DirectoryInfo destDir)
		{
			// Copy all the files if they exists
			FileInfo[] fileInfos = sourceDir.GetFiles();
			if (fileInfos != null && fileInfos.Length > 0)
			{
				try
				{
					foreach (FileInfo fileInfo in fileInfos)
					{
						// Existing files at the destination are overwritten.
						fileInfo.CopyTo(Path.Combine(destDir.FullName, fileInfo.Name),true);
					}
				}
				catch(PathTooLongException pe)
				{
					// Only a too-long path is wrapped; other IO errors pass through unchanged.
					throw new CoreException(CoreErrCodes.PathTooLong, pe);
				}
			}

			// Go through all the subdirectories and copy files.
			fileInfos=null;
			DirectoryInfo[] dirInfos = sourceDir.GetDirectories();
			if (dirInfos != null && dirInfos.Length > 0)
			{
				// Recursion ends at folders with no subfolders; CreateSubdirectory returns an
				// existing folder instead of failing.
				foreach (DirectoryInfo dirInfo in dirInfos)
				{
					// Create subdirectory in target
					DirectoryInfo newDirInfo = destDir.CreateSubdirectory(dirInfo.Name);
					
					// Copy all files from source to destination
					CopyDirectory(dirInfo, newDirInfo);
 				}
			}
		}

		/// <summary>
		/// Copy a single file to a new directory.
		/// </summary>
		public static void CopyFile(DirectoryInfo sourceDir, DirectoryInfo destDir, string relativePath)
		{
			// relativePath may include subfolders; missing destination folders are created below.
			FileInfo sourceFile = new FileInfo(Path.Combine(sourceDir.FullName, relativePath));
			FileInfo destinationFile = new FileInfo(Path.Combine(destDir.FullName, relativePath));

			// return silently if the file isn't here
			if (sourceFile == null || !sourceFile.Exists)
				return;

			// create the destination directory if need be.
			if (!Directory.Exists(destinationFile.DirectoryName))
				Directory.CreateDirectory(destinationFile.DirectoryName);

			// copy the file
			File.Copy(sourceFile.FullName, destinationFile.FullName, true);
		}

		/// <summary>
		/// Check to see if destDir is a sub-path of the sourceDir (is inside the sourceDir)
		/// </summary>
		/// <param name="sourceDir">the directory that contains the destDir</param>
		/// <param name="destDir">the directory that may be contained</param>
		/// <returns>if true, destDir is contained within the SourceDir</returns>
		public static bool IsDestDirASubOfSourceDir(DirectoryInfo sourceDir, DirectoryInfo destDir)
		{
			// Detects containment by writing a marker file into sourceDir and looking for it from
			// destDir upward, so aliases of the same folder, such as a share path, are matched
			// too.
			bool retVal = false;
			// 
			// Go through the entire ruse of creating a file and looking for it.
			// Don't worry about file pollution because we delete the file in
			// the finally clause.
			// 
			string tempFileStr = Path.Combine(sourceDir.FullName, "file_" + Guid.NewGuid().ToString());
			FileInfo tempFileInfo = new FileInfo(tempFileStr);

			try
			{
				// Needs write access to sourceDir; any failure leaves the result false.
				FileStream fs = tempFileInfo.Create();
				fs.Close();

				// Also true when destDir is sourceDir itself.
				retVal = CheckDirectory(destDir, tempFileInfo.Name);
			}
			catch (Exception e)
			{
			}
			finally
			{
				// delete the temporary file
				tempFileInfo.Delete();
			}

			return retVal;
		}
		/// <summary>
		/// Walks from the given folder up to the drive root, looking for the file name in each
		/// folder.
		/// </summary>
		private static bool CheckDirectory(DirectoryInfo sourceDir, string filename)
		{
			bool retVal = false;

			string tempFileStr = Path.Combine(sourceDir.FullName, filename);
			FileInfo tempFileInfo = new FileInfo(tempFileStr);

			// 
			// If the file doesn't exist in the destDir, look for it in the parent directories.
			// If we get to the topmost source dir it can't be found then return the retVal.
			// 
			if (!tempFileInfo.Exists)
			{
				if (sourceDir.Parent != null)
				{
					retVal = CheckDirectory(sourceDir.Parent, filename);
				}
			}
			else
			{
				retVal = true;
			}
			return retVal;
		}

		/// <summary>
		/// Clears the directory structure
		/// </summary>
		public static void ClearDirectory(DirectoryInfo dir)
		{
			// Deletes the contents but keeps dir itself; a read-only file makes Delete throw.
			FileInfo[] fileInfos = dir.GetFiles();
			if (fileInfos != null && fileInfos.Length > 0)
			{
				foreach (FileInfo fileInfo in fileInfos)
				{
					fileInfo.Delete();
				}
			}

			DirectoryInfo[] dirInfos = dir.GetDirectories();
			if (dirInfos != null && dirInfos.Length > 0)
			{
				foreach (DirectoryInfo dirInfo in dirInfos)
				{
					dirInfo.Delete(true);
				}
			}
		}

		/// <summary>
		/// Checks if the directory is empty.
		/// 
		/// </summary>
		public static bool IsDirectoryEmpty(DirectoryInfo dir)
		{
			// Subfolders are checked first, so a tree holding only empty folders still counts as
			// not empty.
			DirectoryInfo[] dirInfos = dir.GetDirectories();
			if (dirInfos != null && dirInfos.Length > 0)
			{
				// There are atleast one subdirectory and hence atleast one file,
				// so return false.
				return false;
			}

			FileInfo[] fileInfos = dir.GetFiles();
			if (fileInfos != null && fileInfos.Length > 0)
			{
				// There is at least one file, so return false.
				return false;
			}

			return true;
		}
		
		/// <summary>
		/// Recursively resets the readonly bits of a path to false
		/// </summary>
		public static void ResetReadOnlyBits(FileSystemInfo path)
		{
			// Relative or missing paths are ignored without error.
			if (!Path.IsPathRooted(path.FullName) || !path.Exists)
				return;

			FileInfo file = path as FileInfo;
			DirectoryInfo directory = path as DirectoryInfo;

			if (file != null && file.Exists)
			{
				// Clears only the read-only flag and keeps every other attribute.
				file.Attributes &= ~FileAttributes.ReadOnly;
			}
			else if (directory != null && directory.Exists)
			{
				directory.Attributes &= ~FileAttributes.ReadOnly;

				FileInfo[] fileInfos = directory.GetFiles();
				if (fileInfos != null && fileInfos.Length > 0)
				{
					foreach (FileInfo fileInfo in fileInfos)
					{
						fileInfo.Attributes &= ~FileAttributes.ReadOnly;
					}
				}

				DirectoryInfo[] dirInfos = directory.GetDirectories();
				if (dirInfos != null && dirInfos.Length > 0)
				{
					foreach (DirectoryInfo dirInfo in dirInfos)
					{
						ResetReadOnlyBits(dirInfo);
					}
				}
			}
		}

		/// <summary>
		/// Returns the size of directory including all subdirectories and files
		/// </summary>
		public static long GetDirectorySize(DirectoryInfo directory)
		{
			// Logical byte size, with no rounding up to clusters.
			long directorySize = 0;

			FileInfo[] fileInfos = directory.GetFiles();
			foreach (FileInfo fileInfo in fileInfos)
			{
				directorySize += fileInfo.Length;
			}

			DirectoryInfo[] subDirectories = directory.GetDirectories();

			foreach (DirectoryInfo subDirectory in subDirectories)
			{
				directorySize += GetDirectorySize(subDirectory);
			}
			return directorySize;
		}


		/// <summary>
		/// Determines the actual size of the storage employed by the directory on the disk rounded
		/// to the nearest cluster boundaries
		/// </summary>
		/// <param name="directory">Directory to measure</param>
		/// <returns>Actual size used of the storage in bytes</returns>
		public static ulong GetDirectorySizeOnDisk(DirectoryInfo directory)
		{
			ulong directorySize = 0;

			try
			{
				// A missing or empty folder gives 0 without querying the disk.
				if (directory.Exists && !IsDirectoryEmpty(directory))
				{
					ulong clusterSize = GetClusterSize(directory.FullName);

					// Calculate the actual size rounded to nearest 
					// cluster boundries for all files in the directory and its subdirectories.
					directorySize = CalcDirSize(directory, clusterSize);
				}
			}
			catch (Exception e)
			{
				// Any failure is rethrown as IllegalPath, with the folder path as the inner
				// message.
				throw new CoreException(CoreErrCodes.IllegalPath, new Exception(directory.FullName, e));
			}

			return directorySize;
		}

		#region PInvoke Methods
		/// <summary>
		/// Get the Cluster Size (bytes) for a given absolute directory path
		/// </summary>
		private static ulong GetClusterSize(string dirPath)
		{
			uint sectorsPerCluster;
			uint bytesPerSector;
			uint freeClusters;
			uint totalClusters;

			// Get the root path if we are given a plain directory
			string fullPath= Path.GetFullPath(dirPath);
			string rootPath = Path.GetPathRoot(fullPath);

			// The return value is not checked; on failure the out values may be 0, giving a
			// cluster size of 0.
			Kernel32.GetDiskFreeSpace(rootPath + Path.DirectorySeparatorChar, out sectorsPerCluster, out bytesPerSector, out freeClusters, out totalClusters);

			// Example: 8 sectors per cluster times 512 bytes per sector gives 4096.
			return sectorsPerCluster * bytesPerSector;
		}
		#endregion

		/// <summary>
		/// calulates the size of the directory.
		/// Takes each file in the directory and finds out how many sectors are required for it.
		/// Then calculates the total size of the directory based on sectors needed for each file in 
		/// the directory tree rooted by the target directory.
		/// </summary>
		/// <param name="directory">directory we want the size of</param>
		/// <param name="sectorSize">size of the sector on disk</param>
		/// <returns>total size of the directory (in bytes).</returns>
		private static ulong CalcDirSize(DirectoryInfo directory, ulong sectorSize)
		{
			ulong directorySize = 0;

			// get the files in this directory.
			// for each file, figure out how many sectors its file size consumes and sum their product.
			FileInfo[] fileInfos = directory.GetFiles();
			if (fileInfos != null && fileInfos.Length > 0)
			{
				// determine how many sectors the file takes up, rounding up for a file
				// whose size is not an exact multiple of the sector size. example: 1025 bytes is 2 sectors of 512.
				ulong numSectors = 0;
				foreach (FileInfo fileInfo in fileInfos) 
				{
					// Example with 4096-byte clusters: a 5000-byte file uses 2 clusters, or 8192
					// bytes; an empty file uses 0.
					numSectors = (ulong)Math.Ceiling(fileInfo.Length / (double)sectorSize);
					directorySize += numSectors * sectorSize;
				}
			}

			// get all the directories in this directory and have them do the same thing.
			DirectoryInfo[] dirInfos = directory.GetDirectories();
			if (dirInfos != null && dirInfos.Length > 0)
			{
				// find the directory size for each subdirectory
				foreach (DirectoryInfo dirInfo in dirInfos)
				{
					directorySize += CalcDirSize(dirInfo, sectorSize);
				}
			}

			return directorySize;
		}

		/// <summary>
		/// Returns whether path is rooted and a valid one.
		/// 
		/// Never throws exceptions
		/// </summary>
		public static bool IsPathRootedAndValid(string path)
		{
			// Null and empty paths are never valid
			if (path == null || path.Trim().Length == 0)
				return false;

			// Convert alternate separators to the platform's (unix ones to windows on windows)
			path = path.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar);

			// Path is valid when rooted and cannonicalizing it returns the same path
			try
			{
				if (Path.IsPathRooted(path) && String.Compare(path, Path.GetFullPath(path),true) == 0)
					return true;
				else
					return false;
			}
			catch (Exception)
			{
				return false;
			}
		}


		/// <summary>
		/// Returns true if the path is a UNC path and its path root (ie. \\a\b from \\a\b\c\d) is not the localhost
		/// </summary>
		public static bool IsPathRemote(string path)
		{
			// Relative paths are resolved against the current folder, so they are never UNC and
			// give false.
			string fullyQualifiedPath = Path.GetFullPath(path);
			string pathRoot=Path.GetPathRoot(fullyQualifiedPath); //the path root is the internally-defined root portion of a path

			if (pathRoot == null || pathRoot.Length == 0 )
				return false;

			if ( Shlwapi.PathIsUNC( fullyQualifiedPath ) )
			{
				// Captures the first two parts of \\host\share\...
				Regex re = new Regex(@"\\\\(?<host>[^\\]+)\\(?<share>[^\\]+)");
				Match match = re.Match( fullyQualifiedPath );

				string shareName = match.Groups["share"].Value;
				string hostName = match.Groups["host"].Value;

				return( ! Utilities.IsLocalMachine( hostName ) );
			}
			else
				return false; //drive mapping is the only remote possibility
		}


		/// <summary>
		/// If the path given is a UNC path to an expected local path, returns the expected local path.  If not, returns the given path
		/// </summary>
		public static string UncPathToLocalPath( string uncPath )
		{
			if ( uncPath == null || uncPath.Trim().Length == 0 )
				return uncPath;

			//Check if the UNC is a local machine path
			if ( !Shlwapi.PathIsUNC( uncPath ) )
				return uncPath;

			Regex re = new Regex(@"\\\\(?<host>[^\\]+)\\(?<share>[^\\]+)");
			Match match = re.Match( uncPath );

			string shareName = match.Groups["share"].Value;
			string hostName = match.Groups["host"].Value;

			if ( !Utilities.IsLocalMachine( hostName ) )
				return uncPath;


			//create new ManagementObjectSearcher object by supplying the query in constructor
			ManagementObjectSearcher mgmtSearcher = new System.Management.ManagementObjectSearcher("SELECT Name, Path FROM Win32_Share");

			// The share name is matched on this machine without regard to case; if no share
			// matches, the input is returned unchanged.
			foreach( ManagementObject mo in mgmtSearcher.Get() )
			{
				string name  = mo["Name"].ToString();
				string path = mo["Path"].ToString();
				if ( 0 == String.Compare( name, shareName, true ) )
				{
					//use non-root components of uncPath to transform uncPath into local (expected) path
					//return the transformed local path
					return uncPath.Replace( Path.GetPathRoot( uncPath ), path );
				}
			}
			return uncPath;
		}


		/// <summary>
		/// If the path given is a UNC path to a fileshare, returns true.
		/// </summary>
		public static bool IsFileshareRoot( string folderPath )
		{
			if ( !Shlwapi.PathIsUNC( folderPath ) )
				return false;
			string pathRoot = Path.GetPathRoot( Path.GetFullPath( folderPath ) );
			if ( pathRoot != null && pathRoot.Length > 0 )
			{
				// Only a trailing backslash is trimmed, so \\host\share\ counts as the root.
				folderPath = folderPath.TrimEnd( new char[] {Path.DirectorySeparatorChar} );
				if ( 0 == String.Compare( pathRoot, folderPath, true ) )
				{
					//the given folderPath is a fileshare root
					return true;
				}
			}
			return false;
		}


		/// <summary>
		/// A transient folder intended to be used by a using statement.
		/// </summary>
		public class TransientFolder : IDisposable
		{
			DirectoryInfo m_Folder;
			public TransientFolder( DirectoryInfo rootLocation )
			{
				if( ! rootLocation.Exists )
					throw new CoreException( CoreErrCodes.IllegalPath, new string[] { rootLocation.FullName } );

				// Each instance gets a folder with a unique Guid name under the root.
				m_Folder = Directory.CreateDirectory( Path.Combine( rootLocation.FullName, Guid.NewGuid().ToString() ) );			
			}
			public DirectoryInfo Folder { get { return m_Folder; } }
			public string FullName { get { return m_Folder.FullName; } }
			#region IDisposable Members

			/// <summary>
			/// Errors are swallowed so that Dispose never throws; the folder may be left behind.
			/// </summary>
			public void Dispose()
			{
				try
				{
					// reset readonly bits
					IOUtil.ResetReadOnlyBits( m_Folder );

					// delete transient folder
					m_Folder.Delete( true );
				}
				catch { }
			}
			#endregion
		} // End Embedded Class
	}
}
