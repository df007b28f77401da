/*
 * Runs a check-in that can also extract a bill of materials and publish DWF visualization files
 * for each checked-in design file. DoCheckInExtOperation drives the steps in a fixed order: init,
 * the dialog or the suppressed defaults, SaveSettings, the base restriction and pre-checks,
 * GatherBomAndDwfs, DoCheckin, DisplayReport and Cleanup. GatherBomAndDwfs fills the relation
 * tables that DoCheckin hands to CheckInUtil. It also fills m_extendedObjs and
 * m_tempDwfDirectories, which DisplayReport and Cleanup read afterwards.
 * ProductCheckInDialogOptions keeps the DWF and BOM choices in global preferences between runs.
 */
namespace Connectivity.Explorer.Component
{
	using System;
	using System.Collections;
	using System.IO;
	using System.Data;
	using System.Windows.Forms;
	using Connectivity.Explorer.Framework;
	using Connectivity.Services.Document;
	using Connectivity.Explorer.Document;
	using Connectivity.Services.Component;
	using DocExplorer = Connectivity.Explorer.Document;
	using Connectivity.BOM.BOMInterfaces;
	using Connectivity.BOM.BOMBuilderTools;
	using FileClassification = Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification;

	public class CheckInExtCommand
	{
		/// <summary>
		/// Returns null whenever a step aborts or the user cancels, and otherwise returns the
		/// update list built by DoCheckin. If GatherBomAndDwfs fails, Cleanup still runs and null
		/// is returned, because updList keeps its initial value.
		/// </summary>
		public static ArrayList DoCheckInExtOperation( Connectivity.Explorer.Document.CheckInCommand.CheckInDataModel dataModel )
		{
			// initialize our data with all the base folder and list information
			CheckInExtCommand.CheckInExtDataModel extsModel = new CheckInExtCommand.CheckInExtDataModel( dataModel );
			if( !extsModel.init() )
			{
				return null;
			}
			
			// In suppressed mode no dialog is shown, so the user cannot narrow the selection.
			if( !ExplorerCheckInDialogOptions.Suppressed )
			{
				// open the extended form
				CheckInExtForm checkInExtForm = new CheckInExtForm( extsModel );
				DialogResult result = checkInExtForm.ShowDialog();
				checkInExtForm.Dispose();
				if( result != DialogResult.OK )
				{
					// the user clicked cancel
					return null;
				}
			}
			else	//suppressed (don't show UI, use defaults)
			{
				// A false result from this base check aborts the operation before any settings are
				// saved.
				if(!extsModel.CheckForLostItems())
				{
					return null;
				}
				extsModel.SelectedFiles = extsModel.CheckInList; // Just check-in whole list of files
			}
			
			// Settings are persisted before the restriction checks, so the user's choices are kept
			// even if a later check aborts the check-in.
			extsModel.SaveSettings();
			
			// Check the selected list for any dialog restrictions 
			if( !extsModel.CheckForRestrictions() ) 
			{
				return null;
			}

			if( !extsModel.PreChecksPassed() )
			{
				return null;
			}

			ArrayList updList = null;
			// No DWF or temporary file exists before this call, so the earlier returns have
			// nothing to clean up.
			if( extsModel.GatherBomAndDwfs() )
			{
				updList = extsModel.DoCheckin();
				extsModel.DisplayReport();
			}

			extsModel.Cleanup();

			return updList;
		}

		/// <summary>
		/// Adds the DWF and BOM state to the base check-in model and performs the extended gather,
		/// check-in, report and cleanup steps.
		/// </summary>
		public class CheckInExtDataModel : Connectivity.Explorer.Document.CheckInCommand.CheckInDataModel
		{
			private bool m_bApplyToAllFiles;
			private bool m_bExtractBom;
			private IExtractionTemplate m_extractTemplate;
			private bool m_bGenerateDwfs = true;
			/// <summary>
			/// Maps each handler type to the first handler instance seen for it, so files whose
			/// handlers share a type are grouped under one instance.
			/// </summary>
			private Hashtable m_hashExtHandlerTypeToData = new Hashtable();
			/// <summary>
			/// Maps a handler instance to the ArrayList of EnhancedHierarchyItem objects it must
			/// process.
			/// </summary>
			private Hashtable m_hashExtHandlerToFiles = new Hashtable();
			/// <summary>
			/// File master id to the DWF dependency to create at check-in. Hashtable.Add throws on
			/// a repeated key, so each file may queue only one.
			/// </summary>
			private Hashtable m_hashFIdToNewDeps = new Hashtable();
			/// <summary>
			/// File master id to an existing DWF dependency to break at check-in, filled only when
			/// DWF generation is off.
			/// </summary>
			private Hashtable m_hashFIdToDelDeps = new Hashtable();
			/// <summary>
			/// File version id to its existing DWF child FileVersion. A null value means the lookup
			/// was done and no DWF child was found.
			/// </summary>
			private Hashtable m_hashFvToDwfFv = new Hashtable();
			/// <summary>
			/// Every ExtendedAddObjectInfo from all handler groups; DisplayReport reads their
			/// errors and Cleanup deletes their DWF paths.
			/// </summary>
			private ArrayList m_extendedObjs = new ArrayList();
			/// <summary>
			/// Output directories returned by the handlers; Cleanup deletes them recursively.
			/// </summary>
			private ArrayList m_tempDwfDirectories = new ArrayList();
			private FolderPathCache m_folderPathCache = new FolderPathCache();

			public CheckInExtDataModel( Connectivity.Explorer.Document.CheckInCommand.CheckInDataModel dataModel ) : base( dataModel )
			{
			}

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

			/// <summary>
			/// Empty string when no template has been resolved, which is what the form and settings
			/// dialog display.
			/// </summary>
			public string TemplateName
			{
				get
				{
					if( m_extractTemplate != null )
					{
						return m_extractTemplate.Name;
					}
					return string.Empty;
				}
			}

			public IExtractionTemplate Template
			{
				get { return m_extractTemplate; }
				set { m_extractTemplate = value; }
			}

			/// <summary>
			/// Loads the saved options and resolves the saved template name against the available
			/// templates, ignoring case. If extraction is on but the template folder or the named
			/// template is missing, extraction is turned off and that is written back to
			/// preferences. In suppressed mode the user is asked whether to continue, and any
			/// answer but Yes returns false. With the dialog shown, only a notice appears and true
			/// is returned.
			/// </summary>
			public bool init()
			{
				bool result = true;
				BomExtractorUtils.StartExtractor();
				m_bGenerateDwfs = ProductCheckInDialogOptions.CreateDwfs;
				m_bApplyToAllFiles = ProductCheckInDialogOptions.ApplyToAll;
				m_bExtractBom = ProductCheckInDialogOptions.ExtractBom;
				string templateName = ProductCheckInDialogOptions.BomTemplateName;
				if( m_bExtractBom )
				{
					Connectivity.Services.Document.Folder templateFolder = BomExtractorUtils.GetTemplateFolder();
					if( templateFolder == null )
					{
						m_bExtractBom = false;
						if( ExplorerCheckInDialogOptions.Suppressed )
						{
							string message = CompUtilities.ResourceUtil.GetString( "templateDoesntExistCont" );
							string title = CompUtilities.ResourceUtil.GetString( "templateNotAvailableTitle" );
							if( Connectivity.Common.CommonMessageBox.Show( message, title, Connectivity.Common.ButtonType.YesNo ) != DialogResult.Yes )
							{
								result = false;
							}
						}
						else
						{
							string message = CompUtilities.ResourceUtil.GetString( "templateDoesntExist" );
							string title = CompUtilities.ResourceUtil.GetString( "templateNotAvailableTitle" );
							Connectivity.Common.CommonMessageBox.Show( message, title, Connectivity.Common.ButtonType.OK );
						}
						ProductCheckInDialogOptions.ExtractBom = m_bExtractBom;
					}
					else
					{
						// A null template array is treated as empty, which leaves
						// m_extractTemplate null and takes the "not available" branch.
						IExtractionTemplate[] templates = BomExtractorUtils.GetAvailableTemplates() ?? new IExtractionTemplate[0];
						foreach( IExtractionTemplate template in templates )
						{
							if( string.Compare( template.Name, templateName, true ) == 0 )
							{
								m_extractTemplate = template;
								break;
							}
						}

						if( m_extractTemplate == null )
						{
							m_bExtractBom = false;
							if( ExplorerCheckInDialogOptions.Suppressed )
							{
								string message = string.Format( CompUtilities.ResourceUtil.GetString( "templateNotAvailableCont" ), templateName, templateFolder.Name );
								string title = CompUtilities.ResourceUtil.GetString( "templateNotAvailableTitle" );
								if( Connectivity.Common.CommonMessageBox.Show( message, title, Connectivity.Common.ButtonType.YesNo ) != DialogResult.Yes )
								{
									result = false;
								}
							}
							else
							{
								string message = string.Format( CompUtilities.ResourceUtil.GetString( "templateNotAvailable" ), templateName, templateFolder.Name );
								string title = CompUtilities.ResourceUtil.GetString( "templateNotAvailableTitle" );
								Connectivity.Common.CommonMessageBox.Show( message, title, Connectivity.Common.ButtonType.OK );
							}
							ProductCheckInDialogOptions.ExtractBom = m_bExtractBom;
						}
					}
				}
				return result;
			}

			/// <summary>
			/// Takes the first "document.commandvalidator" handler for each file name. Example: a.x
			/// and b.x get handlers of type T1 and c.y gets type T2, giving the groups {a, b} and
			/// {c}.
			/// </summary>
			private void seperateFilesPerExtHandler()
			{
				foreach( EnhancedHierarchyItem item in SelectedFiles )
				{
					object[] handlers = ExplorerApp.Instance.ExtHandlerManager.GetCommandHandler( "document.commandvalidator", item.Name, string.Empty );
					ICommandValidatorExtensionHandler handler = handlers[0] as ICommandValidatorExtensionHandler;
					Type handlerType = handler.GetType();
					if( m_hashExtHandlerTypeToData.Contains( handlerType ) )
					{
						handler = (ICommandValidatorExtensionHandler)m_hashExtHandlerTypeToData[handlerType];
					}
					else
					{
						m_hashExtHandlerTypeToData.Add( handlerType, handler );
					}

					if( m_hashExtHandlerToFiles.Contains( handler ) )
					{
						ArrayList files = (ArrayList)m_hashExtHandlerToFiles[handler];
						files.Add( item );
					}
					else
					{
						ArrayList files = new ArrayList();
						files.Add( item );
						m_hashExtHandlerToFiles.Add( handler, files );
					}
				}
			}

			/// <summary>
			/// Read-only attributes are cleared before deletion because File.Delete fails on
			/// read-only files. Empty directory strings are skipped.
			/// </summary>
			public void Cleanup()
			{
				if( m_extendedObjs == null )
				{
					return;
				}
				foreach( ExtendedAddObjectInfo info in m_extendedObjs )
				{
					if( info.DwfObjectPath != null && info.DwfObjectPath != string.Empty && System.IO.File.Exists( info.DwfObjectPath ) )
					{
						System.IO.File.SetAttributes( info.DwfObjectPath, FileAttributes.Normal );
						System.IO.File.Delete( info.DwfObjectPath );
					}
				}
				if( m_tempDwfDirectories != null )
				{
					foreach( string directory in m_tempDwfDirectories )
					{
						if( directory != string.Empty && System.IO.Directory.Exists( directory ) )
						{
							System.IO.Directory.Delete( directory, true );
						}
					}
				}
			}

			/// <summary>
			/// The template name is written only when a template is set, so the previous saved name
			/// survives a run without one.
			/// </summary>
			public void SaveSettings()
			{
				ProductCheckInDialogOptions.CreateDwfs = m_bGenerateDwfs;
				ProductCheckInDialogOptions.ApplyToAll = m_bApplyToAllFiles;
				ProductCheckInDialogOptions.ExtractBom = m_bExtractBom;
				if( m_extractTemplate != null )
				{
					ProductCheckInDialogOptions.BomTemplateName = m_extractTemplate.Name;
				}
			}

			/// <summary>
			/// FileVersion entries match on file name alone, ignoring case, so "$/A/part.ipt"
			/// matches a selected version named "PART.IPT" in any folder. ProductComponent entries
			/// must match the full path exactly, with case. A null or empty path returns false.
			/// </summary>
			private bool IsInInitialSelection( string fullFilePath )
			{
				bool found = false;
				if( fullFilePath != null && fullFilePath != string.Empty )
				{
					ArrayList selection = m_iGetDependencies.GetSelectionList();
					for( int index = 0; index < selection.Count; index++ )
					{
						Connectivity.Services.Document.FileVersion fileVersion = selection[index] as Connectivity.Services.Document.FileVersion;
						ProductComponent component = selection[index] as ProductComponent;
						if( fileVersion != null )
						{
							if( string.Compare( fileVersion.Name, Path.GetFileName( fullFilePath ), true ) != 0 )
							{
								continue;
							}
							found = true;
							break;
						}
						if( component != null && string.Compare( component.DefinitionFullPath, fullFilePath ) == 0 )
						{
							found = true;
							break;
						}
					}
				}
				return found;
			}

			/// <summary>
			/// Processes one handler group at a time and then replaces SelectedFiles with the
			/// processed items plus any DWF items. A BOM failure stops the loop, still replaces
			/// SelectedFiles with the items gathered so far, and returns false. A DWF failure
			/// returns at once without replacing it.
			/// </summary>
			public bool GatherBomAndDwfs()
			{
				bool success = true;
				seperateFilesPerExtHandler();
				ArrayList newSelectedFiles = new ArrayList();
				foreach( ICommandValidatorExtensionHandler handler in m_hashExtHandlerToFiles.Keys )
				{
					ArrayList files = (ArrayList)m_hashExtHandlerToFiles[handler];
					// Must run before the per-file decisions below, which read m_hashFvToDwfFv for
					// these items.
					generateFileVersionToDwfTable( files );
					ArrayList extendedObjs = new ArrayList( files.Count );
					foreach( EnhancedHierarchyItem item in files )
					{
						ExtendedAddObjectInfo info = new ExtendedAddObjectInfo( item, item.LocalPath, GenerateDwfs );
						extendedObjs.Add( info );
						if( GenerateDwfs )
						{
							long checksum = LocalFileChecksumCache.Instance.GetChecksum( item.LocalPath );
							// A DWF is regenerated only when none exists or the local checksum
							// differs from the vault version. Among those files, it is generated
							// only for a whole-folder check-in, with apply-to-all on, or for files
							// in the initial selection. Example: a changed child pulled in through
							// relations, with apply-to-all off, gets no DWF.
							if( m_hashFvToDwfFv[item.FileVersion.VersionId] == null || item.FileVersion.Checksum != checksum )
							{
								if( CheckInEntireFolder )
								{
									info.GenerateDwf = true;
								}
								else if( GenerateDwfsForAllFiles )
								{
									info.GenerateDwf = true;
								}
								else if( IsInInitialSelection( item.VirtualPath ) )
								{
									info.GenerateDwf = true;
								}
								else
								{
									info.GenerateDwf = false;
								}
							}
							else
							{
								info.GenerateDwf = false;
							}
						}
						else
						{
							// With DWF generation off, an existing DWF relation is queued to be
							// broken. If the DWF file is checked out, its latest checked-in
							// version is used instead.
							Connectivity.Services.Document.FileVersion dwfVersion = m_hashFvToDwfFv[item.FileVersion.VersionId] as Connectivity.Services.Document.FileVersion;
							if( dwfVersion != null )
							{
								if( dwfVersion.File.CheckedOut )
								{
									dwfVersion = dwfVersion.File.GetFileVersion( dwfVersion.File.MaxCheckedInVersionNumber );
								}
								Connectivity.Services.Document.FileVersion.Dependency dependency = new Connectivity.Services.Document.FileVersion.Dependency( item.FileVersion, dwfVersion, true, null );
								m_hashFIdToDelDeps.Add( item.File.MasterId, dependency );
							}
						}
					}

					// The template id is passed only when extraction is on and a template is set;
					// otherwise the handler receives an empty id.
					if( ExtractBom && Template != null )
					{
						success = handler.GenerateBom( extendedObjs, Template.Id );
					}
					else
					{
						success = handler.GenerateBom( extendedObjs, string.Empty );
					}
					if( !success )
					{
						break;
					}

					foreach( ExtendedAddObjectInfo info in extendedObjs )
					{
						EnhancedHierarchyItem item = (EnhancedHierarchyItem)info.AddObject;
						// BOMData is set on both branches, so it reflects only this run's
						// extraction result.
						if( info.BomProxy == null )
						{
							item.FileVersion.BOMData = null;
						}
						else
						{
							item.FileVersion.BOMData = new BOMData( info.BomProxy, (Connectivity.Services.Document.Files)null );
						}
						newSelectedFiles.Add( item );
					}

					if( GenerateDwfs )
					{
						string dwfDirectory = null;
						success = handler.GenerateDwfs( extendedObjs, out dwfDirectory );
						if( !success )
						{
							return success;
						}
						m_tempDwfDirectories.Add( dwfDirectory );
						addDwfsToSelectionList( extendedObjs, ref newSelectedFiles );
					}
					m_extendedObjs.AddRange( extendedObjs );
				}
				SelectedFiles = newSelectedFiles;
				return success;
			}

			/// <summary>
			/// For each generated DWF, it reuses a known DWF, or a same-named visualization file
			/// (ignoring case, hidden files included) found in the parent folder, or adds a new
			/// one. The parent folder is the virtual path up to the last '/', so
			/// "$/Designs/Part1.ipt" gives "$/Designs". A DWF found only by name also needs a new
			/// relation to its source file.
			/// </summary>
			private void addDwfsToSelectionList( ArrayList extendedAddObjs, ref ArrayList newSelectedFilesList )
			{
				foreach( ExtendedAddObjectInfo info in extendedAddObjs )
				{
					EnhancedHierarchyItem item = info.AddObject as EnhancedHierarchyItem;
					if( !info.GenerateDwf || info.DwfObjectPath == null || info.DwfObjectPath == string.Empty )
					{
						continue;
					}

					string folderPath = item.VirtualPath.Substring( 0, item.VirtualPath.LastIndexOf( '/' ) );
					Connectivity.Services.Document.Folder folder = m_folderPathCache.GetFolderByPath( folderPath );
					string dwfPath = info.DwfObjectPath;
					bool needsNewRelation = false;
					Connectivity.Services.Document.FileVersion dwfVersion = m_hashFvToDwfFv[item.FileVersion.VersionId] as Connectivity.Services.Document.FileVersion;
					if( dwfVersion == null )
					{
						ArrayList folderFiles = folder.GetFiles( Connectivity.Services.Document.File.Attributes.Hidden );
						string dwfFileName = Path.GetFileName( dwfPath );
						foreach( Connectivity.Services.Document.File file in folderFiles )
						{
							if( file.FileVersion.FileClass == FileClassification.DesignVisualization && string.Compare( file.Name, dwfFileName, true ) == 0 )
							{
								dwfVersion = file.FileVersion;
								needsNewRelation = true;
								break;
							}
						}
					}

					if( dwfVersion != null )
					{
						// An unchecked-out DWF is checked out with the generated file as its local
						// copy and added to the selection as a new item.
						if( !dwfVersion.File.CheckedOut )
						{
							dwfVersion.File.CheckoutLatestFileVersion( folder, Environment.MachineName, dwfPath, string.Empty, null, VaultUtils.CommandMultiSiteSyncProvider );
							EnhancedHierarchyItem dwfItem = new EnhancedHierarchyItem( string.Empty, dwfVersion );
							dwfItem.LocalPath = dwfPath;
							newSelectedFilesList.Add( dwfItem );
							if( needsNewRelation )
							{
								Connectivity.Services.Document.FileVersion.Dependency dependency = new Connectivity.Services.Document.FileVersion.Dependency( item.FileVersion, dwfVersion, true, null );
								m_hashFIdToNewDeps.Add( item.File.MasterId, dependency );
							}
						}
						else
						{
							EnhancedHierarchyItem matchingItem = null;
							// An already checked-out DWF must already be in the selection, under
							// the source path plus ".dwf", for example "$/Designs/Part1.ipt.dwf".
							// If no match is found, the generated file is not used.
							int matchCount = EnhancedHierarchyItem.FindMatchingFileInList( SelectedFiles, item.VirtualPath + ".dwf", dwfVersion.File, out matchingItem );
							if( matchCount > 0 && matchingItem != null )
							{
								matchingItem.LocalPath = dwfPath;
								if( needsNewRelation )
								{
									Connectivity.Services.Document.FileVersion.Dependency dependency = new Connectivity.Services.Document.FileVersion.Dependency( item.FileVersion, dwfVersion, true, null );
									m_hashFIdToNewDeps.Add( item.File.MasterId, dependency );
								}
							}
						}
					}
					else
					{
						// With no existing DWF, the file is added to the vault folder and recorded
						// in m_updateList, so the explorer view can show it.
						Connectivity.Services.Document.File newFile = folder.AddFile( dwfPath, string.Empty, null, null, null, null, null, FileClassification.DesignVisualization, true );
						if( newFile != null )
						{
							if( m_updateList == null )
							{
								m_updateList = new ArrayList();
							}
							m_updateList.Add( new UpdateItem( newFile as IExplorerObject, folder as IExplorerObject, true, false, false ) );
							Connectivity.Services.Document.FileVersion.Dependency dependency = new Connectivity.Services.Document.FileVersion.Dependency( item.FileVersion, newFile.FileVersion, true, null );
							m_hashFIdToNewDeps.Add( item.File.MasterId, dependency );
						}
					}
				}
			}

			/// <summary>
			/// Relies on associations[i] belonging to ehiList[i], so both arrays must be in the
			/// same order. Only the first visualization child is kept. A version id seen twice
			/// makes Hashtable.Add throw.
			/// </summary>
			private void generateFileVersionToDwfTable( ArrayList ehiList )
			{
				Connectivity.Services.Document.FileVersion[] fileVersions = new Connectivity.Services.Document.FileVersion[ehiList.Count];
				int index = 0;
				foreach( EnhancedHierarchyItem item in ehiList )
				{
					fileVersions[index++] = item.FileVersion;
				}

				ArrayList[] associations = Connectivity.Explorer.Document.FileVersions.GetDependencyAssociations( fileVersions, Connectivity.Services.Document.FileVersion.DependencyRelationEnum.Children, false, true, Connectivity.Services.Document.File.Attributes.Hidden );
				for( index = 0; index < associations.Length; index++ )
				{
					ArrayList dependencies = associations[index];
					EnhancedHierarchyItem item = ehiList[index] as EnhancedHierarchyItem;
					bool found = false;
					foreach( Connectivity.Services.Document.FileVersion.Dependency dependency in dependencies )
					{
						if( dependency.Child.FileClass == FileClassification.DesignVisualization )
						{
							found = true;
							m_hashFvToDwfFv.Add( item.FileVersion.VersionId, dependency.Child );
							break;
						}
					}
					if( !found )
					{
						m_hashFvToDwfFv.Add( item.FileVersion.VersionId, null );
					}
				}
			}

			/// <summary>
			/// Passes the queued relation changes with the final SelectedFiles to CheckInUtil. The
			/// returned list can already hold DWF files added in addDwfsToSelectionList, plus one
			/// entry per checked-in file.
			/// </summary>
			public override ArrayList DoCheckin()
			{
				CheckInUtil checkInUtil = new CheckInUtil();
				checkInUtil.NewRelationsTable = m_hashFIdToNewDeps;
				checkInUtil.RelationsToBreakTable = m_hashFIdToDelDeps;
				ArrayList checkedIn = checkInUtil.ExecuteCheckinUsingEnhancedHierarchyItems( SelectedFiles, Comment, KeepCheckedOutState, DeleteLocalCopyState, true );
				if( m_updateList == null )
				{
					m_updateList = new ArrayList();
				}
				foreach( Connectivity.Services.Document.FileVersion fileVersion in checkedIn )
				{
					m_updateList.Add( new UpdateItem( fileVersion.File as IExplorerObject, null, false, false, true ) );
				}
				return m_updateList;
			}

			/// <summary>
			/// Builds one restriction group per file with handler errors and shows nothing when
			/// there are none. A single group names its file in the message; several groups get the
			/// plural message and the item list.
			/// </summary>
			public void DisplayReport()
			{
				ArrayList restrictions = new ArrayList();
				foreach( ExtendedAddObjectInfo info in m_extendedObjs )
				{
					if( info.ErrorStrings.Count > 0 )
					{
						CheckInFileRestrictionGroup group = new CheckInFileRestrictionGroup( info.AddObjectPath );
						foreach( string error in info.ErrorStrings )
						{
							group.AddRestriction( error, string.Empty );
						}
						restrictions.Add( group );
					}
				}

				if( restrictions.Count == 0 )
				{
					return;
				}

				RestrictionsDialog dialog = new RestrictionsDialog( restrictions );
				dialog.ItemsDisplay = restrictions.Count > 1;
				dialog.Type = RestrictionsDialog.DialogType.Information;
				dialog.Buttons = RestrictionsDialog.ButtonConfiguration.OK;
				string title;
				string message;
				if( restrictions.Count == 1 )
				{
					title = CompUtilities.ResourceUtil.GetString( "checkInFilesInfoTitle" );
					CheckInFileRestrictionGroup group = restrictions[0] as CheckInFileRestrictionGroup;
					message = string.Format( CompUtilities.ResourceUtil.GetString( "checkInFilesProblemInfo" ), Path.GetFileName( group.GetRestrictedObject().ToString() ) );
				}
				else
				{
					title = CompUtilities.ResourceUtil.GetString( "checkInFilesInfoTitle" );
					message = CompUtilities.ResourceUtil.GetString( "checkInFilesProblemInfoPlural" );
				}
				string details = string.Empty;
				string listing = CompUtilities.ResourceUtil.GetString( "checkInFilesInfoListing" );
				dialog.SetMessagesExplicit( title, message, details, listing );
				dialog.ShowDialog();
				dialog.Dispose();
			}

			private class CheckInFileRestrictionGroup : RestrictionGroup
			{
				public CheckInFileRestrictionGroup( string restrictedEntity ) : base( restrictedEntity, 6 )
				{
				}

				/// <summary>
				/// Each restriction code is the error text itself, so it is returned unchanged as
				/// the message.
				/// </summary>
				protected override string GetRestrictionMessage( object code )
				{
					return code as string;
				}

				/// <summary>
				/// Linear search by Equals on the restricted object; returns null when no group
				/// matches.
				/// </summary>
				public static RestrictionGroup GetFileRestrictions( ArrayList restrictionList, string filename )
				{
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
		}
	}
    /// <summary>
    /// Static accessors over global preferences in one category. When a setting has never been
    /// saved, DWF creation defaults on, apply-to-all and BOM extraction off, and the template name
    /// empty.
    /// </summary>
    public class ProductCheckInDialogOptions
    {
        #region Members

        private const string CATEGORY = " Product CheckIn Options";
        private const string CREATEDWFS_SETTING = "CreateDwfs";
        private const string APPLYTOALL_SETTING = "ApplyToAll";
        private const string EXTRACTBOM_SETTING = "ExtractBom";
        private const string TEMPLATENAME_SETTING = "BomTemplateName";

        private static Connectivity.Common.GlobalPreferences GlobalPreferences
        {
            get
            {
                return ExplorerApp.GlobalPreferences;
            }
        }
        public static bool CreateDwfs
        {
            get { return GlobalPreferences.Get(CATEGORY, CREATEDWFS_SETTING, true); }
            set { GlobalPreferences.Set(CATEGORY, CREATEDWFS_SETTING, value); }
        }
        public static bool ApplyToAll
        {
            get { return GlobalPreferences.Get(CATEGORY, APPLYTOALL_SETTING, false); }
            set { GlobalPreferences.Set(CATEGORY, APPLYTOALL_SETTING, value); }
        }
        public static bool ExtractBom
        {
            get { return GlobalPreferences.Get(CATEGORY, EXTRACTBOM_SETTING, false); }
            set { GlobalPreferences.Set(CATEGORY, EXTRACTBOM_SETTING, value); }
        }
        public static string BomTemplateName
        {
            get { return GlobalPreferences.Get(CATEGORY, TEMPLATENAME_SETTING, ""); }
            set { GlobalPreferences.Set(CATEGORY, TEMPLATENAME_SETTING, value); }
        }
        #endregion
    }
}
