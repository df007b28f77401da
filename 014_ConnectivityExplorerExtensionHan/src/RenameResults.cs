/*
 * Result types for the rename cache; each turns its success flag and file names into a localized
 * message built from resource templates. Constructors pass the old name, new name and success flag
 * to the RenameResult base, and names in messages go through its StripOffPath. Most messages end
 * with a line break, and successful repair and part number messages add a blank line.
 */
using System;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	internal class InventorRenameErrorResult : RenameResult
	{
		private string m_message;

		/// <summary>
		/// With no message, Message falls back to the localized unknown-error text.
		/// </summary>
		public InventorRenameErrorResult() : base(null, null, false)
		{
			m_message = null;
		}

		public InventorRenameErrorResult(string message) : base(null, null, false)
		{
			m_message = message;
		}

		public override string Message
		{
			get
			{
				if (m_message == null)
				{
					return Utilities.ResourceUtil.GetString("renameUnknownError");
				}
				else
				{
					return m_message;
				}
			}
		}
	}

	/// <summary>
	/// Reports the swap of one reference inside a parent; on success its message is empty.
	/// </summary>
	internal class InventorRenameReferenceReplaceResult : RenameResult
	{
		private string m_parentFileName;
		private string m_customMessage = string.Empty;

		public InventorRenameReferenceReplaceResult(string oldName, string newName,
			string parentName, bool success) : base(oldName, newName, success)
		{
			m_parentFileName = parentName;
		}

		/// <summary>
		/// ReplaceReferencedFile sets this to the exception text. When non-empty, the failure
		/// message uses the exception template with this text as its first argument, ahead of the
		/// three names.
		/// </summary>
		public string CustomMessage
		{
			set { m_customMessage = value; }
			get { return m_customMessage; }
		}

		public override string Message
		{
			get
			{
				if (Success)
					return String.Empty;

				if (m_customMessage.Length > 0)
				{
					return String.Format(Utilities.ResourceUtil.GetString("renameReplaceReferenceException"),
						m_customMessage,
						StripOffPath(OldFileName),
						StripOffPath(NewFileName),
						StripOffPath(m_parentFileName)) + "\r\n";
				}
				else
				{
					return String.Format(Utilities.ResourceUtil.GetString("renameReplaceReferenceError"),
						StripOffPath(OldFileName),
						StripOffPath(NewFileName),
						StripOffPath(m_parentFileName)) + "\r\n";
				}
			}
		}
	}

	/// <summary>
	/// Reports one file copy, choosing the success or error template over the stripped old and new
	/// names.
	/// </summary>
	internal class InventorRenameFileResult : RenameResult
	{
		public InventorRenameFileResult(string oldName, string newName, bool success)
			: base(oldName, newName, success) {}

		public override string Message
		{
			get
			{
				string msg;
				if (Success)
				{
					msg =  String.Format(Utilities.ResourceUtil.GetString("renameRenamed"),
						StripOffPath(OldFileName),
						StripOffPath(NewFileName)) + "\r\n";
				}
				else
				{
					msg = String.Format(Utilities.ResourceUtil.GetString("renameRenameError"),
						StripOffPath(OldFileName),
						StripOffPath(NewFileName)) + "\r\n";
				}
				return msg;
			}
		}
	}

	/// <summary>
	/// Reports one folder rename from UpdateFactoryFolders with the same two-template layout as the
	/// file result.
	/// </summary>
	internal class InventorRenameFolderResult : RenameResult
	{
		public InventorRenameFolderResult(string oldName, string newName, bool success)
			: base(oldName, newName, success) {}

		public override string Message
		{
			get
			{
				string msg;
				if (Success)
				{
					msg =  String.Format(Utilities.ResourceUtil.GetString("renameFolderRenamed"),
						StripOffPath(OldFileName),
						StripOffPath(NewFileName)) + "\r\n";
				}
				else
				{
					msg = String.Format(Utilities.ResourceUtil.GetString("renameFolderRenameError"),
						StripOffPath(OldFileName),
						StripOffPath(NewFileName)) + "\r\n";
				}
				return msg;
			}
		}
	}

	/// <summary>
	/// Reports saving a parent or failing to open it. The new name is always empty, so only the old
	/// name is formatted, and a failure without details gets no trailing line break.
	/// </summary>
	internal class InventorRepairFileResult : RenameResult
	{
		private string m_errorDetails;

		public InventorRepairFileResult(string fileName, bool success)
			: base(fileName, string.Empty, success)
		{
			m_errorDetails = null;
		}

		public InventorRepairFileResult(string fileName, bool success, string details)
			: base(fileName, string.Empty, success)
		{
			m_errorDetails = details;
		}

		public override string Message
		{
			get
			{
				string msg;
				if (Success)
				{
					msg =  String.Format(Utilities.ResourceUtil.GetString("renameRepaired"),
						StripOffPath(OldFileName)) + "\r\n\r\n";
				}
				else
				{
					msg = String.Format(Utilities.ResourceUtil.GetString("renameRepairError"),
						StripOffPath(OldFileName));
					if (m_errorDetails != null)
					{
						msg += " : " + m_errorDetails + "\r\n";
					}
				}
				return msg;
			}
		}
	}

	/// <summary>
	/// Laid out like the repair result, but a failure message gets no line break even when details
	/// are appended.
	/// </summary>
	internal class InventorUpdatePartNumberResult : RenameResult
	{
		private string m_errorDetails;

		public InventorUpdatePartNumberResult(string fileName, bool success)
		: base(fileName, string.Empty, success)
		{
			m_errorDetails = null;
		}

		public InventorUpdatePartNumberResult(string fileName, bool success, string details)
			: base(fileName, string.Empty, success)
		{
			m_errorDetails = details;
		}

		public override string Message
		{
			get
			{
				string msg;
				if (Success)
				{
					msg =  String.Format(Utilities.ResourceUtil.GetString("renameUpdatePartNumber"),
										 StripOffPath(OldFileName)) + "\r\n\r\n";
				}
				else
				{
					msg = String.Format(Utilities.ResourceUtil.GetString("renameUpdatePartNumberWarning"),
										StripOffPath(OldFileName));
					if (m_errorDetails != null)
					{
						msg += " : " + m_errorDetails;
					}
				}
				return msg;
			}
		}
	}
}  // namespace Connectivity.Explorer.ExtensionHandlerInventor
