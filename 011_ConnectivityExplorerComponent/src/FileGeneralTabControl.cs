/*
 * Shows the selected file's latest version as a tab page, with a read-only grid of property names
 * and values and a thumbnail preview. Activate reads the current file from FolderViewData, picks
 * the latest version, then fills the grid and the picture box through Populate. Property
 * definitions and the thumbnail are fetched lazily and cached in fields, and Deactivate clears
 * these caches so the next Activate fetches them again. The host should assign FolderViewData
 * before Activate; otherwise the getter creates a new instance of its own.
 */
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Connectivity.Explorer.Document;
using ResourceUtil = Connectivity.Explorer.Document.Utilities.ResourceUtil;
using Connectivity.Explorer.Framework;
using Connectivity.Services.Document;
using FileProperty = Connectivity.Services.Document.File.Property;

namespace Connectivity.Explorer.Component
{
   public class FileGeneralTabControl : Connectivity.Explorer.Document.TabPageControl, IExplorerControl, IFileTabControl
   {
      #region helper class
      /// <summary>
      /// Row object bound to the grid; its public Name and Value properties are the field names
      /// that SetupGridControlColumns looks up.
      /// </summary>
      internal class PropertyItem
      {
         #region data member
         private string m_name;
         private string m_value;
         #endregion

         #region property
         public string Name
         {
            get
            {
               return m_name;
            }
         }

         public string Value
         {
            get
            {
               return m_value;
            }
         }
         #endregion

         #region constructor
         /// <summary>
         /// Both fields start as empty strings rather than null.
         /// </summary>
         public PropertyItem()
         {
            m_name = string.Empty;
            m_value = string.Empty;
         }

         public PropertyItem( string name, string value )
         {
            m_name = name;
            m_value = value;
         }
         #endregion
      }
      #endregion

      #region data memeber
      /// <summary>
      /// Null means there is nothing to show, and Populate then returns without touching the grid
      /// or the preview.
      /// </summary>
      private FileVersion m_latestFileVersion = null;
      /// <summary>
      /// Cache for the Thumbnail property; a null value makes the next read query the service
      /// again.
      /// </summary>
      private Image m_thumbnail = null;
      /// <summary>
      /// Maps each definition Id to its Definition; built on first use by
      /// AllPropertyDefinitionsHash.
      /// </summary>
      private Hashtable m_allPropertyDefinitionsHash = null;
      private FolderViewData m_folderViewData = null;
      private bool m_fileCloaked = false;
      #endregion

      #region designer members
      private IContainer components = null;
      private PictureBox m_pictureBox;
      private System.Windows.Forms.Label m_previewLabel;
      private System.Windows.Forms.Label m_propertiesLabel;
      private DevExpress.XtraGrid.GridControl m_propertiesGridControl;
      private DevExpress.XtraGrid.Views.Grid.GridView m_propertiesGridView;
      #endregion

      #region constructor
      public FileGeneralTabControl()
      {
         InitializeComponent();
      }     
      #endregion

       #region IExplorerControl Members

       public Control Control
       {
           get
           {
               return this;
           }
       }

       /// <summary>
       /// The argument is ignored; the file comes from FolderViewData.CurrentSelectedFile.
       /// </summary>
       public void Activate(IExplorerObject activatedObject)
       {
           PopulateWithCurrentSelectedFile();
       }

       /// <summary>
       /// Only the cached data is reset; the grid rows and picture box keep what they last showed.
       /// </summary>
       public void Deactivate()
       {
           // clean up
          m_latestFileVersion = null;
          m_allPropertyDefinitionsHash = null;
          m_thumbnail = null;
          m_fileCloaked = false;
          m_folderViewData = null;
       }

       /// <summary>
       /// This tab offers no selection set, selection provider, customizer or commands, so these
       /// members return null and SetSelection does nothing.
       /// </summary>
       public ExplorerSelectionSet SelectionSet
       {
           get
           {
               return null;
           }
       }

       public ISelectionProvider SelectionProvider
       {
           get
           {
               return null;
           }
       }

       public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
       {
       }

       public ICustomizer Customizer
       {
           get
           {
               return null;
           }
       }

       public CommandProviderSet CommandProviders
       {
           get
           {
               return null;
           }
       }

       #endregion
       
       #region method
       public override string Label
       {
          get { return CompUtilities.ResourceUtil.GetString( "IDS_FILEPREVIEWTAB_GENERAL" ); }
       }

       public override string HelpContext
       {
          get { return "General"; }
       }

       private void PopulateWithCurrentSelectedFile()
       {
          // With no selected file, the previous version and display are left as they were.
          if( this.FolderViewData.CurrentSelectedFile != null )
          {
              SortedList list = FolderViewData.GetFileVersions(FolderViewData.CurrentSelectedFile);
              m_latestFileVersion = FileVersion.GetLatestVersionFromList(list);

              Populate();
          }
      }

       private void Populate()
       {
          if( m_latestFileVersion == null )
             return;

          // The cloaked flag is taken from the file of the latest version before the grid and the
          // preview are filled.
          m_fileCloaked = m_latestFileVersion.File.Cloaked;
               
          // populate property grid control
          FillPropertiesGrid();

          // populate preview image
          FillPreviewImage();
       }

       /// <summary>
       /// Asks for every known definition's value on the latest version in one call, then maps each
       /// returned item back to its definition by PropertyDefinitionId. For example, version 42 and
       /// definitions {1, 2} become GetProperties([42], [1, 2]).
       /// </summary>
       private void FillPropertiesGrid()
       {
          ArrayList propDefIds = new ArrayList();
          foreach( FileProperty.Definition def in this.AllPropertyDefinitionsHash.Values )
          {
             propDefIds.Add( def.Id );
          }
               
          long[] versionIds = new long[] { m_latestFileVersion.Id };
          ArrayList properties = Connectivity.Explorer.Document.Files.GetProperties( versionIds, (long[])propDefIds.ToArray( typeof( long ) ) );

          ArrayList displayInfoCollection = new ArrayList();
          
          foreach( FileProperty.Item propertiy in properties )
          {
             FileProperty.Definition def = AllPropertyDefinitionsHash[ propertiy.PropertyDefinitionId ] as FileProperty.Definition;

             // Items whose definition Id is not in the hash are dropped, so every row carries a
             // DisplayName.
             if( ( propertiy != null ) && ( def != null ) )
             {
                PropertyItem item = new PropertyItem( def.DisplayName, propertiy.Value.ToString() );
                displayInfoCollection.Add( item );
             }             
          }
          
          // Binding replaces any earlier rows; captions are applied afterwards because the Name
          // and Value columns are looked up by field name.
          this.m_propertiesGridControl.DataSource = displayInfoCollection;
          SetupGridControlColumns();      

       }

       /// <summary>
       /// If either column is missing, no caption, order or option is changed.
       /// </summary>
       private void SetupGridControlColumns()
       {
          // to make it look more pretty, set the captions of the columns we want to display
          // as well as their order.
          if( m_propertiesGridView.Columns[ "Name" ] != null
             && m_propertiesGridView.Columns[ "Value" ] != null )
          {
             m_propertiesGridView.Columns[ "Name" ].Caption = ResourceUtil.GetString( "IDS_GENERALTEB_PROPERTY_NAME" );
             m_propertiesGridView.Columns[ "Value" ].Caption = ResourceUtil.GetString( "IDS_GENERALTEB_PROPERTY_VALUE" );
             m_propertiesGridView.Columns[ "Name" ].VisibleIndex = 0;
             m_propertiesGridView.Columns[ "Value" ].VisibleIndex = 1;

             foreach( DevExpress.XtraGrid.Columns.GridColumn column in m_propertiesGridView.Columns )
             {
                // All of the columns are read only, so allowing edit just confuses the user
                column.OptionsColumn.AllowEdit = false;
                // Cells stay focusable, resizable and sortable so values can be selected and
                // compared, but they cannot be edited.
                column.OptionsColumn.AllowFocus = true;
                column.OptionsColumn.AllowSize = true;
                column.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.True;
                column.OptionsColumn.ReadOnly = true;
             }
          }
       }

       private void FillPreviewImage(){

          if( m_latestFileVersion != null )
          {
             m_pictureBox.Image = this.Thumbnail;
          }           

       } 

       /// <summary>
       /// Finds the first definition whose DisplayName is exactly "Thumbnail", fetches only that
       /// property for the latest version and converts its bytes with ClipBoardFormatToImage. The
       /// image is cached, but if no such definition exists or the list comes back empty, the field
       /// stays null and the lookup runs again on the next read.
       /// </summary>
       private Image Thumbnail
       {
          get
          {
             if( m_thumbnail == null && m_latestFileVersion != null )
             {
                foreach( FileProperty.Definition def in this.AllPropertyDefinitionsHash.Values )
                {
                   if( def.DisplayName == "Thumbnail" )
                   {
                      long[] versionIds = new long[] { m_latestFileVersion.Id };
                      long[] definitionIds = new long[] { def.Id };
                      ArrayList list = Connectivity.Explorer.Document.Files.GetProperties( versionIds, definitionIds );

                      // A null or empty result leaves no image to show.
                      if( ( list != null ) && ( list.Count != 0 ) )
                      {
                         FileProperty.Item property = list[ 0 ] as FileProperty.Item;
                         m_thumbnail = ImageThumbnailUtil.ClipBoardFormatToImage( property.Value as byte[] );
                      }
                      else
                      {
                         m_thumbnail = null;
                      }

                      // Only one definition is used even if several share the display name.
                      break;
                   }
                }
             }

             return m_thumbnail;
          }
       }

       private Hashtable AllPropertyDefinitionsHash
       {
          get
          {
             if( m_allPropertyDefinitionsHash == null )
             {
                m_allPropertyDefinitionsHash = new Hashtable();

                // When the service repeats an Id, the first definition seen is kept and later ones
                // are ignored.
                foreach( FileProperty.Definition def in Connectivity.Explorer.Document.Files.GetAllPropertyDefinitions() )
                { 
                   // Workaround: WebService bug - it returns duplicate items
                   if( !m_allPropertyDefinitionsHash.ContainsKey( def.Id ) )
                   {
                      m_allPropertyDefinitionsHash.Add( def.Id, def );
                   }
                }
             }

             return m_allPropertyDefinitionsHash;
          }
       }

       /// <summary>
       /// Setting this does not repopulate the tab; the new data is used on the next Activate.
       /// </summary>
       public FolderViewData FolderViewData
       {
          get
          {
             if( m_folderViewData == null )
             {
                m_folderViewData = new FolderViewData();
             }
             return m_folderViewData;
          }
          set
          {
             m_folderViewData = value;
          }
       }

       /// <summary>
       /// When true when the file is cloaked
       /// </summary>
       public bool FileCloaked
       {
          // Reflects the latest version's file as of the last Populate, and reads false after
          // Deactivate.
          get
          {
             return m_fileCloaked;
          }
       }


		#endregion

       #region designer code
       protected override void Dispose( bool disposing )
       {
          // Only the designer container is disposed here; the child controls are handled by the
          // base Dispose.
          if( disposing && ( components != null ) )
          {
             components.Dispose();
          }
          base.Dispose( disposing );
       }

       /// <summary>
       /// Sizes, positions and texts come from the resource file through ApplyResources, and the
       /// BeginInit and EndInit calls wrap the whole setup of the picture box and the grid.
       /// </summary>
       private void InitializeComponent()
       {
          ComponentResourceManager resources = new ComponentResourceManager( typeof( FileGeneralTabControl ) );
          this.m_pictureBox = new PictureBox();
          this.m_previewLabel = new System.Windows.Forms.Label();
          this.m_propertiesLabel = new System.Windows.Forms.Label();
          this.m_propertiesGridControl = new DevExpress.XtraGrid.GridControl();
          this.m_propertiesGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
          ( (ISupportInitialize)( this.m_pictureBox ) ).BeginInit();
          ( (ISupportInitialize)( this.m_propertiesGridControl ) ).BeginInit();
          ( (ISupportInitialize)( this.m_propertiesGridView ) ).BeginInit();
          this.SuspendLayout();
          // 
          // m_pictureBox
          // 
          this.m_pictureBox.BorderStyle = BorderStyle.Fixed3D;
          resources.ApplyResources( this.m_pictureBox, "m_pictureBox" );
          this.m_pictureBox.Name = "m_pictureBox";
          this.m_pictureBox.TabStop = false;
          // 
          // m_previewLabel
          // 
          resources.ApplyResources( this.m_previewLabel, "m_previewLabel" );
          this.m_previewLabel.Name = "m_previewLabel";
          // 
          // m_propertiesLabel
          // 
          resources.ApplyResources( this.m_propertiesLabel, "m_propertiesLabel" );
          this.m_propertiesLabel.Name = "m_propertiesLabel";
          // 
          // m_propertiesGridControl
          // 
          resources.ApplyResources( this.m_propertiesGridControl, "m_propertiesGridControl" );
          this.m_propertiesGridControl.EmbeddedNavigator.Name = "";
          this.m_propertiesGridControl.MainView = this.m_propertiesGridView;
          this.m_propertiesGridControl.Name = "m_propertiesGridControl";
          this.m_propertiesGridControl.ViewCollection.AddRange( new DevExpress.XtraGrid.Views.Base.BaseView[] {
             this.m_propertiesGridView } );
          // 
          // m_propertiesGridView
          // 
          this.m_propertiesGridView.GridControl = this.m_propertiesGridControl;
          this.m_propertiesGridView.Name = "m_propertiesGridView";
          this.m_propertiesGridView.OptionsView.ShowGroupPanel = false;
          // 
          // FileGeneralTabControl
          // 
          resources.ApplyResources( this, "$this" );
          this.AutoScaleMode = AutoScaleMode.Font;
          this.Controls.Add( this.m_propertiesGridControl );
          this.Controls.Add( this.m_propertiesLabel );
          this.Controls.Add( this.m_previewLabel );
          this.Controls.Add( this.m_pictureBox );
          this.Name = "FileGeneralTabControl";
          ( (ISupportInitialize)( this.m_pictureBox ) ).EndInit();
          ( (ISupportInitialize)( this.m_propertiesGridControl ) ).EndInit();
          ( (ISupportInitialize)( this.m_propertiesGridView ) ).EndInit();
          this.ResumeLayout( false );
       }
       #endregion

	}
}
