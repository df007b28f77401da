/*
 * Provides two commands that open the file behind a single selected component. Each acts only when
 * exactly one object is selected and resolves it to a file version through CompUtilities. Each
 * checks view restrictions before viewing and shows any exception in a message box.
 * CompViewCommand views through ViewCommand. CompViewInWindowCommand reuses its update logic but
 * views through ViewInWindowCommand.
 */
#region using
using System;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using Connectivity.Services.Component;
using Connectivity.Explorer.Document;
using Connectivity.Common;
#endregion using
namespace Connectivity.Explorer.Component
{
	class CompViewCommand:ExplorerCommand
    {
        public CompViewCommand()
        {
        }

        public override void OnExecute(ExplorerCommandContext context)
        {
            // Only a single item is handled for the moment
            if ((null == context.CurrentSelectionSet) ||
                (context.CurrentSelectionSet.Objects.Count != 1))
                return;

            try
            {
                FileVersion fileVersion = CompUtilities.GetFileVersionFromSingleSelectedComponent(context);
                // A false result from the restriction check ends the command without viewing.
                if (!ViewCommand.CheckForRestrictions(fileVersion))
                    return;

                ViewCommand.ViewFileVersion(fileVersion);
            }
            catch (System.Exception ex)
            {
                CommonMessageBox.Show(ex);
            }
        }

        public override void OnUpdate(ExplorerCommandContext context, ref ExplorerCommand.CommandState commandState)
        {
            // Visibility is only ever raised here; without a navigation selection it keeps
            // whatever value was passed in.
            if (context.NavSelectionSet != null) // there was a component selected..
                commandState.Visible = true;

            try
            {
                FileVersion fileVersion = CompUtilities.GetFileVersionFromSingleSelectedComponent(context);

                // Enabled state is left to ViewCommand, which receives the file version even when
                // it is null.
                ViewCommand.UpdateCommandState(fileVersion, ref commandState);

            }

            catch (System.Exception ex)
            {
                // An exception during update is shown to the user instead of propagating to the
                // caller.
                CommonMessageBox.Show(ex);

            }

        }
    }
    class CompViewInWindowCommand : CompViewCommand
    {
        public CompViewInWindowCommand()
        {

        }
        public override void OnExecute(ExplorerCommandContext context)
        {
            // Only a single item is handled for the moment
            if ((null == context.CurrentSelectionSet) ||
                (context.CurrentSelectionSet.Objects.Count != 1))
                return;

            try
            {
                FileVersion fileVersion = CompUtilities.GetFileVersionFromSingleSelectedComponent(context);
                // Unlike the base command, a null file version is rejected here before the
                // restriction check.
                if (fileVersion == null)
                    return;
                if (!ViewCommand.CheckForRestrictions(fileVersion))
                    return;

                ViewInWindowCommand.ViewFileVersion(fileVersion, true, false);
            }
            catch (System.Exception ex)
            {
                CommonMessageBox.Show(ex);
            }
        }

        /// <summary>
        /// Delegating to the base keeps visibility and enablement identical for both view commands.
        /// </summary>
        public override void OnUpdate(ExplorerCommandContext context, ref ExplorerCommand.CommandState commandState)
        {
            base.OnUpdate(context, ref commandState);
        }
    }
}
