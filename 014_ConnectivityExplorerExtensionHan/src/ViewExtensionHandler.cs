using System;
using System.Collections;
using System.IO;

using Connectivity.Explorer.Document;
using Connectivity.Services.Document;
using Connectivity.Common;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    public class ViewExtensionHandler : IViewExtensionHandler
    {
        private InventorProjectFileUtils m_projectFileUtils;

        public ViewExtensionHandler()
        {
        }
		//This method views the file version passed as an argument
        public void View( FileVersion selectedFileVersion, IViewLauncherExtensionHandler iViewLauncherExtHandler )
        {
			if ( selectedFileVersion == null ) return;
		    //Check whether there is a reason the file should not be viewed
		    string restrictionMsg = iViewLauncherExtHandler.GetViewFileRestriction( selectedFileVersion.Name );
		    if (restrictionMsg != String.Empty)
		    {
				CommonMessageBox.Show(restrictionMsg, Utilities.ResourceUtil.GetString("viewError"));
				return;
		    }
			//First, get a temp directory to download the files into
			string viewerTempDir = ViewUtils.GetViewerTempDir( selectedFileVersion ); 
			DirectoryInfo dir = new DirectoryInfo( viewerTempDir );
			if ( dir.Exists == false )
			{
				//Create the directory
				dir.Create();
    		}

			string fileToView;
			// takeDownload is always false here, because the directory was just created if
			// missing; a full download happens only after a failed first launch.
			bool takeDownload = !dir.Exists;
			// At most two attempts: the second runs only after a non-COM failure, with the temp
			// cache deleted and everything downloaded again.
			for ( int i = 0; i < 2; i++ )
			{
				// A false return means the download failed or a path was too long, so no retry is
				// attempted.
				if ( !PreProcess( takeDownload, viewerTempDir, selectedFileVersion, out fileToView ) )
					return;

				try
				{
					//Launch the application and pass a hashtable with the  properties
					Hashtable myHashTable = new Hashtable();
					// PreProcess builds a new InventorProjectFileUtils on every attempt, so this
					// must run after it.
					EnhancedHierarchyItem projectFile = m_projectFileUtils.ProjectFile;
					if ( projectFile != null )
					{
						myHashTable.Add( "ProjectFile", projectFile.LocalPath );
					}

					//Pass XRef paths
					myHashTable.Add("XREFPATH",m_projectFileUtils.GetXREFPath());

					// pass the file to view and any other required properties (the environment variables)
					iViewLauncherExtHandler.LaunchViewer( fileToView, myHashTable );
				}
				catch ( System.Runtime.InteropServices.COMException )
				{
					// No retry here: a COM failure is reported once, and the loop ends at the
					// break below.
					CommonMessageBox.Show( Utilities.ResourceUtil.GetString("noViewerError"), Utilities.ResourceUtil.GetString("viewError") );
				}
				catch ( System.Exception )
				{
					if ( i == 1 )
					{
						CommonMessageBox.Show( Utilities.ResourceUtil.GetString("unexpectedViewerError"), Utilities.ResourceUtil.GetString("viewError"));
					}
					else    // retry it one more time
					{
						// If the local cache has troubles, this deletion can take care of it
						Connectivity.Explorer.Document.Utilities.DeleteTempDirectory( viewerTempDir );

						// Re-take the downloading
						takeDownload = true;
					}
					continue; // retry
				}

				break; // we have what we want at this point
			}
        }

		/// <summary>
		/// Returns false only when downloading fails or a local path is too long. fileToView stays
		/// null if no item matches the selected file's MasterId.
		/// </summary>
		private bool PreProcess( bool download, string downloadToDir, FileVersion selectedFileVersion, out string fileToView )
		{
			fileToView = null;

			// Start computing the dependency tree to download based on the selected file			
			m_projectFileUtils = new InventorProjectFileUtils();
			
			FileVersion.DependencyRelationEnum linkType = default(FileVersion.DependencyRelationEnum);

			Connectivity.Services.Document.File.Attributes expand = default(Connectivity.Services.Document.File.Attributes);

			ArrayList items = m_projectFileUtils.GetDependents(selectedFileVersion, linkType, false, false, expand);

            // Discard the root path up to the point where it starts at the Vault root, 
            // e.g. supply only "Sub1/Sub2" from "$/Sub1/Sub2"
            string commonRootPath =
                VaultHierarchyItem.FindCommonRootPath(items);

            // This must run before the existence checks and the download, which all rely on each
            // item's LocalPath.
            m_projectFileUtils.FormLocalPathsFromVirtualPaths(items, commonRootPath, downloadToDir);

			if ( download )
			{
				// Download all objects (files) in the ArrayList into the Viewer temp directory
				if ( !EnhancedHierarchyItem.DownloadDirCreationHelper(
									items,
									new EnhancedHierarchyItemDownloadDelegate(MyDownloadDelegate) ) )
				{
					// download failed
					return false;
				}
				
				// complete any post-processing necessary for viewing
				m_projectFileUtils.PostProcess();
			}
			else	// download only anything that wasn't in the cache
			{
				// Partial cache: only items with no local file are fetched, and a failed partial
				// download is not reported.
				ArrayList downloadItems = new ArrayList();
				foreach ( EnhancedHierarchyItem ehi in items )
				{
					try
					{
						FileInfo info = new FileInfo( ehi.LocalPath );
						if ( !info.Exists )
							downloadItems.Add( ehi );
					}
					catch ( PathTooLongException pathEx )
					{
						CommonMessageBox.Show( pathEx );
						return false;
					}
				}
				if ( downloadItems.Count > 0 )
				{
					EnhancedHierarchyItem.DownloadDirCreationHelper(
									downloadItems,
									new EnhancedHierarchyItemDownloadDelegate(MyDownloadDelegate) );
				
					// complete any post-processing necessary for viewing
					m_projectFileUtils.PostProcess();
				}
			}
			
			// find the actual file we want to view from all the files we downloaded
			EnhancedHierarchyItem fileToStart = null;
			foreach ( EnhancedHierarchyItem itm in items )
			{
				// The match uses MasterId, not version, so any version of the selected file in the
				// dependency list counts.
				if ( itm.FileVersion.MasterId == selectedFileVersion.MasterId )
				{
					fileToStart = itm;
					break;
				}
			}

			// set fileToView
			if ( fileToStart != null )
				fileToView = fileToStart.LocalPath;

			return true;
		}

		/// <summary>
		/// Returns false only on MultiSyncException; any other exception propagates to the caller.
		/// </summary>
		private bool MyDownloadDelegate(EnhancedHierarchyItem ehi)
		{
			try
			{
				string localPath = ehi.LocalPath;
        		ehi.FileVersion.DownloadFileVersion( System.IO.Path.GetDirectoryName(localPath), System.IO.Path.GetFileName(localPath), VaultUtils.CommandMultiSiteSyncProvider );

				FileInfo info = new FileInfo( ehi.LocalPath );
				if ( info.Exists )
				{
					// Cached copies are made read-only, so a later partial refresh skips them as
					// already present.
					info.Attributes |= FileAttributes.ReadOnly;
				}                

				return true;
			}
			catch ( MultiSyncException )
			{
				return false;
			}
		}
   }
}
