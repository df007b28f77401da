/*
 * Builds the status text shown after AutoCAD rename, repair or general rename failures. Each class
 * derives from RenameResult and overrides Message with a localized format string filled with the
 * file names stripped of their paths. Successful results end with a CRLF so several messages can
 * be joined into one report. The error class carries no file names and falls back to a generic
 * localized text when it is given no message.
 */
using Connectivity.Common;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	internal class AutocadRenameFileResult : RenameResult
	{
		public AutocadRenameFileResult(string oldName, string newName, bool success)
			: base(oldName, newName, success)
		{
		}

		public override string Message
		{
			get
			{
				if (Success)
				{
					return
						string.Format(Utilities.ResourceUtil.GetString("renameRenamed"),
						StripOffPath(OldFileName), StripOffPath(NewFileName)) + "\r\n";
				}
				else
				{
					return
						string.Format(Utilities.ResourceUtil.GetString("renameRenameError"),
						StripOffPath(OldFileName), StripOffPath(NewFileName)) + "\r\n";
				}
			}
		}
	}

	internal class AutocadRepairFileResult : RenameResult
	{
		private string m_errorDetails;
		
		public AutocadRepairFileResult(string fileName, bool success)
			: base(fileName, string.Empty, success)
		{
			m_errorDetails = null;
		}
		
		/// <summary>
		/// Details are only used when the repair failed.
		/// </summary>
		public AutocadRepairFileResult(string fileName, bool success, string details)
			: base(fileName, string.Empty, success)
		{
			m_errorDetails = details;
		}
		
		public override string Message
		{
			get
			{
				if (Success)
				{
					return
						string.Format(Utilities.ResourceUtil.GetString("renameRepaired"),
						StripOffPath(OldFileName)) + "\r\n";
				}
				else
				{
					string message =
						string.Format(Utilities.ResourceUtil.GetString("acadRepairError"),
						StripOffPath(OldFileName));

					// The details follow a colon, and the CRLF terminator is added only in this
					// case, so a failure without details ends without one.
					if (m_errorDetails != null)
						message += " : " + m_errorDetails + "\r\n";
					
					return message;
				}
			}
		}
	}

	internal class AutocadRenameErrorResult : RenameResult
	{
		private string m_message;

		/// <summary>
		/// Both names are null, so Message must not depend on them here.
		/// </summary>
		public AutocadRenameErrorResult() : base(null, null, false)
		{
			m_message = null;
		}

		public AutocadRenameErrorResult(string message) : base(null, null, false)
		{
			m_message = message;
		}

		public override string Message
		{
			get
			{
				if (m_message == null)
					return Utilities.ResourceUtil.GetString("renameUnknownError");
				else
					return m_message;
			}
		}
	}
}
