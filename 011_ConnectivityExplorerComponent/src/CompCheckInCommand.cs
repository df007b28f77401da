namespace Connectivity.Explorer.Component
{
    using System;
    using System.Collections;
    using Connectivity.Explorer.Document;
    using Connectivity.Explorer.Framework;
    using Connectivity.Services.Document;
    using File = Connectivity.Services.Document.File;

    /// <summary>
    /// Command that checks in the files of the selected components. Virtual components are removed
    /// from the selection first, so a selection made only of them does nothing.
    /// </summary>
    public class CompCheckInCommand : ExplorerCommand
    {
        /// <summary>
        ///  Constructor
        /// </summary>
        public CompCheckInCommand()
        {
        }

        /// <summary>
        /// Virtual component is not allowed to check in/out. So remove it from the selection and continue command.
        /// </summary>
        public override void OnExecute(ExplorerCommandContext context)
        {
            // Every later step uses this filtered set, never context.CurrentSelectionSet, so
            // virtual components never reach the checkin.
            ExplorerSelectionSet currentSelectionSet = CompUtilities.RemoveVirtualComponentFromComponentSelectionSet(context.CurrentSelectionSet);
            ArrayList fileVersionSelectionSet;
            // Check for any error cases like unnecessary component files taking part in a checkin operation or empty selection
            if (!CheckForComponentBadData(currentSelectionSet, out fileVersionSelectionSet))
            {
                // This returns without any change when CheckInCommand.ErrorPrompt reports a
                // problem with the selection.
                return;
            }

            // If we reach this point the fileVersionSelectionSet has atleast one item
            Folder checkInTargetFolder = Utilities.FindCommonFolder(fileVersionSelectionSet);
            // This exit comes before the wait cursor is set, so there is no cursor to restore
            // here.
            if (checkInTargetFolder == null)
            {
                return;
            }

            // Done with error checks and the files can now be checked in
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            // Get the component definition from the current Selection set
            ArrayList inventorComponentDefinitionSet = CompUtilities.GetDefinitionsFromSelectionSet(currentSelectionSet);

            IGetDependencies processor = new ComponentGetDependencies(inventorComponentDefinitionSet);
            ArrayList updateItemList;
            CheckInCommand.DoCheckinOperation(processor, checkInTargetFolder, false, out updateItemList);

            if (updateItemList != null && updateItemList.Count > 0)
            {
                try
                {
                    // Each item is either an addition of Child under Parent or an update of Child.
                    // Items flagged as neither are skipped.
                    foreach (UpdateItem updateItem in updateItemList)
                    {
                        if (updateItem.Addition)
                        {
                            context.ChangeList.OnAddition(updateItem.Child, updateItem.Parent);
                        }
                        else if (updateItem.Update)
                        {
                            context.ChangeList.OnUpdate(updateItem.Child, true);
                        }
                    }
                }
                catch
                {
                    // If recording the changes throws, the exception is swallowed and the whole
                    // form is refreshed instead.
                    ExplorerApp.Application.RefreshForm();
                }
            }

            // Normal cursor
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// If the command is executed or not depends on the return value of OnUpdate().
        /// </summary>
        public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
        {
            commandState.Visible = true;
            // Check In interface should be enabled for component files.
            commandState.Enabled = true;
            // The command is enabled only when, after virtual components are removed, the set is
            // non-empty, all its files are checked out and no selected object is invalid.
            ExplorerSelectionSet currentSelectionSet = CompUtilities.RemoveVirtualComponentFromComponentSelectionSet(context.CurrentSelectionSet);

            if (currentSelectionSet == null || currentSelectionSet.Objects.Count < 1)
            {
                commandState.Enabled = false;
                return;
            }

            if (!CompUtilities.FilesInSelectionSetAreCheckedOutForComponent(currentSelectionSet))
            {
                commandState.Enabled = false;
                return;
            }

            // Check if any selected item has been invalidated
            if (CompUtilities.HasInvalidObjsInSelectionList(context))
            {
                commandState.Enabled = false;
                return;
            }
        }

        /// <summary>
        /// Error handling for the selection set
        /// </summary>
        public static bool CheckForComponentBadData(ExplorerSelectionSet currentSelectionSet, out ArrayList fileVersionSelectionList)
        {
            fileVersionSelectionList = new ArrayList();
            // This changes the selection set in place. It must run before the file version list is
            // built so each file master appears only once.
            CompUtilities.RemoveDuplicateFileMastersFromComponentSelectionSet(currentSelectionSet);
            fileVersionSelectionList = CompUtilities.RefreshFileVersionListFromSelectionSet(currentSelectionSet);

            if (CheckInCommand.ErrorPrompt(currentSelectionSet, fileVersionSelectionList))
            {
                return false;
            }
            return true;
        }
    }
}
