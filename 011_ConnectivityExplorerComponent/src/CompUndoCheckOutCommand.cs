/*
 * Undoes the check out of the selected component files. It strips virtual components and duplicate
 * file masters from the selection, refreshes the file versions, finds their common folder, and
 * builds a dependency tree from the component definitions. Both are passed to the shared
 * undo-check-out routine, and each affected file is then reported to the context's change list.
 * OnUpdate enables the command only for a non-empty selection that is checked out for a component
 * and holds no objects that cannot undo a check out.
 */
using System;
using System.Collections;

using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Executes an undo check out command
	/// </summary>
	internal class CompUndoCheckOutCommand : ExplorerCommand
	{
		public override void OnExecute( ExplorerCommandContext context ) {
			UndoCheckOutCommand.UndoCheckOutDataModel dataModel = null;
			ExplorerSelectionSet currentSelectionSet = CompUtilities.RemoveVirtualComponentFromComponentSelectionSet( context.CurrentSelectionSet );
			CompUtilities.RemoveDuplicateFileMastersFromComponentSelectionSet( currentSelectionSet );
				
			if ( currentSelectionSet == null ) {
				UndoCheckOutCommand.CriticalError( "undoCheckOutInitError" );
				return;
			}

			if ( currentSelectionSet.Objects.Count == 0 ) {
				UndoCheckOutCommand.CriticalError( "undoCheckOutNoItemsSelectedError" );
				return;
			}

			ArrayList selectedFileVersions = CompUtilities.RefreshFileVersionListFromSelectionSet( currentSelectionSet );
			
			// A count mismatch means the refreshed versions no longer line up one-to-one with the
			// selection, so the command stops rather than act on part of it.
			if ( currentSelectionSet.Objects.Count != selectedFileVersions.Count ) {
				UndoCheckOutCommand.CriticalError( "itemsLostFromSelectionSet" );
				return;
			}

			Connectivity.Services.Document.Folder commonFolder = Utilities.FindCommonFolder( selectedFileVersions );

			// Without a common folder the command ends silently, before the wait cursor is shown.
			if ( commonFolder == null ) {
				return;
			}

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

			ArrayList compDefinitions = CompUtilities.GetDefinitionsFromSelectionSet( currentSelectionSet );
			IGetDependencies tree = new ComponentGetDependencies( compDefinitions );

			dataModel = new UndoCheckOutCommand.UndoCheckOutDataModel( tree, commonFolder, false );

			ArrayList affectedItems;
			UndoCheckOutCommand.DoUndoCheckOut( dataModel, out affectedItems );

			// affectedItems may come back null. Each item's File is reported as updated, and if
			// any report throws, the whole form is refreshed instead.
			if ( affectedItems != null && affectedItems.Count > 0 ) {
				try {
					foreach ( EnhancedHierarchyItem item in affectedItems ) {
						IExplorerObject explorerObject = item.File as IExplorerObject;
						context.ChangeList.OnUpdate( explorerObject, true );
					}
				} catch {
					ExplorerApp.Application.RefreshForm();
				}
			}

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		public override void OnUpdate( ExplorerCommandContext context, ref CommandState commandState ) {
			commandState.Visible = true;
			commandState.Enabled = true;

			ExplorerSelectionSet currentSelectionSet = CompUtilities.RemoveVirtualComponentFromComponentSelectionSet( context.CurrentSelectionSet );
			
			// Visible stays true in every case; only Enabled is turned off for an empty or
			// unusable selection.
			if ( currentSelectionSet == null || currentSelectionSet.Objects.Count == 0 ) {
				commandState.Enabled = false;
				return;
			}

			//	Check if the files are checked out as a component before calling other checks
			if ( !CompUtilities.FilesInSelectionSetAreCheckedOutForComponent( currentSelectionSet ) ) {
				commandState.Enabled = false;
				return;
			}

			//	Check if the selection contains objects that cannot do an undo checkout
			if ( CompUtilities.HasInvalidObjsInSelectionList( context ) ) {
				commandState.Enabled = false;
			}
		}
	}
}
