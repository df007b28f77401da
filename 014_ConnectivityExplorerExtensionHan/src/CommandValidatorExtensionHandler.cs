/*
 * Blocks adding or checking in any file whose name ends in one of four extensions, returning false
 * with a pair of localized long and short messages. Null or empty paths, and all other extensions,
 * pass with both messages null. Both validators look only at the file name, so the file need not
 * exist. GenerateDwfs and GenerateBom return true without touching the list.
 */
using System.Collections;
using System.IO;
using Connectivity.Common;
using Connectivity.Explorer.Document;
using Connectivity.Common.Utils;
using Connectivity.Explorer.Framework;
using Path = Connectivity.Common.Utils.Path;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	/// Summary description for CommandValidatorExtensionHandler.
	/// </summary>
	public class CommandValidatorExtensionHandler : ICommandValidatorExtensionHandler
	{
		public CommandValidatorExtensionHandler()
		{
		}

		#region ICommandValidatorExtensionHandler members
		public bool ValidateAddFile(string localFilePath, string virtualRoot, out string longResultMessage, out string shortResultMessage)
		{
			// An empty path is treated as nothing to check, so the command goes ahead.
			if ((localFilePath == null) || (localFilePath.Length == 0))
			{
				longResultMessage = null;
				shortResultMessage = null;
				return true;
			}

			// FileInfo is used only to strip the directory; e.g. C:\w\a.ipt gives a.ipt, which
			// matches .ipt.
			FileInfo fi = new FileInfo(localFilePath);

			if (Path.HasExtension(fi.Name, inventorExtensions))
			{
				longResultMessage = Utilities.ResourceUtil.GetString("addFilesValidatorNoDependenciesLong");
				shortResultMessage = Utilities.ResourceUtil.GetString("addFilesValidatorNoDependenciesShort");
				return false;
			}

			longResultMessage = null;
			shortResultMessage = null;
			return true;
		}

		public bool ValidateCheckinFile(string localFilePath, string virtualRoot, out string longResultMessage, out string shortResultMessage)
		{
			if ((localFilePath == null) || (localFilePath.Length == 0))
			{
				longResultMessage = null;
				shortResultMessage = null;
				return true;
			}
	
			FileInfo fi = new FileInfo(localFilePath);

			// This is the same test as in ValidateAddFile; only the resource keys for the messages
			// differ.
			if (Path.HasExtension(fi.Name, inventorExtensions))
			{
				longResultMessage = Utilities.ResourceUtil.GetString("checkinFilesValidatorNoDependenciesLong");
				shortResultMessage = Utilities.ResourceUtil.GetString("checkinFilesValidatorNoDependenciesShort");
				return false;
			}

			longResultMessage = null;
			shortResultMessage = null;
			return true;
		}

                public bool GenerateDwfs(ArrayList files, out string tempDir)
                {
                    tempDir = string.Empty;
                    return true;
                }

                public bool GenerateBom(ArrayList files, string templateName)
                  {
                    return true;
                }
		#endregion
                 /// <summary>
                 /// Both validators share this array; .ipj and .dwg are not in it, so those files
                 /// pass either check.
                 /// </summary>
                 static readonly string[]  inventorExtensions = new string[] {".iam", ".ipt", ".ipn", ".idw"} ;
	}
}
