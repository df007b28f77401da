/*
 * Adds an explorer command that shows a MultiDefinitionsForm for one selected ProductComponent.
 * The command is always visible and is enabled only when the current selection holds exactly one
 * ProductComponent. OnExecute checks the selection again and shows any exception from building or
 * showing the form in a message box instead of letting it propagate.
 */
using System;
using System.Windows.Forms;

using Connectivity.Explorer.Framework;

using Connectivity.Common;

namespace Connectivity.Explorer.Component
{
	class ShowMultiDefsCommand : ExplorerCommand
	{
		public ShowMultiDefsCommand()
		{}

		public override void OnExecute(Connectivity.Explorer.Framework.ExplorerCommandContext context)
		{
			try
			{
                if (context.CurrentSelectionSet == null || context.CurrentSelectionSet.Objects.Count != 1)
                {
                    return;
                }

                // Even with exactly one object selected, this may return null; in that case no
                // form is shown.
                ProductComponent component = CompUtilities.GetSingleSelectedComponent(context);
                if (component == null)
                {
                    return;
                }

				
				MultiDefinitionsForm form = new MultiDefinitionsForm(component);
				form.ShowDialog();
			}
			catch (Exception ex)
			{
				CommonMessageBox.Show(ex);
                return;
			}
		}

        // allow the command only for a single selected component
        public override void OnUpdate(Connectivity.Explorer.Framework.ExplorerCommandContext context, ref CommandState commandState)
		{
			commandState.Visible = true;
            if (context.CurrentSelectionSet == null ||context.CurrentSelectionSet.Objects.Count != 1)
            {
                return;
            }

            if (context.CurrentSelectionSet.GetSingleSelection() is ProductComponent)
			{
				commandState.Enabled = true;
			}
		}
	}
}
