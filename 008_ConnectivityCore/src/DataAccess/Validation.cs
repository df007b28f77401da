/*
 * Validates a proposed vault database name and a filestore directory before use, throwing
 * CoreException with a specific error code on the first rule that fails. Each public check runs
 * its fixed rules first, then optional ones selected by bit flags. The filestore checks share one
 * DirectoryInfo and run in the order emptiness, availability, rooting, structure. Comparisons
 * against the system database name and the system filestore ignore case.
 */
using System;
using System.Collections;
using System.IO;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess 
{
	public class Validation 
	{
		private const int MAX_NTFS_PATH = 152;

		[Flags()]
		public enum DatabaseChecks
		{
			ValidateNormal = 0,
			ValidateAvailability = 1 << 0
		}

		[Flags()]
		public enum FilestoreChecks
		{
			ValidateNormal = 0,
			ValidateAvailability = 1 << 0,
			ValidateRooting = 1 << 1,
			ValidateEmptiness = 1 << 2,
			ValidateStructure = 1 << 3
		}

		public static void CheckDatabaseName(string dbName, DatabaseChecks checks)
		{
			// Rules run in order: length over 50, a name FileInfo rejects, any character from
			// ResourceStore.InvalidNameChars, then the system database's own name. Only with
			// ValidateAvailability is a name that already exists as a database rejected.
			if(dbName.Length > 50)
			{
				throw new CoreException(CoreErrCodes.IllegalVaultName);
			}
			else
			{
				//try to see if a file object could be formed using the UNC directory name
				try
				{
					new FileInfo(dbName);
				}
				catch(Exception) 
				{
					//UNCName chars may contain, in addition to ResourceStore.InvalidNameChars, 
					//other chars that are not supported by windows file system.					
					throw new CoreException(CoreErrCodes.IllegalVaultName);
				}

				if (dbName.IndexOfAny(ResourceStore.InvalidNameChars)!= -1)
				{
					throw new CoreException(CoreErrCodes.IllegalVaultName);
				}
				if (String.Compare(dbName, DatabaseConfiguration.Instance().SystemDatabase.Name, true) == 0)
				{
					throw new CoreException(CoreErrCodes.IllegalVaultName);
				}
				if((checks & DatabaseChecks.ValidateAvailability) !=0)
				{
					if (KnowledgeMasters.DoesDbExist(dbName))
					{
						throw new CoreException(
							CoreErrCodes.KnowledgeVaultExists, 
							new string[] {dbName});
					}
				}
			}
		}

		public static void CheckFilestorePath(string filestore, FilestoreChecks checks)
		{
			if(filestore.Length > MAX_NTFS_PATH)
			{
				// The limit is passed as the message argument, so the caller sees the number
				// itself.
				throw new CoreException(CoreErrCodes.PathTooLong, new string[] {MAX_NTFS_PATH.ToString()});
			}
			// The comparison is on the path text, ignoring case; it does not resolve the path
			// first.
			if (String.Compare(filestore, DatabaseConfiguration.Instance().SystemFileStore, true) == 0)
			{
				throw new CoreException(CoreErrCodes.IllegalPath);
			}
		
			try
			{				
				DirectoryInfo oFilestoreDir = new DirectoryInfo(filestore);
			
				// Flags combine. For example, ValidateEmptiness | ValidateRooting runs the
				// emptiness test and then the rooting test, and skips availability and structure.
				if ((checks & FilestoreChecks.ValidateEmptiness) != 0)
				{
					if (oFilestoreDir.Exists)
					{
						//it is important to have this as a stand alone condition since IsDirEmpty 
						//doesn't deal with non-existing dirs very well!
						if (!IOUtil.IsDirectoryEmpty(oFilestoreDir))
						{
							throw new CoreException(CoreErrCodes.DirectoryNotEmpty, new Exception(oFilestoreDir.FullName));
						}
					}
				}
				if ((checks & FilestoreChecks.ValidateAvailability) !=0)
				{
					CheckFilestoreAvailability(oFilestoreDir);
				}
				if((checks & FilestoreChecks.ValidateRooting) !=0)
				{
					CheckFilestoreRooting(oFilestoreDir);
				}
				if((checks & FilestoreChecks.ValidateStructure) !=0)
				{
					CheckFilestoreStructure(oFilestoreDir);
				}
			} 
			catch(CoreException)
			{
				throw;
			}
			catch(Exception)
			{
				throw new CoreException(CoreErrCodes.IllegalPath, new Exception(filestore));
			}
		}

		private static void CheckFilestoreAvailability(DirectoryInfo filestoreDir)
		{
			if (!filestoreDir.Exists)
			{
				// A directory that does not exist yet cannot be probed on disk, so duplicates are
				// looked up among the current site's registered filestore paths by full name.
				if(Sites.GetVaultSiteByFSPath(Sites.GetSiteName(),filestoreDir.FullName)!=null)
				{
					throw new CoreException(CoreErrCodes.DuplicatePath, new Exception(filestoreDir.FullName));
				}
			}
			else
			{
				// A subdirectory with a fresh GUID name is created here, then looked for under
				// every vault's NTFSRoot. If it shows up there, that vault's root reaches the same
				// directory, even when the path is written differently.
				string uuid = Guid.NewGuid().ToString();
				DirectoryInfo signatureDir = filestoreDir.CreateSubdirectory(uuid);
				try
				{
					ArrayList kvs = KnowledgeVaults.GetAllKnowledgeVaults();
					foreach (KnowledgeVault kv in kvs)
					{
						DirectoryInfo uuidDir = new DirectoryInfo(Path.Combine(kv.NTFSRoot, uuid));
						if (uuidDir.Exists)
						{
							throw new CoreException(CoreErrCodes.DuplicatePath, new Exception(filestoreDir.FullName));
						}
					}
				}
				finally
				{
					// The probe directory is removed whether or not a duplicate was found. The
					// non-recursive Delete works because nothing is put inside it.
					if (signatureDir.Exists)
					{
						signatureDir.Delete();
					}
				}
			}
		}

		private static void CheckFilestoreRooting(DirectoryInfo filestoreDir)
		{
			if (!Path.IsPathRooted(filestoreDir.FullName))
			{
				throw new CoreException(CoreErrCodes.IllegalPath, new Exception(filestoreDir.FullName));
			}
		}
		
		private static void CheckFilestoreStructure(DirectoryInfo filestoreDir)
		{
			// An empty directory passes. A non-empty one passes only if at least one subdirectory
			// has a three-character name where each character satisfies Char.IsNumber, such as
			// "007". A set holding only "abc" and "12" throws IllegalPath.
			DirectoryInfo[] subDirs = filestoreDir.GetDirectories();
			if ((subDirs != null) && (subDirs.Length > 0))
			{
				bool filestoreDirIsValid = false;
				foreach (DirectoryInfo subDir in subDirs)
				{
					char[] unis = subDir.Name.ToCharArray();
					if ((unis.Length == 3)
						&& (Char.IsNumber(unis[0]))
						&& (Char.IsNumber(unis[1]))
						&& (Char.IsNumber(unis[2])))
					{
						filestoreDirIsValid = true;
						break;
					}
				}
				if (!filestoreDirIsValid)//it is not an empty dir, it is not a valid filestore
				{
					throw new CoreException(CoreErrCodes.IllegalPath, new Exception(filestoreDir.FullName));
				}
			}
		}
	}
}
