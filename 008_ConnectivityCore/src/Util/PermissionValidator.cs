namespace Connectivity.Core.Util
{
	using System;
	using System.IO;
	using System.Collections;
	using System.Security.Principal;
	using Connectivity.Core.Objects;

	/// <summary>
	/// Validates that the current identity has the required permissions on a directory.
	/// </summary>
	public class PermissionValidator : IValidate
	{
		#region Variables

		private ArrayList	 m_errors;		// Holds the error codes

		private DirectoryInfo m_targetDir;	// Directory whose permissions are probed

		private bool m_bCreateErrorObject;	// Does the caller needs an VaultError
											// object or an int error code

		#endregion
		
		#region construction

		public PermissionValidator(string dirPath) 
		{
			m_errors = null;
			m_targetDir = new DirectoryInfo(dirPath);
			m_bCreateErrorObject = false;
		}

		public PermissionValidator(string dirPath, bool createErrObj) 
		{
			m_errors = null;
			m_targetDir = new DirectoryInfo(dirPath);
			m_bCreateErrorObject = createErrObj;
		}


		#endregion

		
		#region private helpers

		private void AddError(PermissionErrorCodes code)
		{
			if (m_bCreateErrorObject)
			{
				VaultError err = new VaultError((long)code, 0, m_targetDir.FullName, 
					WindowsIdentity.GetCurrent().Name);
				m_errors.Add(err);
			}
			else
			{
				m_errors.Add(code);
			}
		}


		// A simple routine for checking directory permissions:
		//	  1. Does the directory exist
		//	  2. Have permissions to create new objects (folder and file) 
		//	  3. Have permissions to delete objects (folder and file)
		//	  4. Have permissions to list all the files/directories in the folder
		//	  5. Have permissions to read/write attributes
		//
		private void ProbePermission()
		{
			if (!m_targetDir.Exists)
			{
				AddError(PermissionErrorCodes.InvalidPath);
				return;
			}

			try
			{
				m_targetDir.GetFiles();
			}
			catch(Exception) 
			{
				AddError(PermissionErrorCodes.UnableToListFiles);
			}

			try
			{
				m_targetDir.GetDirectories();
			}
			catch(Exception)
			{
				AddError(PermissionErrorCodes.UnableToListSubFolders);
			}

			try
			{
				System.IO.FileAttributes fatt = m_targetDir.Attributes;
			}
			catch(Exception)
			{
				AddError(PermissionErrorCodes.UnableToReadAttributes);
			}

			//
			//		Check file creation and deletion
			//
			String targetName = System.IO.Path.Combine
				(m_targetDir.FullName, "file_" + System.Environment.TickCount.ToString());

			FileInfo testFile = new FileInfo(targetName);
			FileStream fs;

			try
			{
				fs = testFile.Create();
				fs.Close();
			}
			catch(Exception)
			{
				AddError(PermissionErrorCodes.UnableToCreateFiles);
			}

			try
			{
				if (testFile.Exists)
				{
					testFile.Attributes |= FileAttributes.Temporary;
				}
			}
			catch(Exception)
			{
				AddError(PermissionErrorCodes.UnableToWriteAttributes);
			}

			try
			{
				if (testFile.Exists)
					testFile.Delete();
			}
			catch(Exception)
			{
				AddError(PermissionErrorCodes.UnableToDeleteFiles);
			}


			//
			//		Check directory creation and deletion
			//
			String fDirName = System.IO.Path.Combine(
				m_targetDir.FullName, "folder_" + System.Environment.TickCount.ToString());

			DirectoryInfo  testDir = new DirectoryInfo(fDirName);
			try
			{
				testDir.Create();
			}
			catch(Exception)
			{
				AddError(PermissionErrorCodes.UnableToCreateFolders);
			}

			try
			{
				if (testDir.Exists)
					testDir.Delete();
			}
			catch(Exception)
			{
				AddError(PermissionErrorCodes.UnableToDeleteFolders);
			}
		}
		
		#endregion

		#region overrides

		/// <summary>
		/// Implementation of the IValidate interface Validate function
		/// </summary>
		public void Validate(ArrayList errors)
		{
			if (null == errors)
			{
				throw new ArgumentNullException();
			}
			m_errors = errors;
			ProbePermission();
		}
		#endregion 

	}
}
