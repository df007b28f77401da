/*
 * Opens a file for viewing, handling only DWG files. They go to the configured DWG viewer when it
 * exists and otherwise to the shell's default application, and other extensions are ignored.
 */
using System;
using System.IO;
using System.Text;
using System.Diagnostics;
using System.Collections;
using System.Windows.Forms;

using Connectivity.Common;

using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	public class ViewLauncherExtHandler : IViewLauncherExtensionHandler
	{
		public ViewLauncherExtHandler()
		{
		}

		#region IViewLauncherExtensionHandler Members
		
		public string GetViewFileRestriction(string fileName)
		{
			return String.Empty;
		}

		public void LaunchViewer(string fileToView, Hashtable args)
		{
			FileInfo fi				= new FileInfo( fileToView );

			// A missing file throws a plain Exception with no message.
			if(!fi.Exists)
				throw new Exception();

			string fileType			= fi.Extension.ToLower();

			if( fileType == ".dwg" )
			{
				string dwgViewer = ApplicationLocations.GetDwgViewerPath();

				// Without a usable viewer, the shell opens the file with its associated program.
				if( dwgViewer == null || !File.Exists( dwgViewer ) )
				{
					Process.Start( fileToView );
					return;
				}

				try
				{
					Process.Start( dwgViewer, ResourceUtil.DoubleQuote( fileToView ) );
				}
				catch(System.ComponentModel.Win32Exception ex)
				{
					// Launch failures are shown to the user instead of propagating, with any "%1"
					// in the system message replaced by the viewer path.
					CommonMessageBox.Show( ex.Message.Replace("%1", dwgViewer), Utilities.ResourceUtil.GetString("viewError") );
				}
			}
		}

		#endregion
	}
}
