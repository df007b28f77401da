using System;
using System.Collections;
using System.IO;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// A file-type extension: for a command key ("document.edit", "document.commandvalidator" ...)
	/// it makes a new command handler, or null when it has none for the file.
	/// </summary>
	public interface IExtHandler
	{
		object GetDefaultCommandHandler(string command);
		object GetCommandHandler(string command, string filename, string fileClass);
	}

	/// <summary>Checks files before they are added or checked in, and makes their DWFs and BOMs.</summary>
	public interface ICommandValidatorExtensionHandler
	{
		bool ValidateAddFile(string localPath, string virtualRoot, out string longMsg, out string shortMsg);
		bool ValidateCheckinFile(string localPath, string virtualRoot, out string longMsg, out string shortMsg);
		bool GenerateDwfs(ArrayList files, out string tempDir);
		bool GenerateBom(ArrayList files, string templateName);
	}

	/// <summary>The handlers for files no extension claims.</summary>
	public class DefaultExtHandler : IExtHandler
	{
		public DefaultExtHandler()
		{
		}

		public object GetDefaultCommandHandler(string command)
		{
			switch (command)
			{
				case "document.commandvalidator":
					return new DefaultCommandValidator();
				default:
					return null;
			}
		}

		public object GetCommandHandler(string command, string filename, string fileClass)
		{
			return GetDefaultCommandHandler(command);
		}

		/// <summary>
		/// Any file that exists may be added or checked in; a plain file has no DWF or BOM to make,
		/// so those steps succeed with nothing made.
		/// </summary>
		private class DefaultCommandValidator : ICommandValidatorExtensionHandler
		{
			public bool ValidateAddFile(string localPath, string virtualRoot, out string longMsg, out string shortMsg)
			{
				return Validate(localPath, out longMsg, out shortMsg);
			}

			public bool ValidateCheckinFile(string localPath, string virtualRoot, out string longMsg, out string shortMsg)
			{
				return Validate(localPath, out longMsg, out shortMsg);
			}

			private static bool Validate(string localPath, out string longMsg, out string shortMsg)
			{
				if (File.Exists(localPath))
				{
					longMsg = shortMsg = string.Empty;
					return true;
				}
				shortMsg = "File not found";
				longMsg = "The file " + localPath + " does not exist.";
				return false;
			}

			public bool GenerateDwfs(ArrayList files, out string tempDir)
			{
				tempDir = null;
				return true;
			}

			public bool GenerateBom(ArrayList files, string templateName)
			{
				return true;
			}
		}
	}
}
