/*
 * Adds an explorer command that opens a five-page report wizard for one selected product
 * component. OnUpdate makes the command visible once a navigation selection exists. It enables the
 * command only when both the navigation selection and the current selection hold exactly one
 * object and that object is a ProductComponent. OnExecute repeats its own selection checks, then
 * calls WizardPreCheckTemplatesFolder before building the dialog. The pre-check asks Reporting for
 * the template files and turns any failure into a message box and a false result, so the wizard
 * opens only when that call succeeds.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;

using Environment = System.Environment;

using Connectivity.Explorer.Framework;
using Connectivity.Common;

namespace Connectivity.Explorer.Component
{
    public class ReportCommand : ExplorerCommand
    {
       
        public ReportCommand()
        {
        }

        #region ExplorerCommand members
        /// <summary>
        /// Does nothing for a null context, for a selection with other than one object, or when
        /// that object is not a ProductComponent.
        /// </summary>
        public override void OnExecute(ExplorerCommandContext context)
        {
            if (context != null)
            {
                ExplorerSelectionSet selectionSet = context.CurrentSelectionSet;

                //Make sure we have only one item selected            
                if ((selectionSet != null) && (selectionSet.Objects.Count == 1))
                {
                    ProductComponent component = selectionSet.Objects[0] as ProductComponent;

                    if (component != null)
                    {
                        // The pre-check runs before any wizard object is created, so a failure
                        // ends the command right after its message box.
                        if ( WizardPreCheckTemplatesFolder() == false )
                        {
                            return;
                        }

                        // The dialog gets this model as its DataModel, so the pages are built
                        // around the selected component.
                        ReportWizardDataModel wizardInfo = new ReportWizardDataModel(component);

                        Connectivity.Explorer.Framework.WizardDialog dialog = new Connectivity.Explorer.Framework.WizardDialog();
                        dialog.DataModel = wizardInfo;
                        dialog.Text = CompUtilities.ResourceUtil.GetString("reportWizardTitle");

                        // Now add the pages.
                        dialog.AddPage(CompUtilities.ResourceUtil.GetString("reportWizardTemplateSelectionTitle"), typeof(ReportWizardTemplateSelection));
                        dialog.AddPage(CompUtilities.ResourceUtil.GetString("reportWizardCustomPropertiesTitle"), typeof(ReportWizardCustomProperties));
                        dialog.AddPage(CompUtilities.ResourceUtil.GetString("reportWizardFilterTitle"), typeof(ReportWizardFilter));
                        dialog.AddPage(CompUtilities.ResourceUtil.GetString("reportWizardSortTitle"), typeof(ReportWizardSort));
                        dialog.AddPage(CompUtilities.ResourceUtil.GetString("reportWizardViewAndSaveTitle"), typeof(ReportWizardViewAndSave));

                        // to avoid controls from being cramped together
                        dialog.MinimumSize = new Size(600, 400);
                        // Opens the dialog at its minimum size of 600 by 400, which the user can
                        // enlarge but not shrink.
                        dialog.Size = dialog.MinimumSize;
                        dialog.ShowDialog();
                      
                    }
                }
            }
        }

        /// <summary>
        /// Starts hidden and disabled, so every early return below leaves a consistent state.
        /// </summary>
        public override void OnUpdate(ExplorerCommandContext context, ref CommandState commandState)
        {
            commandState.Visible = false;
            commandState.Enabled = false;

            ExplorerSelectionSet navSelectionSet = context.NavSelectionSet;

            //If selection set is null, nothing is selected, disable the command
            if (navSelectionSet == null)
                return;

            // Visible as soon as a navigation selection exists even if it cannot be enabled, e.g.
            // two selected navigation objects leave the command visible but disabled.
            commandState.Visible = true;

            if ((navSelectionSet.Objects == null) || (navSelectionSet.Objects.Count != 1))
                return;

            ExplorerSelectionSet selectionSet = context.CurrentSelectionSet;
            if ((selectionSet == null) || (selectionSet.Objects.Count != 1))
                return;

            ProductComponent component = selectionSet.Objects[0] as ProductComponent;

            //Only enable for a single selected component
            if (component != null)
                commandState.Enabled = true;
        }
        #endregion ExplorerCommand members

        #region WizardPreCheck

        /// <summary>
        /// Calls GetReportTemplateFiles only as a probe and discards the file list; returns false
        /// after showing a message if the call throws.
        /// </summary>
        public bool WizardPreCheckTemplatesFolder()
        {
            try
            {
                Reporting.GetReportTemplateFiles();
            }
            catch (Exception ex)
            {
                // This error code gets the two-part message built from the
                // noTemplateFolderTextBegin and noTemplateFolderTextEnd resources, separated by a
                // blank line.
                if (Connectivity.Explorer.Framework.ExplorerApp.ExceptionParser.GetErrorCode(ex).Equals("1000"))
                {
                    CommonMessageBox.Show(CompUtilities.ResourceUtil.GetString("noTemplateFolderTextBegin") + Environment.NewLine + Environment.NewLine + CompUtilities.ResourceUtil.GetString("noTemplateFolderTextEnd"), CompUtilities.ResourceUtil.GetString("templateFileMappingErrorTitle"), Connectivity.Common.ButtonType.OK, MessageBoxIcon.Hand);
                }
                else
                {
                    // Any other failure is shown through the exception overload of
                    // CommonMessageBox.
                    CommonMessageBox.Show(ex);
                }
                return false;
            }
            return true;
        }
        
        #endregion
    }
}
