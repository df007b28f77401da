/*
 * Checks that each file version recorded in the database has a matching resource in the file
 * store. Starting at the root folder, it walks every subfolder recursively. For each latest file
 * it checks all versions sharing its master, and adds a VaultError to the caller's list for each
 * missing resource, up to MAX_ERRORS.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.IO;

using Connectivity.Core.DataAccess;
using Connectivity.Core.Objects;
using Connectivity.Document.DataAccess;
using Connectivity.Core.Util;

namespace Connectivity.Document.Services
{
	public class ValidateDbFiles : IValidate
	{
		private const int MAX_ERRORS = 100;
		/// <summary>
		/// Not reset by Validate, so a second Validate call on the same instance starts from the
		/// count already reached.
		/// </summary>
		private int errorsFound = 0;
	
		ArrayList m_errors;

		KnowledgeVault m_vault;

		/// <summary>
		/// The vault is taken from the current principal when the object is constructed, not when
		/// Validate runs.
		/// </summary>
		public ValidateDbFiles(string ntfsRoot)
		{
			m_vault = Connectivity.Core.Security.SystemPrincipal.CurrentPrincipal.KnowledgeVault;
		}

		public void Validate(ArrayList errors)
		{
			// Errors are added to the caller's list, not to a copy.
			m_errors = errors;
			Document.Objects.Folder root = Folders.GetFolderRoot();
			ScanFolder(root);
		}

		private void ScanFolder(Document.Objects.Folder parent)
		{
			// The cap is checked only when a folder is entered, so a folder already being scanned
			// still validates its files; ValidateFile then declines to record more errors.
			if(errorsFound >= MAX_ERRORS)
			{
				return;
			}
			ArrayList files = Document.DataAccess.Files.GetLatestFilesByFolderId(parent.FolderId, true);
			foreach(Object o in files)
			{
				Document.Objects.File file = (Document.Objects.File) o;
				// Fetches every file with the same master, so all versions are checked, not only
				// the latest one.
				ArrayList fileList = Document.DataAccess.Files.GetFilesByMasterId(file.FileMasterId);
				foreach(Object item in fileList)
				{
					ValidateFile((Document.Objects.File) item);
				}
			}
			
			// recursive call for subfolders:
			ArrayList folders = Document.DataAccess.Folders.GetFoldersByParentId(parent.FolderId, false);
			foreach(Object o in folders)
			{
				ScanFolder((Document.Objects.Folder) o);
			}
		}

		private void ValidateFile(Document.Objects.File file)
		{
			Resource resource = file.ToResource();
			if(!ResourceStore.ResourceExists(m_vault, resource))
			{
				//File was not found in the file store
				if(errorsFound < MAX_ERRORS)
				{
					// Code 1 marks a database entry with no store resource, reported by iteration
					// id, file name and database name.
					m_errors.Add(new VaultError(1, file.FileIterationId, file.FileName, m_vault.DatabaseName));
					errorsFound++;
				}
			}
		}
	}
}
