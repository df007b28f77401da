using System;
using System.Collections;
using System.IO;
using Connectivity.Common;
using Connectivity.Common.BatchPlot;
using Connectivity.Explorer.BatchPlot;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using File = Connectivity.Services.Document.File;

namespace Connectivity.Explorer.Document
{
	/// <summary>
	/// File command: prints the selected file through its file type's print handler
	/// ("document.batchplot"): its local copy and the files it references (downloaded where
	/// missing), each page the handler lists printed as the handler sets it up. Off where the
	/// file type has no print handler.
	/// </summary>
	public class FileBatchPlotCommand : FileHandlerCommand<IPrintHandler>
	{
		public FileBatchPlotCommand() : base("document.batchplot")
		{
		}

		protected override void Execute(ExplorerCommandContext context, FileVersion fileVersion, IPrintHandler handler)
		{
			try
			{
				ArrayList nodes = new GetFileVersionDependentsHelper(fileVersion).GetChildDependents(true, false, File.Attributes.None);
				new GetFileVersionDependentsHelper().GetVirtualPaths(nodes);
				FileOperation.Download(nodes);
				PluginOperationNode root = (PluginOperationNode)nodes[0];
				foreach (Page page in handler.Pages(new FileInfo(root.LocalPath)))
				{
					handler.Print(new VaultPage(page.File, page.Sheet, fileVersion)
					{
						Device = page.Device, Size = page.Size, Setup = page.Setup, Copies = page.Copies, Location = root.VirtualPath
					});
				}
			}
			catch (Exception ex)
			{
				CommonMessageBox.Show(ExplorerApp.ExceptionParser.GetMessage(ex), "Batch Plot");
			}
			finally
			{
				IDisposable host = handler as IDisposable;
				if (host != null)
					host.Dispose();
			}
		}
	}
}
