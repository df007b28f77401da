/*
 * Registers the AutoCAD commands that attach, clip and adjust DWF and DGN underlays. Each command
 * passes its extension and its definition and reference Type objects into shared static workers.
 * The dialog path (AttachDialog) shows AttachUnderlayDialog and hands its result to
 * UnderlayAttachWorker. The command-line path (AttachCmdLine) prompts for a file and an item, adds
 * a definition in the caller's transaction, and builds parameters for the same worker. The worker
 * jigs the position, scale and rotation and appends the reference to the current space. Static
 * fields carry dialog settings, the last scale and rotation, and the last adjust choices between
 * invocations in one session.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Colors;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.Underlay
{
	#region Commands
	/// <summary>
	/// Every member is static, and the commands are found through their CommandMethod attributes in
	/// the "AcUnderlayCommands" group, so the class holds only session-wide state.
	/// </summary>
	public sealed class Commands
	#region Commands
	{
		#region Attach Stuff
		// Track Type objects
		private static Type m_dwfDefType = typeof(DwfDefinition);
		/// <summary>
		/// Used both to build the selection filter's DXF name and for the exact GetType comparison
		/// in CheckSelectedTypeIds.
		/// </summary>
		private static Type m_dwfRefType = typeof(DwfReference);
		/// <summary>
		/// Serves as the file extension, the prefix of the open-file dialog name, and the text
		/// placed into prompts and messages. AttachCmdLine and AttachDialog compare it with
		/// m_extDgn to pick the file filter.
		/// </summary>
		private static string m_extDwf = "DWF";

		/// <summary>
		/// CheckSelectedTypeIds compares the requested type with m_dgnRefType to name the file kind
		/// in its error, so any other type is reported as DWF.
		/// </summary>
		private static Type m_dgnDefType = typeof(DgnDefinition);
		private static Type m_dgnRefType = typeof(DgnReference);
		private static string m_extDgn = "DGN";

		// Create two default setting as start up values for the other two
		// Since it's only memory, we'd use the start-up settings if the
		// user hasn't yet invoked _DWFATTACH or _DGNATTACH.
		private static UnderlayAttachDlgSettings m_dwfAttachSettings =
			new UnderlayAttachDlgSettings( true, true, false, 0 );
		/// <summary>
		/// Passed by ref to AttachDialog, which replaces it with the dialog's settings only after a
		/// reference has been appended.
		/// </summary>
		private static UnderlayAttachDlgSettings m_dgnAttachSettings =
			new UnderlayAttachDlgSettings( true, true, false, 0 );

		// Used for repeat behavior
		private static double m_defaultRotation;
		/// <summary>
		/// Both repeat values are fed into each new jig and overwritten once the worker passes the
		/// scale and rotation steps, even when those steps were not prompted.
		/// </summary>
		private static Scale3d m_defaultScale = new Scale3d(1.0);

		// Private Constructor -- this class is never instantiated.
		// The public methods are all static.
		private Commands() { }

		// The underlying worker that places the actual underlays
		private static ObjectId UnderlayAttachWorker(
			UnderlayAttachDlgParameters	parameters,
			Type						underlayType,		/* PDF, DGN, DWF, etc	*/
			Type						underlayDefType		/* type of underlay def	*/ )
		{
			// Stays Null when the user cancels any jig step. Callers read Null as nothing
			// attached: AttachCmdLine then returns false and AttachDialog skips its commit.
			ObjectId id = ObjectId.Null;

			// Add it to the drawing.
			Database db = 
				Application.DocumentManager.MdiActiveDocument.Database;
			// Both attach paths call this while their own transaction is open, so this one is
			// nested and its work is kept only if the caller commits too. An early return disposes
			// it uncommitted, which discards the new reference.
			using( Transaction tr = 
				Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction() )
			{
				// Get the definitions dictionary for the underlays
				DBDictionary nod =
					(DBDictionary)tr.GetObject( db.NamedObjectsDictionaryId, OpenMode.ForWrite );

				// The definition dictionary and the parameters.Key entry must already exist.
				// AttachCmdLine adds both before it calls here.
				string dictKey = UnderlayDefinition.GetDictionaryKey( underlayDefType );

				DBDictionary defDict =
					(DBDictionary)tr.GetObject( nod.GetAt( dictKey ), OpenMode.ForWrite );

				// Get the definition id.
				ObjectId defID = defDict.GetAt( parameters.Key );

				// Open the current space for write to add the new underlay.
				BlockTableRecord btr = (BlockTableRecord)
					tr.GetObject( db.CurrentSpaceId, OpenMode.ForWrite );

				// and now an underlayRef
				using( UnderlayReference underlayRef =
					(UnderlayReference)Activator.CreateInstance( underlayType ) )
				{
					// Setup the underlay def id
					underlayRef.DefinitionId = defID;

					Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;

					// now jig to get its position, rotation, and scale
					UnderlayAttachJig jig = new UnderlayAttachJig( underlayRef, m_defaultScale,
						m_defaultRotation );

					// Initialize the jig with the values from the dialog, if available
					jig.InsertionPoint = parameters.InsertionPoint;
					// The command-line path passes scale 1 and rotation 0 here, so the jig starts
					// from those values.
					jig.ScaleFactor = parameters.ScaleFactor;
					jig.RotationFactor = parameters.RotationFactor;

					// Assume the result of the insertion point selection
					Point3d insPt = parameters.InsertionPoint;

					// Prompt for the insertion point
					PromptResult pr;
					// A Cancel leaves without adding anything. An empty answer (None) prints an
					// error and drags again, and any other status ends the loop and takes the
					// jig's point.
					if( parameters.PromptInsertion )
					{
						pr = null;
						jig.PromptType = PromptTypeOptions.InsertionPoint;
						do
						{
							pr = ed.Drag( jig );
							if( pr.Status == PromptStatus.Cancel )
								return id;

							if( pr.Status == PromptStatus.None )
								ed.WriteMessage( "\n" + LocalResources.GetString( "ERR_MUSTSPECIFYINSERTION" ) );

						} while( pr.Status == PromptStatus.None  );

						insPt = jig.InsertionPoint;
					}
					// When insertion is not prompted, the dialog's point is used as given.
					underlayRef.Position = insPt;

					// See if we're also prompting for a scale factor
					double rotationfactor = parameters.RotationFactor;
					// These keep the parameter values whenever the matching prompt is off.
					Scale3d scalePt = parameters.ScaleFactor;

					if ( parameters.PromptScale )
					{
						jig.PromptType = PromptTypeOptions.ScaleFactor;

						pr = null;
						do
						{
							// Let's set a default scale
							UnitsValue docUnits = 
                                Application.DocumentManager.MdiActiveDocument.Database.Insunits;
							// An undefined sheet unit falls back to the drawing's units, so the
							// default scale is the conversion from those units to themselves.
							UnitsValue sheetUnits = parameters.SheetUnits;
							if( sheetUnits == UnitsValue.Undefined ) {
								sheetUnits = docUnits;
							}
							// If the factor is 25.4, a sheet whose extents are 11 wide and 8.5
							// high is reported as 279.4000 by 215.9000, and the default scale
							// becomes 25.4 on every axis.
							double docToSheetConversionFactor = 
								UnitsConverter.GetConversionFactor( sheetUnits, docUnits );
							Scale3d defaultScalePt = new Scale3d( docToSheetConversionFactor );
							jig.DefaultScale = defaultScalePt;

							// Let the jig know as well so it can multiply its
							// dimensions to a real value
							jig.UnitsConversionFactor = docToSheetConversionFactor;

							// And calculate & show the dimensions so it can
							// be used in the drag jig
							double height = parameters.SheetExtents.MaxPoint.Y -
								parameters.SheetExtents.MinPoint.Y;
							double width = parameters.SheetExtents.MaxPoint.X -
								parameters.SheetExtents.MinPoint.X;
							height *= docToSheetConversionFactor;
							width *= docToSheetConversionFactor;
							// The unit name printed is the drawing's Insunits enum name with any
							// "Units" text removed.
							Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(
								"\n" + String.Format(
								LocalResources.GetString("IDS_DIMENSIONS"),
								width.ToString( "F4" ),
								height.ToString( "F4" ),
								Application.DocumentManager.MdiActiveDocument.Database.
								Insunits.ToString().Replace("Units", "") ) );
							// A keyword answer repeats the loop, which rebuilds the same default
							// and prints the dimensions again. Cancel leaves without adding
							// anything.
							pr = ed.Drag( jig );
							if( pr.Status == PromptStatus.Cancel )
								return id;

						} while( pr.Status == PromptStatus.Keyword );
						// The jig's scale is taken only after a non-keyword, non-cancel result.
						scalePt = jig.ScaleFactor;
					}
					underlayRef.ScaleFactors = scalePt;
					// Stored whether or not it was prompted, so the next attach starts its jig
					// from this scale.
					m_defaultScale = scalePt;

					// Rotation is a single drag with no re-prompt on empty input; only Cancel
					// stops the attach.
					if ( parameters.PromptRotation )
					{
						jig.PromptType = PromptTypeOptions.RotationFactor;
						pr = ed.Drag( jig );
						if( pr.Status == PromptStatus.Cancel )
							return id;

						rotationfactor = jig.RotationFactor;
					}
					underlayRef.Rotation = rotationfactor;
					// Saved as the repeat default for the next jig.
					m_defaultRotation = rotationfactor;

					// Setup the normal using current database
					Vector3d xAxis = 
						Application.DocumentManager.MdiActiveDocument.Database.Ucsxdir;
					Vector3d yAxis = 
						Application.DocumentManager.MdiActiveDocument.Database.Ucsydir;
					// The cross product of the current UCS X and Y directions is the UCS Z axis,
					// so the underlay lies in the current UCS plane.
					underlayRef.Normal = xAxis.CrossProduct( yAxis );

					// Append it to the current space
					id = btr.AppendEntity( underlayRef );
					// This must follow AppendEntity so the transaction tracks the new entity.
					// Because it sits inside the using block, an earlier cancel leaves an entity
					// that is never appended and is disposed here.
					tr.AddNewlyCreatedDBObject( underlayRef, true );
				}
				// Save everything
				tr.Commit();
			}
			return id;
		}

		/// <summary>
		/// Single mode wraps GetSingeSelection's id, which may be Null, in a one-element array.
		/// Multiple mode runs a filtered selection. Every path returns at least one element, and a
		/// failure returns only ObjectId.Null, which the callers check through element 0.
		/// </summary>
		private static ObjectId[] GetSelection( bool bAllowMultiple,
			string fileType, Type refType )
		{
			if( !bAllowMultiple )
			{
				string prompt = String.Format(
					LocalResources.GetString( "IDS_CLIP_MAIN_PROMPT" ),
					fileType );

				ObjectId id = GetSingeSelection( prompt, refType );
				ObjectId[] ids = { id };
				return ids;
			}

			Editor ed = 
				Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;
			PromptSelectionOptions opts = new PromptSelectionOptions();

			if (bAllowMultiple)
				opts.MessageForAdding = "\n" + String.Format(
					LocalResources.GetString( "IDS_ADJUST_MAIN_PROMPT" ),
					fileType );
			opts.SingleOnly = false;
			// Locked-layer objects are rejected here, matching AllowObjectOnLockedLayer = false in
			// the single pick.
			opts.RejectObjectsOnLockedLayers = true;
			// The filter matches the DXF start code against the registered DXF name of refType, so
			// only references of that one kind can be picked.
			TypedValue[] filList = new TypedValue[1] { 
				new TypedValue( (int)DxfCode.Start, RXObject.GetClass( refType ).DxfName ) };
			SelectionFilter filter = new SelectionFilter( filList );
			// Do the selection
			PromptSelectionResult res = null;

			res = ed.GetSelection( opts, filter );

			if( res.Status == PromptStatus.OK )
			{
				return res.Value.GetObjectIds();
			}

			// A single Null is returned rather than an empty array, which AdjustCmdLn tests for
			// explicitly.
			ObjectId[] nullids = { ObjectId.Null };
			return nullids;
		}

		private static ObjectId GetSingeSelection( string prompt, Type type )
		{
			Editor ed = 
				Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;

			// First do a PickFirst selection
			PromptSelectionResult res = ed.SelectImplied();
			if( res.Status == PromptStatus.OK )
			{
				SelectionSet imp = res.Value;
				ObjectId[] ids = imp.GetObjectIds();
				if( ids.Length > 1 )
				{
					ed.WriteMessage( "\n" +
						LocalResources.GetString( "IDS_INVALIDSELECTION" ) + "\n" );
				}
				else
				{
					if( CheckSelectedTypeIds( ids, type, true ) )
						return ids[0];
				}
			}

			// Repeats the pick until the chosen entity's type matches. Any non-OK status, such as
			// a cancel, returns Null.
			PromptEntityResult ent;
			do
			{
				PromptEntityOptions opts = 
					new PromptEntityOptions( prompt );

				opts.AllowObjectOnLockedLayer = false;
				ent = ed.GetEntity( opts );
				if( ent.Status != PromptStatus.OK )
					return ObjectId.Null;
			} while( CheckSelectedTypeIds( new ObjectId[] { ent.ObjectId },
				type, true ) == false ) ;
			return ent.ObjectId;
		}

		/// <summary>
		/// Matching uses the exact runtime type, so subclasses of the requested type fail. It stops
		/// at the first mismatch, and an empty array yields true. The transaction only reads and is
		/// never committed.
		/// </summary>
		private static bool CheckSelectedTypeIds( ObjectId[] ids, Type type,
			bool displayErrorMessage )
		{
			Editor ed = 
				Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;

			using( Transaction tr =
				Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction() )
			{
				foreach( ObjectId id in ids )
				{
					DBObject ent = tr.GetObject( id, OpenMode.ForRead );
					if( ent.GetType() != type )
					{
						if( displayErrorMessage )
						{
							string msg = String.Format(
								LocalResources.GetString( "IDS_NOT_UNDERLAY" ),
								(type == m_dgnRefType)? m_extDgn : m_extDwf );
							ed.WriteMessage( "\n" + msg + "\n" );
						}
						return false;
					}
				}
			}
			return true;
		}

		// Set up some defaults for the below routine, which provides
		// repeat behavior
		private static string defaultAdjust = "FADE"; // default option sticks between invocations:
		private static int    defaultFade = UnderlayReference.DefaultFade;
		private static int    defaultContrast = UnderlayReference.DefaultContrast;
		private static string defaultMonochrome = "NO";

		// The worker routine for the two DWF/DGN commands
		// We use the generic type to as the parameter so we can easily
		// add more types in the future
		private static void AdjustCmdLn( string fileType, Type refType )
		{
			// Returns early for an empty result or the single Null that GetSelection gives on
			// cancel.
			ObjectId[] ids = GetSelection( true, fileType, refType );

			if( ids.Length <= 0 )
				return;

			if( ids.Length == 1 && ids[0] == ObjectId.Null )
				return;

			// The -1 start values keep each value prompt looping until GetInteger returns a
			// number.
			int fadeVal = -1;
			int contVal = -1;
			bool monoVal = false;
			Editor ed = 
				Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;

			PromptKeywordOptions pko = new PromptKeywordOptions(
				"\n" + String.Format(
				LocalResources.GetString( "IDS_DWFADJUSTCMDPROMPT" ),
				fileType ),
				"FADE CONTRAST MONOCHROME" );
			// The keyword picked last time is offered as the default.
			pko.Keywords.Default = defaultAdjust;

			// Get the first option
			PromptResult res;
			res = ed.GetKeywords( pko );

			// Canceled
			if( res.Status != PromptStatus.OK )
				return;

			// Each option prompts for one value and writes it to every selected reference in one
			// transaction. It then stores that value as the next default.
			switch( res.StringResult )
			{
				case "FADE":
					// Now the value
					do
					{
						PromptIntegerOptions valopts = new
							PromptIntegerOptions( String.Format( "\n" + 
							LocalResources.GetString( "IDS_ATTENUATIONPROMPT" ),
							UnderlayReference.FadeLowerLimit,
							UnderlayReference.FadeUpperLimit ) );
						// With UseDefaultValue set, pressing Enter applies the last fade, and the
						// limits come from UnderlayReference's fade range.
						valopts.DefaultValue = defaultFade;
						valopts.AllowNegative = false;
						valopts.AllowZero = true;
						valopts.UseDefaultValue = true;
						valopts.LowerLimit = UnderlayReference.FadeLowerLimit;
						valopts.UpperLimit = UnderlayReference.FadeUpperLimit;
						PromptIntegerResult intres = ed.GetInteger( valopts );
						if( intres.Status == PromptStatus.Cancel )
							return;

						fadeVal = intres.Value;
					} while( fadeVal == -1 );

					// Loop for the selected objects
					using( Transaction tr =
						Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction() )
					{
						foreach( ObjectId id in ids )
						{
							// The cast holds for both DWF and DGN because the selection filter
							// admitted only refType objects.
							UnderlayReference refe = (UnderlayReference)
								tr.GetObject( id, OpenMode.ForWrite );
							refe.Fade = fadeVal;
						}

						tr.Commit();
					}
					// Updated only after the commit, so a cancelled prompt keeps the previous
					// default.
					defaultFade = fadeVal;
					break;

				case "CONTRAST":
					do
					{
						PromptIntegerOptions valopts = new
							PromptIntegerOptions( String.Format( "\n" +
							LocalResources.GetString( "IDS_CONTRASTPROMPT" ),
							UnderlayReference.ContrastLowerLimit,
							UnderlayReference.ContrastUpperLimit ) );
						// Same pattern as fade, bounded by UnderlayReference's contrast limits and
						// defaulting to the last contrast.
						valopts.DefaultValue = defaultContrast;
						valopts.AllowNegative = false;
						valopts.UseDefaultValue = true;
						valopts.AllowZero = true;
						valopts.LowerLimit =
							UnderlayReference.ContrastLowerLimit;
						valopts.UpperLimit =
							UnderlayReference.ContrastUpperLimit;
						PromptIntegerResult intres = ed.GetInteger( valopts );
						if( intres.Status == PromptStatus.Cancel )
							return;

						contVal = intres.Value;
					} while( contVal == -1 );

					using( Transaction tr =
						Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction() )
					{
						foreach( ObjectId id in ids )
						{
                            UnderlayReference refe = (UnderlayReference)
								tr.GetObject( id, OpenMode.ForWrite );
							refe.Contrast = contVal;
						}
						tr.Commit();
					}

					defaultContrast = contVal;
					break;

				case "MONOCHROME":
					{
						PromptKeywordOptions monopko = new PromptKeywordOptions(
							"\n" + LocalResources.GetString("IDS_MONOCHROMEPROMPT"),
							"YES NO");
						monopko.Keywords.Default = defaultMonochrome;

						PromptResult monores;
						monores = ed.GetKeywords(monopko);
						// A non-OK answer leaves the switch without touching the references, yet
						// defaultAdjust below still becomes MONOCHROME.
						if (monores.Status != PromptStatus.OK)
							break;

						switch (monores.StringResult)
						{
							case "YES":
								monoVal = true;
								break;
							case "NO":
								monoVal = false;
								break;
							// Any other keyword returns at once, so neither default is updated.
							default:
								return;
						}

						using (Transaction tr =
							Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction())
						{
							foreach (ObjectId id in ids)
							{
								UnderlayReference refe = (UnderlayReference)
									tr.GetObject(id, OpenMode.ForWrite);
								refe.Monochrome = monoVal;
							}
							tr.Commit();
							// The YES or NO text is kept so it becomes the default keyword next
							// time.
							defaultMonochrome = monores.StringResult;
						}
					}
					break;
				default:
					break;
			}

			// Save as the new default
			defaultAdjust = res.StringResult;
			return;
		}

		/// <summary>
		/// Returns true only when the worker appended a reference. The -ATTACH commands commit
		/// their transaction only in that case, so the definition dictionary changes are rolled
		/// back on failure. Control flows from file prompt to item prompt to definition creation to
		/// the worker.
		/// </summary>
		private static bool AttachCmdLine(string extension, UnderlayHost host,
            string underlayItemType, Type underlayDefType,
            Type underlayRefType)
		{
			Editor ed = 
				Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;
			PromptOpenFileOptions fileopts = new PromptOpenFileOptions(
				String.Format( LocalResources.GetString(
				"IDS_GETFILECMDLINEPROMPT" ), extension ) );
			fileopts.DialogName = extension + "openDialog";
            fileopts.DialogCaption = String.Format(
                LocalResources.GetString("ID_OPENFILEDIA_TITLE"),
				extension );

            if (extension == m_extDgn)
            {
                fileopts.Filter = LocalResources.GetString(
                    "IDS_DGN_FILEOPEN_EXT_FLTR");
            }
            else
            {
                // For DWF this builds "|*.DWF||*.*" from the extension, while DGN uses a filter
                // string from the resources.
                fileopts.Filter = "|*." + extension + "||*.*";
            }
            fileopts.PreferCommandLine = true;

            UnderlayItem[] items = null;
			try
			{
				bool again = true;
                String filename = null;
                String fullfilename = null;
                UnderlayItem selectedItem = null;
				// Repeats the file prompt until GetSheets yields at least one item. A non-OK
				// prompt returns false, and the finally block still disposes the items.
				while( again )
				{
                    PromptResult res = ed.GetFileNameForOpen( fileopts );

                    // Trim any leading or trailing blanks,
                    // and append the extension if the user didn't
                    // include one:
                    if (res.Status != PromptStatus.OK)
                        return false;

                    filename = res.StringResult.Trim();

                    // A bare name such as "plan" becomes "plan.DWF", while "plan.dwf" is left as
                    // typed.
                    if (!Path.HasExtension(filename))
                    {
                        filename = Path.ChangeExtension(filename, extension);
                    }
					// filename keeps the user's form and is stored as SourceFileName, while the
					// FindFile result is the path used to read the sheets.
					fullfilename = HostApplicationServices.Current.FindFile(
						filename, 
						Application.DocumentManager.MdiActiveDocument.Database, 
						FindFileHint.Default );

					items = AttachUnderlayDialog.GetSheets( fullfilename,
						host, extension, false, false );
					if( items == null || items.Length == 0 )
						again = true;
					else
						again = false;
				}
				if( items == null )
					return false;

				// Lookup ignores case, so typing "SHEET1" selects an item named "Sheet1".
				Dictionary<String, UnderlayItem> itemDict =
					new Dictionary<string, UnderlayItem>(
					StringComparer.OrdinalIgnoreCase );
				foreach( UnderlayItem item in items )
					itemDict.Add( item.Name, item );
				PromptStringOptions stropts = new PromptStringOptions(
					"\n" + String.Format( LocalResources.GetString(
					"IDS_ITEMPROMPT" ),
					underlayItemType ) );
				stropts.AllowSpaces = true;
				// The first item's name is offered as the default answer.
				stropts.DefaultValue = items[0].Name;

				again = true;
				while( again )
				{
					PromptResult res =
						ed.GetString( stropts );
					if( res.Status != PromptStatus.OK )
						return false;

					// The list-request token lists matching item names instead of selecting one,
					// and the item prompt then repeats.
					if( res.StringResult.Trim() ==
						LocalResources.GetString( "IDS_QUESTIONMARK" ) )
					{
						PromptStringOptions stropts2 = new
							PromptStringOptions( String.Format(
							LocalResources.GetString( "IDS_ITEMLISTPROMPT" ),
							underlayItemType ) );
						// The "*" default makes the wildcard match list every item name.
						stropts2.DefaultValue = "*";

						PromptResult res2 = ed.GetString( stropts2 );
						if( res2.Status == PromptStatus.OK )
						{
							bool foundAny = false;
							foreach( string name in itemDict.Keys )
							{
								if( Autodesk.AutoCAD.Internal.Utils.WcMatch( name,
									res2.StringResult ) )
								{
									foundAny = true;
									ed.WriteMessage( "\n" + name );
								}
							}
							if( !foundAny )
								ed.WriteMessage( "\n" + String.Format(
									LocalResources.GetString( "IDS_ITEMNOMATCH" ),
									underlayItemType ) );
							Autodesk.AutoCAD.Internal.Utils.TextScr();
						}
						else
						{
							// Cancelling the list pattern abandons the whole attach.
							return false;
						}
					}
					else
					{
						string itemName = res.StringResult;
						// An unknown name prints an error naming the name and the file, and the
						// prompt repeats.
						if( itemDict.ContainsKey( itemName ) )
						{
							again = false;
							selectedItem = itemDict[itemName];
						}
						else
						{
							ed.WriteMessage( "\n" + String.Format(
                                LocalResources.GetString( "IDS_INVALIDITEMSELECTION" ),
								itemName, fullfilename ) );
						}
					}
				}

				// Create the definition for the selected item
				UnderlayDefinition underlayDef =
					(UnderlayDefinition)Activator.CreateInstance( underlayDefType );
				underlayDef.SourceFileName = filename;
				underlayDef.SetUnderlayItem( filename, fullfilename, selectedItem );

				// With ActiveFileName "C:\plans\site.dwf" and item "Sheet1", the key is "site",
				// the separator resource, and "Sheet1". RepairSymbolName then adjusts any
				// characters not allowed in symbol names.
				string key = Path.GetFileNameWithoutExtension( underlayDef.ActiveFileName ) +
					LocalResources.GetString( "IDS_SHEETKEYSEPARATOR" ) + selectedItem.Name;
				key = SymbolUtilityServices.RepairSymbolName( key, false );

				// Add the definition to the drawing, if it isn't there yet
				Database db = Application.DocumentManager.MdiActiveDocument.Database;
				// This requires a caller that has already started a transaction; the -ATTACH
				// commands start one. The caller's top transaction stays open here and is ended
				// by the caller's using block.
				Transaction tr = db.TransactionManager.TopTransaction;
				{
					DBDictionary nod =
						(DBDictionary)tr.GetObject( db.NamedObjectsDictionaryId, OpenMode.ForWrite );
					string dictKey = UnderlayDefinition.GetDictionaryKey( underlayDefType );
					// The dictionary for this underlay kind is created on the first attach of that
					// kind in the drawing.
					if( !nod.Contains( dictKey ) )
					{
						using( DBDictionary newDict = new DBDictionary() )
						{
							nod.SetAt( dictKey, newDict );
							tr.AddNewlyCreatedDBObject( newDict, true );
						}
					}

					DBDictionary defDict =
						(DBDictionary)tr.GetObject( nod.GetAt( dictKey ), OpenMode.ForWrite );
					// If the key already exists, the definition already in the drawing is kept,
					// and the reference is linked to it through the key.
					if( !defDict.Contains( key ) )
					{
						defDict.SetAt( key, underlayDef );
						tr.AddNewlyCreatedDBObject( underlayDef, true );
					}
				}

				// Now place the underlay
				UnderlayAttachDlgParameters parameters = new UnderlayAttachDlgParameters(
					true, true, true, Point3d.Origin, new Scale3d( 1.0 ), 0.0,
					filename, key, selectedItem.Units, selectedItem.Extents );
				// The parameters start at the origin with scale 1 and rotation 0. They carry the
				// key so the worker finds the definition added above, plus the item's units and
				// extents for the default scale and the dimension message.
				return !UnderlayAttachWorker( parameters, underlayRefType,
					underlayDefType ).IsNull;
			}
			catch( Autodesk.AutoCAD.Runtime.Exception ex )
			{
				// A user break stays silent. An empty-item status gets its own message, and every
				// other runtime error reports that the underlay cannot be opened.
				if( ex.ErrorStatus != ErrorStatus.UserBreak )
				{
					String message;
					if( ex.ErrorStatus == ErrorStatus.EmptyBlockName )
						message = String.Format( LocalResources.GetString(
							"ERR_ITEMEMPTY" ), extension );
					else
						message = String.Format( LocalResources.GetString(
							"ERR_CANTOPENUNDERLAY" ), extension );
					Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(
						message + "\n" );
				}
			}
			finally
			{
				// Runs on every exit from the try, including the early returns, so each
				// UnderlayItem is disposed.
				if( items != null )
					for( int index = 0; index < items.Length; index++ )
						items[index].Dispose();
			}
			return false;
		}

		/// <summary>
		/// With no file given, it prompts for one first. The dialog runs inside a transaction that
		/// is committed only when the worker returns a real id. An empty PromptAttachResult means
		/// nothing was attached, and settings change only on success.
		/// </summary>
		private static PromptAttachResult AttachDialog( string file, string extension,
			UnderlayHost host, Type underlayDefType, Type underlayRefType,
			ref UnderlayAttachDlgSettings settings )
		{
			UnderlayItem[] items = null;
			try
			{
				bool fileIsGiven = (file != null);
				// First get a file
				if( file == null )
				{
					PromptOpenFileOptions fileopts =
						new PromptOpenFileOptions( String.Format(
						LocalResources.GetString( "IDS_GETFILECMDLINEPROMPT" ),
						extension ) );
					fileopts.DialogName = extension + "openDialog";
					fileopts.DialogCaption = String.Format(
						LocalResources.GetString( "ID_OPENFILEDIA_TITLE" ),
						extension );

                    if (extension == m_extDgn)
                    {
                        fileopts.Filter = LocalResources.GetString("IDS_DGN_FILEOPEN_EXT_FLTR");
                    }
                    else
                    {
                        fileopts.Filter = "|*." + extension + "||*.*";
                    }
					PromptFileNameResult res = null;
					// This loop ends once GetSheets returns any non-null array, even an empty one,
					// and only a non-OK file prompt leaves it early.
					while( items == null )
					{
						res = Application.DocumentManager.MdiActiveDocument.
							Editor.GetFileNameForOpen( fileopts );
						if( res.Status != PromptStatus.OK )
							return new PromptAttachResult();
						file = res.StringResult;

						// Get the models and sheets
						items = AttachUnderlayDialog.GetSheets( file, host, extension,
							false, true );
					}
				}
				else
				{
					// filename was entered on the command line
					items = AttachUnderlayDialog.GetSheets( file, host, extension,
						false, true );
				}

				// Instantiate the dialog after having gotten the file
				using( Transaction tr = 
					Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction() )
				using (AttachUnderlayDialog dlg = new AttachUnderlayDialog(settings,
					underlayDefType, host, items, extension))
				{
					// Now show the dialog
					dlg.IncomingFile = file;
					// This disables the choose button and textbox
					if( fileIsGiven )
						dlg.DisableFileControls();
					// The transaction stays open around the dialog so the worker's transaction
					// nests inside it. Any result other than OK falls out of the using block, and
					// the transaction is disposed uncommitted.
					if( Application.ShowModalDialog( dlg ) == DialogResult.OK )
					{
						// Deal with the results
						// Note that it will throw depending upon the
						// actual underlay, so trap for that
						ObjectId id;
						try
						{
							id = UnderlayAttachWorker( dlg.Result, underlayRefType,
								underlayDefType );
						}
						catch( Autodesk.AutoCAD.Runtime.Exception ex )
						{
							if( ex.ErrorStatus != ErrorStatus.UserBreak )
							{
								String message;
								if( ex.ErrorStatus == ErrorStatus.EmptyBlockName )
									message = String.Format( LocalResources.GetString(
										"ERR_ITEMEMPTY" ), extension );
								else
									message = String.Format( LocalResources.GetString(
										"ERR_CANTOPENUNDERLAY" ), extension );
								// Unlike the command-line path, errors here are shown in a warning
								// message box.
								MessageBox.Show( null, message,
									String.Format(
									LocalResources.GetString( "ERR_DRAWINGNOTSAVETITLE" ),
									extension ), MessageBoxButtons.OK, MessageBoxIcon.Warning );
							}
							return new PromptAttachResult();
						}

						if( id.IsNull )
							return new PromptAttachResult();

						// Saved only after a successful attach, so a cancelled or failed attach
						// keeps the previous dialog settings for the next run.
						settings = dlg.Settings;
						tr.Commit();
						return new PromptAttachResult( id );
					}
				}
			}
			finally
			{
				if( items != null )
					for( int index = 0; index < items.Length; index++ )
						items[index].Dispose();
			}
			return new PromptAttachResult();
		}

		/// <summary>
		/// Public entry that attaches a given file through the dialog. When called from application
		/// context rather than from a document, it throws an exception built from error status 335.
		/// </summary>
		public static PromptAttachResult AttachDwf( string file )
		{
			if( Application.DocumentManager.IsApplicationContext )
				Interop.ThrowExceptionForErrorStatus( 335 );

			return AttachDialog( file, m_extDwf, UnderlayHost.DwfHost, m_dwfDefType, m_dwfRefType,
				ref m_dwfAttachSettings ); 
		}

		/// <summary>
		/// The dialog command prompts for the file itself, because AttachDialog receives a null
		/// file.
		/// </summary>
		[CommandMethod( "AcUnderlayCommands", "DWFATTACH", "DWFATTACH",
			CommandFlags.Modal, "DWFATTACH" )]
		public static void DwfAttach()
		{
			AttachDialog( null, m_extDwf, UnderlayHost.DwfHost, m_dwfDefType,
				m_dwfRefType, ref m_dwfAttachSettings ); 
		}


		/// <summary>
		/// The outer transaction that AttachCmdLine reads as TopTransaction. Without the commit on
		/// true, disposing it discards both the definition and the reference.
		/// </summary>
		[CommandMethod( "AcUnderlayCommands", "-DWFATTACH", "-DWFATTACH",
			CommandFlags.Modal, "DWFATTACHCMDLINE" )]
		public static void DwfAttachCmdLine()
		{
			string targetTypeString = LocalResources.GetString( "IDS_SHEET" );
			UnderlayHost host = UnderlayHost.DwfHost;

			using( Transaction tr = Application.DocumentManager.MdiActiveDocument.
				TransactionManager.StartTransaction() )
			{
				bool retval = AttachCmdLine( m_extDwf, host, targetTypeString, m_dwfDefType,
					m_dwfRefType );
				if( retval )
					tr.Commit();
			}
		}

		[CommandMethod( "AcUnderlayCommands", "DWFCLIP", "DWFCLIP",
			CommandFlags.UsePickSet, "DWFCLIP" )]
		public static void DwfClip()
		{
			// Element 0 always exists because single-mode GetSelection returns a one-element
			// array, and Null there means the pick was cancelled.
			ObjectId objId = GetSelection( false, m_extDwf, m_dwfRefType )[0];
			if( objId == ObjectId.Null )
				return;

			ClipCmd clipCmd = new ClipCmd();
			clipCmd.Execute( objId, m_extDwf );
		}

		/// <summary>
		/// Both command names run the same command-line adjust routine.
		/// </summary>
		[CommandMethod( "AcUnderlayCommands", "-DWFADJUST", "-DWFADJUST",
			CommandFlags.UsePickSet, "DWFADJUSTCMDLINE" )]
		[CommandMethod( "AcUnderlayCommands", "DWFADJUST", "DWFADJUST",
			CommandFlags.UsePickSet, "DWFADJUSTCMDLINE" )]
		public static void DwfAdjustCmdLine()
		{
			AdjustCmdLn( m_extDwf, m_dwfRefType ); 
		}

		/// <summary>
		/// DGN counterpart of AttachDwf, with the same application-context check.
		/// </summary>
		public static PromptAttachResult AttachDgn( string file )
		{
			if( Application.DocumentManager.IsApplicationContext )
				Interop.ThrowExceptionForErrorStatus( 335 );

			return AttachDialog( file, m_extDgn, UnderlayHost.DgnHost,
				m_dgnDefType, m_dgnRefType, ref m_dgnAttachSettings ); 
		}

		[FileExistsCondition("acdgnui.arx")]
		[CommandMethod( "AcUnderlayCommands", "DGNATTACH", "DGNATTACH",
			CommandFlags.Modal, "DGNATTACH" )]
		public static void DgnAttach()
		{
			AttachDialog( null, m_extDgn, UnderlayHost.DgnHost, m_dgnDefType,
				m_dgnRefType, ref m_dgnAttachSettings ); 
		}

		[CommandMethod( "AcUnderlayCommands", "-DGNATTACH", "-DGNATTACH",
			CommandFlags.Modal, "DGNATTACHCMDLINE" )]
		[FileExistsCondition("acdgnui.arx")]
		public static void DgnAttachCmdLine()
		{
			// DGN files are offered as models rather than sheets, which changes only the wording
			// of the item prompts.
			String targetTypeString = LocalResources.GetString( "IDS_MODEL" );
			UnderlayHost host = UnderlayHost.DgnHost;

			using( Transaction tr =
				Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction() )
			{
				bool retval = AttachCmdLine( m_extDgn, host, targetTypeString, m_dgnDefType,
					m_dgnRefType );
				if( retval )
					tr.Commit();
			}
		}

		[FileExistsCondition("acdgnui.arx")]
		[CommandMethod( "AcUnderlayCommands", "DGNCLIP", "DGNCLIP",
			CommandFlags.UsePickSet, "DGNCLIP" )]
		public static void DgnClip()
		{
			// Same single-pick flow as DwfClip, limited to DGN references.
			ObjectId objId = GetSelection( false, m_extDgn, m_dgnRefType )[0];
			if( objId == ObjectId.Null )
				return;

			ClipCmd clipCmd = new ClipCmd();
			clipCmd.Execute( objId, m_extDgn );
		}

		[CommandMethod( "AcUnderlayCommands", "-DGNADJUST", "-DGNADJUST",
			CommandFlags.UsePickSet, "DGNADJUSTCMDLINE" )]
		[FileExistsCondition("acdgnio.dll")]
		[CommandMethod( "AcUnderlayCommands", "DGNADJUST", "DGNADJUST",
			CommandFlags.UsePickSet, "DGNADJUSTCMDLINE" )]
		public static void DgnAdjustCmdLine()
		{
			// Shares AdjustCmdLn and its static defaults with the DWF adjust command.
			AdjustCmdLn( m_extDgn, m_dgnRefType );
		}
		#endregion
	}
	#endregion
	#endregion
}
