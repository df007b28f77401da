/*
 * Refuses adding or checking in drawing, DGN and ACE configuration or project files through this
 * path, and returns localized long and short messages that explain the refusal; any other file
 * passes with null messages. The DWF and BOM generation hooks do no work and report success.
 */
using System.Collections;

using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	public class CommandValidatorExtensionHandler : ICommandValidatorExtensionHandler
	{
		#region Constructors
		public CommandValidatorExtensionHandler()
		{
		}
		#endregion Constructors

		#region ICommandValidatorExtensionHandler members
		public bool ValidateAddFile(string localFilePath, string virtualRoot, out string longResultMessage, out string shortResultMessage)
		{
			// The same four file-type checks appear in ValidateCheckinFile, so a file type added
			// to one list is not picked up by the other.
			if (FixReferenceUtils.IsDwgFile(localFilePath) ||
				FixReferenceUtils.IsAceConfigFile(localFilePath) ||
				FixReferenceUtils.IsAceProjectFile(localFilePath) ||
				FixReferenceUtils.IsDgnFile(localFilePath))
			{
				longResultMessage = Utilities.ResourceUtil.GetString("addFilesValidatorNoDependenciesLong");
				shortResultMessage = Utilities.ResourceUtil.GetString("addFilesValidatorNoDependenciesShort");
				return false;
			}

			// Both out parameters must be assigned on every path; null means there is no message
			// to show for an accepted file.
			longResultMessage = null;
			shortResultMessage = null;
			return true;
		}

		public bool ValidateCheckinFile(string localFilePath, string virtualRoot, out string longResultMessage, out string shortResultMessage)
		{
			if (FixReferenceUtils.IsDwgFile(localFilePath) || 
				FixReferenceUtils.IsAceConfigFile(localFilePath) || 
				FixReferenceUtils.IsAceProjectFile(localFilePath) ||
				FixReferenceUtils.IsDgnFile(localFilePath)) 
			{
				longResultMessage = Utilities.ResourceUtil.GetString("checkinFilesValidatorNoDependenciesLong");
				shortResultMessage = Utilities.ResourceUtil.GetString("checkinFilesValidatorNoDependenciesShort");
				return false;
			}
			
			longResultMessage = null;
			shortResultMessage = null;
			return true;
		}
		
		/// <summary>
		/// Returns true with an empty tempDir whatever files are passed.
		/// </summary>
		public bool GenerateDwfs(ArrayList files, out string tempDir)
		{
			// Not implemented
			tempDir = string.Empty;
			return true;
		}

		public bool GenerateBom(ArrayList files, string templateName)
		{
			// Not implemented
			return true;
		}
		#endregion ICommandValidatorExtensionHandler members


	}
}
