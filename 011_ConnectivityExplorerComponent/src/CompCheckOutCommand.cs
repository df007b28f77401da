using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Connectivity.Services.Component;

namespace Connectivity.Explorer.Component
{
    /// <summary>
    /// Checks out the files behind the selected components, along with their dependent files.
    /// </summary>
    class CompCheckOutCommand : ExplorerCommand
    {
        public override void OnExecute(ExplorerCommandContext context)
        {
            // Remove any virtual components
            ExplorerSelectionSet selectionSet = CompUtilities.RemoveVirtualComponentFromComponentSelectionSet(
                context.CurrentSelectionSet);

          //It was observed that the selection set holded duplicate files which are referred by the two different components.
          //This was casuing the issue as under situation in which file from one of the component is already 
          //Checked out then checking out the file from the another component(which is referred by the first one).
          //It was not allowing to do so and throwing exception.
          //This change is introduce to remove the duplicate files from the Selection set as soon as they get into checking out the files.
          CompUtilities.RemoveDuplicateFileMastersFromComponentSelectionSet(selectionSet);

            // The null check comes after the duplicate removal, so that call must tolerate a null
            // set.
            if (null == selectionSet)
            {
                CheckOutCommand.CriticalError("checkOutInitError");
                return;
            }

            if (0 == selectionSet.Objects.Count)
            {
                CheckOutCommand.CriticalError("checkOutNoItemsSelectedError");
                return;
            }

            // make sure the selectionset is up to date
            ArrayList fvl = CompUtilities.RefreshFileVersionListFromSelectionSet(selectionSet);

            // if selection set items are missing then error
            if (null != fvl && selectionSet.Objects.Count != fvl.Count)
            {
                // A refresh count that differs from the selection means items disappeared or
                // changed since they were selected.
                CheckOutCommand.CriticalError("itemsLostFromSelectionSet");
                return;
            }

            // A null folder ends the command silently, with no error message.
            Folder commonFolder = Utilities.FindCommonFolder(fvl);
            if (commonFolder == null)
                return;

            // The wait cursor is only reset at the end of the method, so an exception in
            // DoCheckOut leaves it set.
            Cursor.Current = Cursors.WaitCursor;

            // get the components from the selection set
            ArrayList components = CompUtilities.GetDefinitionsFromSelectionSet(selectionSet);
            IGetDependencies dep = new ComponentGetDependencies(components);

            CheckOutCommand.CheckOutDataModel dataModel = new CheckOutCommand.CheckOutDataModel(
                dep, commonFolder, false, !Connectivity.Explorer.Document.KnowledgeVaults.GetEnforceWorkingFolder());

            // The data model's lists are read only after the check-out has run.
            CheckOutCommand.DoCheckOut(dataModel);
            try
            {
                if (dataModel.SelectedFiles != null && dataModel.SelectedFiles.Count > 0)
                {
                    // update the explorer tree after we have checked out all of the files.
                    foreach (EnhancedHierarchyItem ehi in dataModel.SelectedFiles)
                    {
                        context.ChangeList.OnUpdate(ehi.File as IExplorerObject, true);
                    }
                }
                // Files removed because of restrictions are refreshed too, so their tree nodes
                // also show current state.
                if (dataModel.FilesRemovedDueToRestricions != null && dataModel.FilesRemovedDueToRestricions.Count > 0)
                {
                    foreach (EnhancedHierarchyItem ehi in dataModel.FilesRemovedDueToRestricions)
                    {
                        context.ChangeList.OnUpdate(ehi.File as IExplorerObject, true);
                    }
                }
            }
            catch
            {
                // If any single-item update fails, the whole form is refreshed in its place.
                ExplorerApp.Application.RefreshForm();
            }

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Enabled only when there is a usable selection outside the navigation pane and every
        /// definition file can be checked out.
        /// </summary>
        public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
        {
            commandState.Enabled = true;
            commandState.Visible = true;

            if (context.NavSelectionSet != null)
            {
                // When the navigation pane holds the current selection, the command is disabled.
                if (context.CurrentSelectionSet == context.NavSelectionSet)
                {
                    commandState.Enabled = false;
                    commandState.Checked = false;
                    return;
                }
                ExplorerSelectionSet selectionSet = context.NavSelectionSet;
                if (selectionSet.Objects.Count == 1 && !(selectionSet.Objects[0] is Folder))
                {
                    // disable when we are in nav pane and one item is selected that's not a folder.
                    commandState.Enabled = false;
                    commandState.Checked = false;
                    return;
                }
            }

            ExplorerSelectionSet filteredSet = CompUtilities.RemoveVirtualComponentFromComponentSelectionSet(
                context.CurrentSelectionSet);

            // Nothing usable selected or nothing selected at all
            if (null == filteredSet || 1 > filteredSet.Objects.Count)
            {
                commandState.Enabled = false;
                return;
            }

            // Disable if any files are already checked out or locked
            foreach (object obj in filteredSet.Objects)
            {
                ProductComponent component = obj as ProductComponent;
                if (component == null)
                    continue;
                FileVersion fileVersion = component.DefinitionFileVersion;
                if (fileVersion != null)
                {
                    if (fileVersion.File.CheckedOut || fileVersion.File.Locked)
                    {
                        commandState.Enabled = false;
                        return;
                    }
                }
                else
                {
                    // A component with no definition file has nothing to check out, so the command
                    // is disabled.
                    commandState.Enabled = false;
                    return;
                }
            }


            // Disable if the selection holds invalid objects
            if (CompUtilities.HasInvalidObjsInSelectionList(context))
            {
                commandState.Enabled = false;
                return;
            }

            commandState.Checked = false;
        }
    }
}
