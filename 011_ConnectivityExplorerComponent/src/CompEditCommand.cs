using System;
using Connectivity.Application.VaultBase;
using Connect = Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;
using Connectivity.Services.Document; 
using Connectivity.Explorer.Component;

namespace Connectivity.Explorer.Component
{
  /// <summary>
  /// Defines the Right-Click Component operation on a Root for editing the file.
  /// </summary>
  public class CompEditCommand : Connect.ExplorerCommand
  {
    private EditCommandHelper m_cmdHelper;

    #region internal
    
    /// <summary>
    /// Initializes a new instance of the CompEditCommand class.
    /// </summary>
    public CompEditCommand()
    {
      // UsesNavContainment is set to true in the constructor.
      UsesNavContainment = true;
    }
    #endregion internal

    #region public
    #region exposed
    
    /// <summary>
    /// Provides a method to retrieve the effect of executing this command.
    /// </summary>
    /// <param name="context">Interface to object containing the context of the execution.</param>
    public override void OnExecute(Connect.ExplorerCommandContext context)
    {
      // A failure here is shown to the user; the refresh step below still runs afterwards.
      try
      {
        FileVersion fileVersion = CompUtilities.GetFileVersionFromSingleSelectedComponent(context);
        if (! EditCommand.CheckForRestrictions(fileVersion))
          return;

                Folder  folder = Utilities.GetFolderForSelectedFile(fileVersion.File, true);
        if (folder == null)
        {
          return;
        }
        // Now we know the target operation
        m_cmdHelper  = new EditCommandHelper(fileVersion, folder);
                EditCommand.EditFileVersion(m_cmdHelper);
      }
      catch (System.Exception e)
      {
        Connectivity.Common.CommonMessageBox.Show(e);
      }
      try
      {
        // If the edit never got as far as creating m_cmdHelper, this throws, and the catch falls
        // back to refreshing the whole form.
        System.Collections.ArrayList list = m_cmdHelper.GetRefreshList();

        foreach (File file in list)
        {
                    context.ChangeList.OnUpdate(file as Connect.IExplorerObject, true);
        }
      }
      catch
      {
                Connect.ExplorerApp.Application.RefreshForm();
      }
    }

    /// <summary>
    /// Provides a method to retrieve the state information of this command.
    /// </summary>
    /// <param name="context">Interface to object containing the context of the execution.</param>
    /// <param name="commandState">Object determining the action taken on a command.</param>
    public override void OnUpdate(Connect.ExplorerCommandContext context, ref Connect.ExplorerCommand.CommandState commandState)
    {
      try
      {
        // The command starts out visible and enabled, and EditCommand.UpdateCommandState may then
        // change that for the selected file version.
        commandState.Visible = true;
        commandState.Enabled = true;

        FileVersion fileVersion = CompUtilities.GetFileVersionFromSingleSelectedComponent(context);
        EditCommand.UpdateCommandState(fileVersion, ref commandState);
      }
      catch (System.Exception e)
      {		
                Connectivity.Common.CommonMessageBox.Show(e.Message, Utilities.ResourceUtil.GetString("editError"));
      } 
    }
  	#endregion exposed
	#endregion public
  }
}
