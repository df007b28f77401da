using System;
using System.Collections;
using CompUtil = Connectivity.Explorer.Component.CompUtilities;
using Connectivity.Explorer.Document;
using Connectivity.BOM.BOMInterfaces;
using Connectivity.Services.Document;
using System.IO;
using Connectivity.Proxies.Document;

namespace Connectivity.Explorer.Component
{

	/// <summary>
	/// AddExtCommandHelper - the command helper class for adding files with BOM and DWF generation
	/// </summary>
	public class AddExtCommandHelper : AddCommandHelper
	{
		#region Data

		/// <summary>
		/// Defaults to true before init runs; init overwrites it with the saved preference.
		/// </summary>
		private bool m_bGenerateDwfs = true;
		private bool m_bApplyToAllFiles;
		private bool m_bExtractBom;
		private IExtractionTemplate m_extractTemplate;
		/// <summary>
		/// Maps a handler's runtime type to the first handler instance seen for it, so all files of
		/// one handler type share one instance as a key in m_hashExtHandlerToFiles.
		/// </summary>
		private Hashtable m_hashExtHandlerTypeToData = new Hashtable();
		/// <summary>
		/// Maps each shared handler instance to the ArrayList of AddFilesVaultHierarchyItem objects
		/// it must process.
		/// </summary>
		private Hashtable m_hashExtHandlerToFiles = new Hashtable();
		/// <summary>
		/// Every ExtendedAddObjectInfo that passed BOM and DWF generation, used later for copying
		/// results back, reporting errors and deleting DWFs.
		/// </summary>
		private ArrayList m_extendedObjs = new ArrayList();
		private ArrayList m_tempDwfDirectories = new ArrayList();  // list of temporary directories for dwfs, for cleanup

		#region Properties

		public bool GenerateDwfs
		{
			get { return m_bGenerateDwfs; }
			set { m_bGenerateDwfs = value; }
		}

		public bool GenerateDwfsForAllFiles
		{
			get { return m_bApplyToAllFiles; }
			set { m_bApplyToAllFiles = value; }
		}

		public bool ExtractBom
		{
			get { return m_bExtractBom; }
			set { m_bExtractBom = value; }
		}

		public string TemplateName
		{
			get 
			{ 
				if ( m_extractTemplate !=null ) 
					return m_extractTemplate.Name;

				return string.Empty;
			}
		}

		public IExtractionTemplate Template
		{
			get { return m_extractTemplate; }
			set { m_extractTemplate = value; }
		}

		#endregion


		#endregion

		#region Constructor

		/// <summary>
		/// Standard constructor.  Pass in an initialized AddCommandHelper.
		/// </summary>
		public AddExtCommandHelper( AddCommandHelper cmdHelper ):
			base( cmdHelper )
		{

		}

		#endregion

		#region Methods

		/// <summary>
		/// Loads the saved choices and resolves the saved template name to a template, turning BOM
		/// extraction off and saving that if the template folder or the template is gone. Always
		/// returns true.
		/// </summary>
		public bool init() 
		{
			// start the extractor service if it hasn't already been started
			BomExtractorUtils.StartExtractor();

			m_bGenerateDwfs = ProductAddFilesDialogOptions.CreateDwfs;
			m_bApplyToAllFiles = ProductAddFilesDialogOptions.ApplyToAll;
			m_bExtractBom = ProductAddFilesDialogOptions.ExtractBom;

			// Read before the ExtractBom check so the name can be shown in the "not available"
			// message.
			string tempName = ProductAddFilesDialogOptions.BomTemplateName;

			if ( m_bExtractBom )
			{
				Connectivity.Services.Document.Folder templateFolder = BomExtractorUtils.GetTemplateFolder();
				if ( templateFolder == null )
				{
					// it's been deleted, prompt the user and set the bom extraction flag to false
					m_bExtractBom = false;
					string message = CompUtil.ResourceUtil.GetString( "templateDoesntExist" );
					string title = CompUtil.ResourceUtil.GetString( "templateNotAvailableTitle" );
					Connectivity.Common.CommonMessageBox.Show(message, title, Connectivity.Common.ButtonType.Ok);
					ProductAddFilesDialogOptions.ExtractBom = m_bExtractBom;
				}
				else
				{
					// go and find the correct template
					IExtractionTemplate[] templates = BomExtractorUtils.GetAvailableTemplates();
					if ( templates != null )
					{
						foreach ( IExtractionTemplate template in templates )
						{
							// Case-insensitive match; the first template with that name wins.
							if ( string.Compare(template.Name, tempName, true) == 0 )
							{
								m_extractTemplate = template;
								break;
							}
						}
					}

					// Also reached when GetAvailableTemplates returns null, so that case counts as
					// the template being missing.
					if ( m_extractTemplate == null )
					{
						// tell the user it isn't available and uncheck the generate Bom check box
						m_bExtractBom = false;

						string message = string.Format(CompUtil.ResourceUtil.GetString( "templateNotAvailable" ), tempName, templateFolder.Name);
						string title = CompUtil.ResourceUtil.GetString("templateNotAvailableTitle");
						Connectivity.Common.CommonMessageBox.Show( message, title, Connectivity.Common.ButtonType.Ok );
						ProductAddFilesDialogOptions.ExtractBom = m_bExtractBom;
					}
				}
			}
			return true;
		}




		/// <summary>
		/// Take the list of ProductAddFilesDialog and split them into the separate
		///	handler groups based on their return strings from the command validator
		/// extension.
		/// </summary>
		private void seperateFilesPerExtHandler()
		{
			// Create a List of ICommandValidatorExtensionHandler
			foreach( AddFilesForm.AddFilesVaultHierarchyItem addFileItem in m_filesToAdd )
			{
				// Directories get no handler and are left out of every group.
				if( !addFileItem.IsDirectory )
				{
					// Get the type name of the command handler to use for the
					// file extension
					object[] handlerList = Connectivity.Explorer.Framework.ExplorerApp.Instance.ExtHandlerManager.GetCommandHandler(
						"document.commandvalidator",
						addFileItem.Name,
						string.Empty );

					// Grab the command validator extension handler that can handle this type.
					// Since the ExtHandlerManager only returns one handler (the preferred one)
					// for a type, we don't have to worry about getting multiple handlers for
					// one extension.
					ICommandValidatorExtensionHandler curHandler = handlerList[ 0 ] as ICommandValidatorExtensionHandler;

					// Store a ptr to the actual handler static object in m_hashExtHandlerTypeToData.  If we find
					// a command handler with the same type in the hash, use that.  We know that all subsequent
					// command handlers for the file type are identical to the first one.
					Type curType = curHandler.GetType();

					// Reusing the first instance of a type makes later lookups in
					// m_hashExtHandlerToFiles hit the same key, so every file of that type lands
					// in one group.
					if( m_hashExtHandlerTypeToData.Contains( curType ) )
					{
						curHandler = ( ICommandValidatorExtensionHandler )m_hashExtHandlerTypeToData[ curType ];
					}
					else
					{
						m_hashExtHandlerTypeToData.Add( curType, curHandler );
					}

					// Store ptr in the list of handlers of a list of the the file info to pass to
					// each extension.
					if( m_hashExtHandlerToFiles.Contains( curHandler ) )
					{
						ArrayList fileInfoGroup = ( ArrayList )m_hashExtHandlerToFiles[ curHandler ];
						fileInfoGroup.Add( addFileItem );
					}
					else
					{
						ArrayList fileInfoGroup = new ArrayList();
						fileInfoGroup.Add( addFileItem );
						m_hashExtHandlerToFiles.Add( curHandler, fileInfoGroup );
					}
				}
			}
		}

		/// <summary>
		/// Saves settings, runs checks, adds folders, groups files by handler, lets each handler
		/// build the BOM and DWFs, copies results into the hierarchy items, then runs the add
		/// modally and shows per-file problems. Returns false as soon as any step fails.
		/// </summary>
		public bool DoAddFilesExtOperation()
		{
			bool retVal = true;

			// Save settings
			SaveSettings();

			if (PreChecksPassed() == false)
				return false;	// Nothing should proceed beyond here.

			// Add any folders which don't already exist in the vault.  This method
			// also excludes any folders from m_filesToAdd that don't have any files
			// in them
			AddFolders();

			// Has to run after AddFolders, because AddFolders can drop entries from m_filesToAdd.
			seperateFilesPerExtHandler();
			
			// For each command validator extension, pass in the grouped array list
			// note that up until this point, the dialogs have been validating with
			// wreckless disregard.  Now we are passing commands into the external
			// validator handlers

			ArrayList returnFilesToAdd = new ArrayList();

			foreach( ICommandValidatorExtensionHandler curHandler in m_hashExtHandlerToFiles.Keys )
			{
				// create and populate an array of ExtendedAddObjectInfo
				ArrayList extendedAddInfos = ( ArrayList )m_hashExtHandlerToFiles[ curHandler ];
				ArrayList extAddHandlerList = new ArrayList( extendedAddInfos.Count );

				foreach( AddFilesForm.AddFilesVaultHierarchyItem addFilesItem in extendedAddInfos )
				{
					// Each item's local path becomes the AddObjectPath used as the key in the
					// error report.
					ExtendedAddObjectInfo addInfo = new ExtendedAddObjectInfo( addFilesItem, addFilesItem.LocalPath, GenerateDwfs );
					extAddHandlerList.Add( addInfo );
				}

				// An empty template id is sent when BOM extraction is off or no template was
				// resolved.
				if (ExtractBom && Template!=null)
				{
					retVal = curHandler.GenerateBom( extAddHandlerList, Template.Id );
				}
				else
				{
					retVal = curHandler.GenerateBom( extAddHandlerList, string.Empty );
				}
				// A failure here stops the whole operation; groups already processed remain in
				// m_extendedObjs for Cleanup.
				if (!retVal)
					return retVal;

				// create dwf if they want to
				if (GenerateDwfs)
				{
					String targetDir;
					retVal = curHandler.GenerateDwfs(extAddHandlerList, out targetDir);
					// Recorded even when generation fails, so Cleanup can still remove whatever
					// was written.
					m_tempDwfDirectories.Add( targetDir );
				}
				if (!retVal)
					return retVal;

				// if we got here, then save that with the other extended objs
				m_extendedObjs.AddRange(extAddHandlerList);
			}

			// copy the dwf path and bom proxy back into the add files hierarchy item
			foreach( ExtendedAddObjectInfo item in m_extendedObjs )
			{
				AddFilesForm.AddFilesVaultHierarchyItem addFilesItem = item.AddObject as AddFilesForm.AddFilesVaultHierarchyItem;

				// Copied even when empty, so an item with no DWF keeps an empty path.
				addFilesItem.DwfLocalPath = item.DwfObjectPath;

				// convert the bomProxy to a bomData object
				if (item.BomProxy == null)
				{
					addFilesItem.Bom = null;
				}
				else
				{
					addFilesItem.Bom = new BOMData( item.BomProxy, null ); // pass in null for the Files interface, we're inside an explorer, so files cannot be loaded.
				}

				returnFilesToAdd.Add( addFilesItem );
			}

			// Launch the progress bar App and wait for it to finish.
			AddFilesProgressData progressData = new AddFilesProgressData();
			// The progress data gets a shallow copy of the list, so later changes to m_filesToAdd
			// do not reach it, while the items themselves are shared.
			progressData.m_filesToAdd = m_filesToAdd.Clone() as ArrayList;
			
			// Launch the form modally here via showDialog()
			Connectivity.Common.CommonProgressDlg progressForm = null;
			try
			{
				progressForm = InitializeProgressBar( progressData );
			}
			catch (Exception ex)
			{
				Connectivity.Common.CommonMessageBox.Show( ex );
				return false;
			}

			progressForm.ShowDialog();
			// The overall result comes from the progress form, not from the generation steps.
			retVal = progressData.m_formResult;

			// Display any error reports.
			DisplayReport();

			return retVal;
		}


		/// <summary>
		/// Clean up any temporary stuff here
		/// </summary>
		public void Cleanup()
		{
			// Deletes each generated DWF file, then each temporary DWF directory with its
			// contents. Meant to run after the add has finished.
			if ( m_extendedObjs == null )
				return;

			//clean up the dwfs if need be
			foreach ( ExtendedAddObjectInfo item in m_extendedObjs )
			{
				if ( item.DwfObjectPath != null && !item.DwfObjectPath.Equals(string.Empty) && System.IO.File.Exists(item.DwfObjectPath))
				{
					// Attributes are reset first because File.Delete fails on read-only files.
					System.IO.File.SetAttributes(item.DwfObjectPath, System.IO.FileAttributes.Normal );
					System.IO.File.Delete(item.DwfObjectPath);
				}
			}

			if ( m_tempDwfDirectories != null )
			{
				foreach( string directory in m_tempDwfDirectories )
				{
					// A null entry passes the empty check; Directory.Exists returns false for
					// null, so it is skipped.
					if ( directory != string.Empty && Directory.Exists(directory) )
						Directory.Delete(directory, true);
				}
			}			
		}


		/// <summary>
		/// Save the user preferences
		/// </summary>
		public void SaveSettings()
		{
			ProductAddFilesDialogOptions.CreateDwfs = m_bGenerateDwfs;
			ProductAddFilesDialogOptions.ApplyToAll = m_bApplyToAllFiles;
			ProductAddFilesDialogOptions.ExtractBom = m_bExtractBom;
			// With no template the stored name is left alone, so an earlier choice survives.
			if ( m_extractTemplate != null )
				ProductAddFilesDialogOptions.BomTemplateName = m_extractTemplate.Name;
		}

		/// <summary>
		/// Displays a message box announcing that the add files operator had encountered some
		/// problems. Clicking on the details button on the message box will give a detailed
		/// report about each of these problems.
		/// </summary>
		public void DisplayReport()
		{
			// Take load the arraylist from the "extendedObj"
			// the restricts will be added to the restrictionList only when there is any problems.

			ArrayList restrictionList = new ArrayList();
			foreach( ExtendedAddObjectInfo item in m_extendedObjs )
			{
				// Only items with errors are reported; with none, no dialog is shown.
				if( item.ErrorStrings.Count > 0 )
				{
					AddFileRestrictionGroup res =  new AddFileRestrictionGroup( item.AddObjectPath );
					foreach( string message in item.ErrorStrings )
						res.AddRestriction( message, String.Empty );

					restrictionList.Add( res );
				}
			}
			if( restrictionList.Count != 0 )
			{
				Connectivity.Explorer.Framework.RestrictionsDialog dialog = new Connectivity.Explorer.Framework.RestrictionsDialog( restrictionList );
				// The item list is shown only when more than one file has problems.
				dialog.ItemsDisplay = restrictionList.Count>1?true:false;
				dialog.Type = Connectivity.Explorer.Framework.RestrictionsDialog.DialogType.Information;
				dialog.Buttons = Connectivity.Explorer.Framework.RestrictionsDialog.ButtonConfiguration.Ok;
				if( restrictionList.Count == 1 )
				{
					string titleText = CompUtilities.ResourceUtil.GetString( "addFilesInfoTitle" );
					AddFileRestrictionGroup res = restrictionList[ 0 ] as AddFileRestrictionGroup;
					string filename = System.IO.Path.GetFileName( res.GetRestrictedObject().ToString() );
					string infoText = string.Format( CompUtilities.ResourceUtil.GetString( "addFilesProblemInfo" ), filename );
					string extraText = string.Empty;
					string detailsText = CompUtilities.ResourceUtil.GetString( "addFilesInfoListing" );
					dialog.SetMessagesExplicit( titleText, infoText, extraText, detailsText );
				}
				else
				{
					string titleText = CompUtilities.ResourceUtil.GetString( "addFilesInfoTitle" );
					string infoText = CompUtilities.ResourceUtil.GetString( "addFilesProblemInfoPlural" );
					string extraText = string.Empty;
					string detailsText = CompUtilities.ResourceUtil.GetString( "addFilesInfoListing" );
					dialog.SetMessagesExplicit( titleText, infoText, extraText, detailsText );
				}

				dialog.ShowDialog();
				dialog.Dispose();
			}
		}

		#endregion

		#region Helpers

		/// <summary>
		/// A generic add files restriction group where error messages are strings.
		/// </summary>
		class AddFileRestrictionGroup : RestrictionGroup
		{
			/// <summary>
			/// Shown as a full path with warning styling.
			/// </summary>
			public AddFileRestrictionGroup( string restrictedEntity ) : 
				base( restrictedEntity, (RestrictionGroup.ListDisplayTypes.FullPath | RestrictionGroup.ListDisplayTypes.Warning) ) { }

			/// <summary>
			/// The message associated with the restricted entity is a string
			/// </summary>
			/// <param name="code"></param>
			/// <returns></returns>
			protected override string GetRestrictionMessage( Object code )
			{
				// Restriction codes are the error strings themselves, so a non-string code yields
				// null.
				return code as string;
			}

			/// <summary>
			/// Returns the RestrictionGroup associated with the given filename.
			/// </summary>
			/// <param name="restrictionList"></param>
			/// <param name="filename"></param>
			/// <returns></returns>
			public static RestrictionGroup GetFileRestrictions( ArrayList restrictionList, string filename )
			{
				// Matches with Equals on the restricted object, so the comparison is exact and
				// case-sensitive for strings. Returns null when nothing matches.
				foreach( RestrictionGroup group in restrictionList )
				{
					if( group.GetRestrictedObject().Equals( filename ) )
					{
						return group;
					}
				}
				return null;
			}
		}
		#endregion

	}

}
