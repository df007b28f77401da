using System;
using Connectivity.Explorer.Framework;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.Component
{
	#region AssociatedFileObjectType	
	internal class AssociatedFileObjectType : FileObjectType
	{
		// The hex digits are a preformaed GUID that was generated to guarantee uniqueness
		// For more information, see the CreateGuidForAssociationType() function of the development branch VltExp.js
		public const string PROP_ASSOCIATION_TYPE_KEY = "AssociationType!16C9137B-C309-48e6-8A65-9B0D60628232!image";
		public const long PROP_ASSOCIATION_TYPE_ID	= -899;
	}
	#endregion
	#region AssociatedFilePropertyProvider
	internal class AssociatedFilePropertyProvider : FileObjectTypePropertyProvider
	{
		public AssociatedFilePropertyProvider( string name ) : 
			base (name)
		{
		}

		/// <summary>
		/// Stores grid layout for this provider as AssociatedFilesGridState, so the association
		/// column and its images are set up.
		/// </summary>
		public override Type GetPersistentGridStateType ( string context )
		{
			return typeof (AssociatedFilesGridState);
		}


		public override PropertyDefinitions InitPropertyList()
		{
			//  call the base method to get the basic property list
			base.InitPropertyList ();

			// add the extra properties for this PropertyDefinitions


			PropertyDefinition hotCold = new PropertyDefinition(
				AssociatedFileObjectType.PROP_ASSOCIATION_TYPE_ID,
				AssociatedFileObjectType.PROP_ASSOCIATION_TYPE_KEY, 
				CompUtilities.ResourceUtil.GetString("AssociationTypeFieldName"),
				"string");

			hotCold.Source = PropertyDefinition.PropertyDefinitionSource.System;

			m_propertyList.Add(hotCold);

			return m_propertyList;
		}



		public override PropertyDefinitions LoadDefinitions()
		{
			return base.LoadDefinitions ();
		}


		/// <summary>
		/// Fills in the association type after the base class has built a result hashtable for each
		/// node. This assumes every node is a File with an entry in results, and that Component has
		/// been set. Otherwise file, hash or m_component is null and this throws.
		/// </summary>
		public override void GetExplorerObjectProperties(System.Collections.IEnumerable explorerObjects, System.Collections.IEnumerable properties, System.Collections.Hashtable results)		  
		{
			// leave all the dirty work to the base class
			base.GetExplorerObjectProperties(explorerObjects, properties, results);
					
			// at this point we should have the valid file objects in the hash table, ready to add states to it


			// determine object type 
			foreach (IExplorerObject node in explorerObjects)
			{
				// get the results hash for this node
				System.Collections.Hashtable hash = results[node] as System.Collections.Hashtable;


				// now add information about the state of the vault releated file
				foreach (PropertyDefinition pd in properties)
				{
					if( pd.Key != null && pd.Key == AssociatedFileObjectType.PROP_ASSOCIATION_TYPE_KEY)
					{
						Connectivity.Services.Document.File file = node as Connectivity.Services.Document.File;

						// A file that shares the component's primary file master is shown as a
						// link, and any other file as an attachment.
						if (file.MasterId == m_component.PrimaryFileVersion.MasterId)
						{
							hash[pd.Key] = CompUtilities.ResourceUtil.GetString("associatedFilesGridTypeLink");
						}
						else
						{
							hash[pd.Key] = CompUtilities.ResourceUtil.GetString("associatedFilesGridTypeAttachment");
						}			
					}
				}				
			}
		}

		private ProductComponent m_component;
		public ProductComponent Component
		{
			get 
			{
				return m_component;
			}
			set
			{
				m_component = value;		
			}
		}
	}
	#endregion
	#region AssociatedFilesGridState
	public class AssociatedFilesGridState : FolderViewGridState
	{
               
		/// <summary>
		/// The link and attachment strings are read before ResetMetaData, because that method uses
		/// them as image keys.
		/// </summary>
		public AssociatedFilesGridState() : base()
		{
			m_linkString = CompUtilities.ResourceUtil.GetString("associatedFilesGridTypeLink");
			m_attachmentString = CompUtilities.ResourceUtil.GetString("associatedFilesGridTypeAttachment");

			GridState.ColumnMetaData colMetaData = new GridState.ColumnMetaData();
			colMetaData.FixedWidth = 20;
			colMetaData.CanBeGrouped = false;
			colMetaData.CanBeFiltered = false;   
			// The association column is narrow, fixed-width and image-only, and cannot be grouped
			// or filtered.
			colMetaData.ExplorerImageList = new ExplorerImageList();
		
			ColumnSetupInfo.Add(
				Connectivity.Explorer.Component.AssociatedFileObjectType.PROP_ASSOCIATION_TYPE_KEY, 
				colMetaData);

			
			this.ResetMetaData();
		}

		/// <summary>
		/// Default column order. The third key must match PROP_ASSOCIATION_TYPE_KEY, or the
		/// association column is not shown.
		/// </summary>
		public override void Reset()
		{
			base.Reset ();

			Columns.Clear ();
			Columns.Add ("VaultStatus!569272ec-20e3-4fb1-8c29-a980eae7966a!string");
			Columns.Add ("FileType!e28f7c85-91c3-4646-8f3f-08872ac58004!string");
			Columns.Add ("AssociationType!16C9137B-C309-48e6-8A65-9B0D60628232!image");
			Columns.Add ("0!84f067ca-dcfb-4864-b2bd-7a5671bf553a!nvarchar");
			Columns.Add ("0!6da2a644-4bdd-411b-aeb5-972e2ca1504c!int");
			Columns.Add ("0!4f7c80a7-9a91-4be9-bddb-23bb47183ad0!nvarchar");
			Columns.Add ("1!84f067ca-dcfb-4864-b2bd-7a5671bf553a!datetime");
			Columns.Add ("1!6da2a644-4bdd-411b-aeb5-972e2ca1504c!nvarchar");

			this.ResetMetaData();
			this.SetDefaultColumnProperties();
		}

		public override void ResetMetaData()
		{
			base.ResetMetaData ();

			// make sure the image bytes get created for the group type column
			GridState.ColumnMetaData grpTypemeta = this.ColumnSetupInfo[Connectivity.Explorer.Component.AssociatedFileObjectType.PROP_ASSOCIATION_TYPE_KEY] as GridState.ColumnMetaData;

			// Nothing to do when the association column has no metadata entry.
			if (null == grpTypemeta)
			{
				return;
			}

			// Clears the list before adding, so repeated resets don't duplicate images. The keys
			// equal the cell text written by the provider, which maps each cell to its icon.
			grpTypemeta.ExplorerImageList.Clear();
			ExplorerImageList il = grpTypemeta.ExplorerImageList;			

			il.AddImage(FrameworkImages.GetImage(FrameworkImages.ImageIds16.PartOfReference),  m_linkString);
			il.AddImage(FrameworkImages.GetImage(FrameworkImages.ImageIds16.Attachment),  m_attachmentString);
		}

		private string m_linkString;
		private string m_attachmentString;
	}
	#endregion
}
