using System;
using System.IO;
using System.Data;
using System.Reflection;
using System.Collections;
using Connectivity.Proxies.Utils;
using Connectivity.Common;
using Connectivity.Common.Vault;
using Connectivity.Services.Component;
using Connectivity.Services.Document;
using Connectivity.Application.VaultBase;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;
using Connectivity.Proxies.Component;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Miscellaneous Utilities for the Component Explorer.
	/// </summary>
	public class CompUtilities
	{
		#region Private data

		/// <summary>
		/// A shared instance of the ResourceUtil class for this project, used to centralize
		/// access to strings stored in this project's resource file.  This instance can be
		/// accessed via the public property below.
		/// </summary>
		private static ResourceUtil m_resourceUtil = new ResourceUtil("Connectivity.Explorer.Component.Resource",
			Assembly.GetExecutingAssembly());

		#endregion

		#region Properties

		#region ResourceUtil

		/// <summary>
		/// A shared instance of the ResourceUtil class for this project, used to centralize
		/// access to strings stored in this project's resource file.
		/// </summary>
		/// <returns>
		/// The <b>ResourceUtil</b> instance.
		/// </returns>
		public static ResourceUtil ResourceUtil
		{
			get { return m_resourceUtil; }
		}

		#endregion

		#endregion

		#region Component Based Functions

		/// <summary>
		/// When creating a component for display, we use the same function for both the
		/// addition of components to an assembly and the creation of a component definition.
		/// If a definition is being created, we only want to display the name of the file
		/// name, not the properties of the definition itself.  This function makes that
		/// translation.
		/// </summary>
		/// <param name="selectionSet">The selection set.</param>
		/// <returns>ArrayList of ProductComponents respresenting the files to add to the file.</returns>
		public static ArrayList GetDefinitionsFromSelectionSet(ExplorerSelectionSet selectionSet )
		{
			// Components can contain definitions.
			ArrayList compList = new ArrayList();

			// Items that are not ProductComponent are skipped. Definition-type components are
			// replaced by their ComponentDefinition.
			foreach( Object curObj in selectionSet.Objects )
			{
				// Only add components.
				ProductComponent curComp = curObj as ProductComponent;
				if( null != curComp )
				{
					// Add only the first of the component definitions, as this is 
					// only used for creation of component definitions
					if( curComp.Type == Connectivity.Services.Component.Component.ComponentType.ComponentDefinition )
						compList.Add( curComp.ComponentDefinition );
					else
						compList.Add( curComp );
				}
			}
			return compList;
		}

		public static FileVersion GetFileVersionFromSingleSelectedComponent( ExplorerCommandContext context )
		{
			FileVersion fileVersion = null;
			ProductComponent comp = GetSingleSelectedComponent( context );
			if( comp!=null && comp.DefinitionFileVersion!=null )
			{
				fileVersion = comp.DefinitionFileVersion;
			}
			return fileVersion;
		}

		public static ProductComponent GetSingleSelectedComponent( ExplorerCommandContext context )
		{
			// return null if the selection set is empty or contains more than one object
			ExplorerSelectionSet curSelectionSet = context.CurrentSelectionSet;
			// Null when nothing or more than one object is selected, even if exactly one of them
			// is a component.
			if( curSelectionSet == null || curSelectionSet.Objects.Count != 1 )
				return null;

			ProductComponent comp = ( ProductComponent ) curSelectionSet.GetSingleSelection( typeof( ProductComponent ) );

			return comp;
		}

		public static bool HasInvalidObjsInSelectionList( ExplorerCommandContext context  )
		{
			bool hasInvalidObjs = false;
			ExplorerSelectionSet curSelectionSet = context.CurrentSelectionSet;

			// check the selection set to see if it was actually files, if so, exit because
			// file objects aren't valid
			foreach( object selObject in curSelectionSet.Objects )
			{
				// A single non-component object makes the whole selection invalid; an empty
				// selection counts as valid.
				if( !(selObject is ProductComponent) )
				{
					hasInvalidObjs = true;
					break;
				}
			}

			return hasInvalidObjs;
		}


		/// <summary>
		/// Takes the current selection set and returns an arraylist of the
		/// file versions contained within its array of FileVersions contained
		/// within ProductComponent objects.
		/// </summary>
		/// <param name="selectionSet">The selection set from which to pull the file versions.</param>
		/// <returns>An ArrayList containing all file versions within the selection set.</returns>
		public static ArrayList RefreshFileVersionListFromSelectionSet( ExplorerSelectionSet selectionSet )
		{
			ArrayList curVerIds = new ArrayList();

			foreach ( Object curObj in selectionSet.Objects )
			{
				ProductComponent curComp = curObj as ProductComponent;
				if ( null != curComp )
				{
					// Make sure that the file version is not null.
					if ( null != curComp.DefinitionFileVersion &&
						!curVerIds.Contains( curComp.DefinitionFileVersion.File.Id) )
					{
						curVerIds.Add(curComp.DefinitionFileVersion.File.Id);
					}
				}
			}

			return VaultUtils.RefreshFileVersionListFromSelectionSet( curVerIds );
		}

		/// <summary>
		/// Checks to see if there are any duplicate file masters in the current selection set.  This can
		/// happen if the cached list of occurrences has stale data in it (i.e. a component was moved
		/// to a different section of the product file, and this list of occcurences is out of sync with
		/// the actual component list).
		/// </summary>
		/// <param name="selectionSet"></param>
		public static void RemoveDuplicateFileMastersFromComponentSelectionSet( ExplorerSelectionSet selectionSet )
		{
			// just return if there's one or less items in the selection set
			if ( selectionSet.Objects.Count < 2 )
				return;

			object obj = selectionSet.Objects[0];

			// Runs only when every object has the same type and the first one is a
			// ProductComponent, which makes the typed foreach below safe.
			if ( selectionSet.IsHomogenous() && obj is ProductComponent)
			{
				ArrayList masterIds = new ArrayList();

				// make a copy of the selection set objects for iterating
				ArrayList copyObjectList = selectionSet.Objects.Clone() as ArrayList;

				foreach( ProductComponent comp in copyObjectList )
				{
					if ( comp is ProductComponent && comp.DefinitionFileVersion != null )
					{
						// The first component seen for each master id stays; later ones are
						// removed from the live selection.
						if ( masterIds.Contains( comp.DefinitionFileVersion.MasterId) )
						{
							// we already have a file of this type, filter it out
							selectionSet.Objects.Remove(comp);
						}
						else
							masterIds.Add( comp.DefinitionFileVersion.MasterId );
					}
				}
			}
		}

		public static bool FilesInSelectionSetAreCheckedOutForComponent( ExplorerSelectionSet selectionSet )
		{
			// Not logged in
			if (!VaultExplorerAppBase.Instance.VaultManager.Connection.IsSignedIn())
				return false;	// bail out now, not valid

			if ( selectionSet == null )
				return false;	// bail out now, not valid

			else if (selectionSet.Objects.Count == 0)
				return false;	// bail out now, not valid
			else
			{
				// Copied so the check is not disturbed if the selection changes while it runs.
				ArrayList objList = new ArrayList(selectionSet.Objects);

				try
				{

					// create an enumerator and put it into the proper starting position
					IEnumerator ienumerator = objList.GetEnumerator();
					ienumerator.Reset();

					// keep looping while there are still objects in the selection set
					while( ienumerator.MoveNext() )
					{
						ProductComponent comp = ienumerator.Current as ProductComponent;
						// Any non-component, a component without a definition file, or a file not
						// checked out to the current user makes the result false.
						if ( comp == null || comp.DefinitionFileVersion == null || !FileUtils.IsFileCheckedOutToCurrentUser( comp.DefinitionFileVersion.File ) )
							return false;
					}
				}

					// check if there is any exception during the iteration
				catch(Exception e)
				{
					// After an exception is shown, control falls through to return true.
					CommonMessageBox.Show( e.Message );
				}
			}

			// if we got here, then no files that aren't checked out were found
			return true;
		}

		/// <summary>
		/// Overloaded FilenameCheck to display the correct msg for reports
		/// </summary>
		/// <param name="reportName"></param>
		public static void CheckingReportFileName(ref string reportName)
		{
			string xls = ".xls";
			// Appends ".xls" unless the name already ends with it after at least one character, so
			// "a" becomes "a.xls" and ".xls" becomes ".xls.xls". The match is case-sensitive, so
			// "a.XLS" becomes "a.XLS.xls".
			if(reportName!=null && reportName.Length > 0)
			{
				int lastIndex = reportName.LastIndexOf(xls);
				if( reportName.Length > xls.Length && lastIndex!=-1 && reportName.Length - xls.Length == lastIndex )
				{
					// Do nothing

				}
				else
				{
					reportName += xls;
				}

				// Checked after the extension is added; a null, empty or invalid name throws with
				// the localized prompt.
				char[] invalidChars = Path.GetInvalidFileNameChars();
				for (int i=0; i<invalidChars.Length; i++)
				{
					if (reportName.Contains(invalidChars[i].ToString()))
					{
						throw new System.Exception( ResourceUtil.GetString( "invalidFileNamePrompt" ) );
					}
				}
			}
			else
			{
				throw new System.Exception( ResourceUtil.GetString( "invalidFileNamePrompt" ) );
			}
		}

		/// <summary>
		/// Remove vritual file from the selection set
		/// </summary>
		/// <param name="currentSelectionSet"></param>
		/// <returns></returns>
		public static ExplorerSelectionSet RemoveVirtualComponentFromComponentSelectionSet( ExplorerSelectionSet currentSelectionSet )
		{
			// Returns null, not an empty set, when the input is null or empty.
			if ( currentSelectionSet == null || currentSelectionSet.Objects.Count == 0 )
				return null;

			ExplorerSelectionContainer result = new ExplorerSelectionContainer();
			IEnumerator ienumerator = currentSelectionSet.Objects.GetEnumerator();
			ienumerator.Reset();

			while( ienumerator.MoveNext() )
			{
				// Only add components.
				ProductComponent curComp = ienumerator.Current as ProductComponent;
				// Keeps only components that have a definition file version; everything else is
				// dropped.
				if ( null != curComp && curComp.DefinitionFileVersion!=null )
				{
					result.Add( curComp, true );
				}
			}

			return result;
		}
		#endregion

	}
}
