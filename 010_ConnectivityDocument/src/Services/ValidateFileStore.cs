/*
 * Checks the other direction: every file under the store root that maps to a vault resource must
 * match a database file version. ScanDir recurses through directories. ValidateFile looks up each
 * resource's version id and records a code-2 VaultError on a mismatch, up to MAX_ERRORS per
 * instance.
 */
using System;
using System.Collections;
using System.IO;
using System.Threading;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Document.DataAccess;
using Connectivity.Core.Util;

namespace Connectivity.Document.Services
{
	public class ValidateFileStore : IValidate
	{
		private const int MAX_ERRORS = 100;
		private int errorsFound = 0;
	
		ArrayList m_errors;
		string m_rootDir;

		KnowledgeVault m_vault;

		/// <summary>
		/// Casting Thread.CurrentPrincipal to SystemPrincipal throws InvalidCastException if the
		/// thread runs under any other principal type.
		/// </summary>
		public ValidateFileStore(string ntfsRoot)
		{
			m_errors = new ArrayList();
			m_rootDir = ntfsRoot;
			SystemPrincipal principal = (SystemPrincipal)Thread.CurrentPrincipal;
			m_vault = principal.KnowledgeVault;
		}

		public void Validate(ArrayList errors)
		{
			// Replaces the list created in the constructor, so errors go to the caller's list.
			m_errors = errors;
			ScanDir(new DirectoryInfo(m_rootDir));
		}

		private void ScanDir(DirectoryInfo dir)
		{
			// Only stops new directories; files in the directory already being scanned are still
			// visited, but errors past the cap are not recorded.
			if(errorsFound >= MAX_ERRORS)
			{
				return;
			}
			//check files in the directory
			FileInfo[] dirFiles = dir.GetFiles();
			if(dirFiles != null && dirFiles.Length > 0)
			{
				foreach(FileInfo file in dirFiles)
				{
					ValidateFile(file);
				}
			}

			// recursively call the function for each subdirectory.
			DirectoryInfo[] dirs = dir.GetDirectories();
			if(dirs != null && dirs.Length > 0)
			{
				foreach(DirectoryInfo subdirs in dirs)
				{
					ScanDir(subdirs);
				}
			}	
		}
		
		private void ValidateFile(FileInfo file)
		{
			
			// Files the store cannot map to a resource are skipped and never counted as errors.
			Resource resource = ResourceStore.GetResource(file.FullName);
			if(resource == null)
			{
				//not a vault resource; skip it
				return;
			}

			Document.Objects.File dbFile = null;
			dbFile = Files.GetFileById(resource.VersionId);
			// All three must agree; for example, resource version id 42, resource id 7 and version
			// 3 passes only if file 42 has master id 7 and iteration number 3.
			if(dbFile == null || dbFile.MasterId != resource.ResourceId || dbFile.IterationNumber != resource.Version)
			{
				//File was not found in database or versions do not match
				if(errorsFound < MAX_ERRORS)
				{
					// Id 0 is passed because no matching database iteration exists; the full disk
					// path identifies the file.
					m_errors.Add(new VaultError(2, 0, file.FullName, m_vault.DatabaseName));
					errorsFound++;
				}
			}
		}
	}
}
