using Connectivity.Explorer.Framework;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Summary description for CompOptionsCommand.
	/// </summary>
	public class CompOptionsCommand : ExplorerCommand
	{
		public CompOptionsCommand()
		{
		}

		/// <summary>
		/// Called to execute the command.
		/// </summary>
		/// <param name="context"></param>
		public override void OnExecute(ExplorerCommandContext context)
		{
			// The extractor is started before the options dialog opens, because ShowDialog blocks
			// until the user closes it.
			BomExtractorUtils.StartExtractor();

			ShowExtendedOptions();
		}

		/// <summary>
		/// This is static, so the extended options can be opened without a command instance or
		/// context.
		/// </summary>
		public static void ShowExtendedOptions()
		{
			OptionsExtForm dialog = new OptionsExtForm();
			dialog.ShowDialog();
		}
		/// <summary>
		/// Called to update the commands state.
		/// </summary>
		/// <param name="context">the command context</param>
		/// <param name="commandState">Command state</param>
		public override void OnUpdate(ExplorerCommandContext context, ref ExplorerCommand.CommandState commandState)
		{
			// The command is always visible and enabled, whatever the current selection.
			commandState.Visible = true;
			commandState.Enabled = true;
		}
	}
}
