/*
 * Runs the extended add-files flow. A helper wrapping the add command is initialized first, and a
 * modal form lets the user pick files. Only after OK with at least one chosen file does the helper
 * perform the add; its update list is then returned and the helper is cleaned up.
 */
using System.Collections;
using System.Windows.Forms;
using Connectivity.Explorer.Component;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;
using Connectivity.Common;

namespace Connectivity.Explorer.Component
{
	public class AddFilesExtCommand
	{
		public static bool DoAddFilesExtOperation(AddCommandHelper addCmdHelper, string[] filesAndFoldersToAdd, bool topmost, out ArrayList updateList)
		{
			AddExtCommandHelper addExtHelper = new AddExtCommandHelper(addCmdHelper);
			{
			// Assigned before any check so every early return still leaves the out list empty
			// rather than null.
			updateList= new ArrayList();
			if (! addExtHelper.init())
			{
				return false;
			}

			DialogResult result;
			{
				AddFilesExtForm filesExtForm = new AddFilesExtForm(addExtHelper,topmost, filesAndFoldersToAdd);
				result = filesExtForm.ShowDialog();
				filesExtForm.Dispose();
			}

			if (result != DialogResult.OK  || addExtHelper.FilesToAdd == null || addExtHelper.FilesToAdd.Count == 0)
			{
				return false;
			}

      // Repaints the application form after the dialog closes and before the add runs.
      ExplorerApp.Application.RefreshForm();
			bool doneOK = addExtHelper.DoAddFilesExtOperation();

			updateList = addExtHelper.UpdateList;

			addExtHelper.Cleanup();

			return doneOK;
		}
	}
	}
}
