/*
 * Command that adds a shortcut to one selected product component. OnUpdate keeps the command
 * visible and enables it only when exactly one object is selected and that object is a
 * ProductComponent. OnExecute checks the selection again, picks a destination folder, and
 * registers a new Shortcut with the application's shortcut manager.
 */
using System;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Framework.ShortcutMgr;

namespace Connectivity.Explorer.Component
{
    /// <summary>
    /// Summary description for CompCreateShortcutCommand.
    /// </summary>
    public class CompCreateShortcutCommand : ExplorerCommand
    {
        /// <summary>
        /// Flags the command as working with the navigation control; OnExecute reads the navigation
        /// selection in context.NavSelectionSet to choose where the shortcut goes.
        /// </summary>
        public CompCreateShortcutCommand()
        {
            //Indicate that this command work on navigation control
            UsesNavContainment = true;
        }

        /// <summary>
        /// Update the explorer command state.
        /// </summary>
        /// <param name="context"></param>
        /// <param name="commandState"></param>
        public override void OnUpdate(ExplorerCommandContext context, ref CommandState
                commandState)
        {
            commandState.Visible = true;
            // Enabled is only ever set to true here; on a null, empty or multiple selection it
            // keeps the value commandState came in with.
            if (null == context.CurrentSelectionSet || 1 != context.CurrentSelectionSet.Objects.Count)
            {
                return;
            }

            IExplorerObject obj = context.CurrentSelectionSet.GetSingleSelection();
            if (obj is ProductComponent)
            {
                commandState.Enabled = true;
            }

        }

        /// <summary>
        /// Create a shortcut to the selected component in the destination folder.
        /// </summary>
        /// <param name="context"></param>
        public override void OnExecute(ExplorerCommandContext context)
        {
            try
            {
                if (null == context.CurrentSelectionSet ||
                        1 != context.CurrentSelectionSet.Objects.Count)
                {
                    return;
                }

                ProductComponent sourceComp = CompUtilities.GetSingleSelectedComponent(
                        context);
                if (null == sourceComp)
                {
                    return;
                }

                Connectivity.Services.Document.Folder nodeDestFolder;
                // With no navigation selection, the component's own folder is used. A navigation
                // selection that is not a Folder gives null from the as cast and falls through to
                // the root folder below, and so does a component whose Folder is null.
                if (null == context.NavSelectionSet)
                {
                    nodeDestFolder = sourceComp.Folder;
                }
                else
                {
                    nodeDestFolder = context.NavSelectionSet.GetSingleSelection() as
                            Connectivity.Services.Document.Folder;
                }

                if (null == nodeDestFolder)
                {
                    nodeDestFolder = Connectivity.Explorer.Document.Folders.GetRootFolder();
                }
                // The root folder lookup can still give null, and then no shortcut is made.
                if (null == nodeDestFolder)
                {
                    return;
                }

                Shortcut shortcut = new Shortcut(
                        (object)nodeDestFolder as IExplorerTreenode, sourceComp);
                ExplorerApp.ShortcutMgr.AddShortcutNode(shortcut);
            }
            catch (Exception ex)
            {
                // Any failure, including one from the shortcut manager, is shown to the user
                // instead of being passed up to the command framework.
                Connectivity.Common.CommonMessageBox.Show(ex);
            }
        }
    }
}
