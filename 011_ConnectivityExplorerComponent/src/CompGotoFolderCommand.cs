/*
 * Implements the Go To Folder command for a selected component. OnUpdate enables it only when the
 * selection resolves to a single component's file version. OnExecute refreshes the file versions
 * behind the selection and stops with an error message if any selected item no longer resolves or
 * the file is cloaked. Otherwise it opens a modal dialog of folders for the first file version.
 */
using System;
using System.Text;
using System.Collections;
using System.Windows.Forms;


// Explorer Interfaces
using Connectivity.Explorer.Framework;

// Services
using Connectivity.Services.Document;

// Nav Services
using Connectivity.Services.Component;

using ResourceUtil = Connectivity.Explorer.Document.Utilities.ResourceUtil;
using Connectivity.Explorer.Document;
using Connectivity.Common;

namespace Connectivity.Explorer.Component
{
    public class CompGotoFolderCommand : ExplorerCommand
    {
        public CompGotoFolderCommand()
        {
        }

        public override void OnExecute(ExplorerCommandContext context)
        {
            ExplorerSelectionSet rawSelectionSet = context.CurrentSelectionSet;
            ArrayList selectedFiles = CompUtilities.RefreshFileVersionListFromSelectionSet(rawSelectionSet);

            // The refreshed list is shorter than the selection when some selected objects no
            // longer map to a file version, so the command aborts instead of acting on a partial
            // set.
            if (rawSelectionSet.Objects.Count != selectedFiles.Count)
            {
                CommonMessageBox.Show(
                    ResourceUtil.GetString("itemsLostFromSelectionSet"),
                    ResourceUtil.GetString("errorDlgTitle"));
                return;
            }

            // Only the first refreshed entry is used; an entry that is not a FileVersion ends the
            // command without a message.
            FileVersion selectedFileVersion = selectedFiles[0] as FileVersion;
            if (selectedFileVersion == null)
                return;

            // A cloaked file cannot be reached, so its folders are not shown.
            if (selectedFileVersion.File.Cloaked )
            {
                CommonMessageBox.Show(ResourceUtil.GetString("fileIsInaccessible"), ResourceUtil.GetString("errorDlgTitle"));
                return;
            }

            ShowFoldersDialog dlg = new ShowFoldersDialog(selectedFileVersion);
            dlg.ShowDialog();
        }

        public override void OnUpdate(ExplorerCommandContext context, ref ExplorerCommand.CommandState commandState)
        {
            // Starts visible and enabled, then disables only when no file version comes from a
            // single selected component.
            commandState.Visible = true;
            commandState.Enabled = true;

            FileVersion selectedFileVersion = CompUtilities.GetFileVersionFromSingleSelectedComponent(context);
            if (selectedFileVersion == null)
            {
                commandState.Enabled = false;
            }
        }
    }
}
