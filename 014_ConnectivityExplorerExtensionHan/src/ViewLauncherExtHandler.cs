/*
 * Tells the host which file types cannot be viewed and opens files for viewing. Assemblies, parts
 * and .idw drawings are passed to a viewer executable, with an optional project file taken from
 * the args table. Every other extension is opened with the application the system has registered
 * for it. The viewer path depends on ApplicationLocations.Version.
 */
using System;
using System.Collections;
using System.IO;
using System.Diagnostics;
using System.Text;

using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
	/// <summary>
	/// Client's view launcher for Inventor.
	/// </summary>
	public class ViewLauncherExtHandler : IViewLauncherExtensionHandler
	{
        #region Constructors
        public ViewLauncherExtHandler()
        {
        }
        #endregion

        #region IViewLauncherExtensionHandler Members

        public string GetViewFileRestriction(string fileName)
        {

            string ret = string.Empty;
            // The extension test uses the cantViewExtensions list. An empty return means the file
            // may be viewed, and any other value is the message to show.
            if (Common.Utils.Path.HasExtension(fileName, cantViewExtensions))
                ret = Utilities.ResourceUtil.GetString("cantViewError");
            return ret;
        }

       
       
        public void LaunchViewer(string fileToView, Hashtable args)
        {
            string projFileLoc = string.Empty;
            // ProjectFile is optional. When the table is null or lacks the key, projFileLoc stays
            // empty and no /S or /IPJ switches are added.
            if (args != null && args.ContainsKey("ProjectFile"))
                projFileLoc = args["ProjectFile"] as string;

            FileInfo fi = new FileInfo(fileToView) ;
            if (!fi.Exists) {
                // A missing file raises a plain Exception with no message before any viewer lookup
                // happens.
                throw new Exception();
            }

            string extension = fi.Extension.ToLower();

            // Get the viewer the user used last time.
            string viewerPath = GetViewerPathForInventorFiles(ApplicationLocations.Version); 
            ApplicationLocations.GetInventorProjectEditorPath();

            if ((extension == ".iam" || extension == ".ipt" || extension == ".idw"))
            {
                // A missing or unknown viewer is reported in a message box and the method returns
                // without throwing.
                if (viewerPath == null || !System.IO.File.Exists(viewerPath))
                {                    
                    // No can do!!  There ain't no viewer!
                    Common.CommonMessageBox.Show(Utilities.ResourceUtil.GetString("noViewerError"), 
                        Utilities.ResourceUtil.GetString("viewError"));
                    return;

                }

                // They have a viewer, and it exists so proceed.
                // Launch the viewer with the [file.ext] and [projectFile.ipj] like so:
                //      "Path/To/The/Viewer" /S /IPJ:"C:\Path\to\project.ipj" "C:/Path/ro/filetoview.iam"
                try
                {
                    StringBuilder viewerArgs = new StringBuilder();
                    // For project p.ipj and file a.iam, the arguments become /S /IPJ:"p.ipj"
                    // "a.iam". Without a project file, they are just "a.iam".
                    if (projFileLoc != string.Empty)
                    {
                        viewerArgs.Append("/S ");
                        viewerArgs.Append("/IPJ:");
                        viewerArgs.Append('\"');
                        viewerArgs.Append(projFileLoc);
                        viewerArgs.Append('\"');
                        viewerArgs.Append(' ');
                    }
                    viewerArgs.Append('\"');
                    viewerArgs.Append(fileToView);
                    viewerArgs.Append('\"');

                    Process.Start(viewerPath, viewerArgs.ToString());
                }
                catch (System.ComponentModel.Win32Exception w)
                {                    
                    // The %1 placeholder in the system error text is replaced with the viewer
                    // path, so the message names the program that failed to start.
                    Common.CommonMessageBox.Show(w.Message.Replace("%1", viewerPath),
                        Utilities.ResourceUtil.GetString("viewError"));
                }

            }
            else
            {
                // Launch it with whatever application is registered.
                Process.Start(fileToView);
            }
        }

        /// <summary>
        /// Version 8 uses GetVoloViewerPath, and every other value uses GetInventorViewerPath.
        /// </summary>
        private string GetViewerPathForInventorFiles(long version)
        {
            if ( version == 8)
              return ApplicationLocations.GetVoloViewerPath();
            else
                return ApplicationLocations.GetInventorViewerPath();
        }
        #endregion

        #region Constants
        private static readonly string[] cantViewExtensions = {
                                                                ".ipj", ".ipn", ".ide", ".idv"
                                                              };
        #endregion
    }

}
