/*
 * Wraps a component as an explorer object and caches data loaded on first access: its primary file
 * version, associated files, thumbnail and parent list. Reference components (StandardRef) defer
 * to their first component definition for the definition file, the folder and property lookups.
 * Property values are cached by definition key. GetNeededProperties compares requested keys with
 * that cache to build the component and property ids still to fetch, and AddProperty stores items
 * once fetched. Parents come either from a custom GetParentsHandler or from a breadth-first BOM
 * walk whose post-process callback calls SetParents.
 */
using System;
using System.Collections; 
using System.Drawing;
using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;
using Connectivity.Proxies.Component;
using Connectivity.Services.Document; 
using Connectivity.Services.Component;

namespace Connectivity.Explorer.Component
{
  #region ProductComponent

	/// <summary>
	/// The constructor is internal, so instances are created only inside this assembly; every cache
	/// starts empty and fills on first use.
	/// </summary>
	public class ProductComponent : Connectivity.Services.Component.Component , IExplorerObject
  {
    #region Types
    /// <summary>
    /// Pairs a file version with a numeric association type; both are fixed at construction and
    /// exposed read-only.
    /// </summary>
    public class FileAssociation
    {
      private FileVersion m_fileVersion;
      private long m_associationType;
      
      public FileAssociation(FileVersion fileVersion, long associationType)
      {
        m_fileVersion = fileVersion;
        m_associationType = associationType;
      }

      #region Public Properties
      public FileVersion FileVersion
      {
        get { return m_fileVersion; }
      }

      public long AssocicationType
      {
        get { return m_associationType; }
      }
      #endregion
    }
    #endregion

    #region Delegates
    public delegate void GetParentsDelegate (ProductComponent productComponent);
    #endregion

    #region Protected Fields 
    /// <summary>
    /// Optional override for loading parents. When set, ParentList calls it instead of the default
    /// BOM walk, and it must fill the list through SetParents or AddParent, otherwise the list
    /// stays null.
    /// </summary>
    public GetParentsDelegate GetParentsHandler = null;
    #endregion

    #region Private Fields 
    private ArrayList m_associatedFileList;
    private ArrayList m_parents = null;
    /// <summary>
    /// Keys already asked for, whether or not a value came back; GetNeededProperties skips these.
    /// It may hold duplicates, since AddProperty appends without checking.
    /// </summary>
    private ArrayList m_propertyKeysRequested = new ArrayList();
    /// <summary>
    /// Maps a property definition key to its fetched PropertyItem; a later item with the same key
    /// replaces the earlier one.
    /// </summary>
    private Hashtable m_hashPropertyKeyToPropertyItem = new Hashtable();
    private FileVersion m_fileVersion = null;
    /// <summary>
    /// Set once the thumbnail lookup has run, so a component without a thumbnail is not queried
    /// again on every access.
    /// </summary>
    private bool m_thumbnailRequested;
    private System.Drawing.Image m_thumbnail;
   
    #endregion

    #region Construction / Destruction
    internal ProductComponent (Connectivity.Services.Component.ServerState serverState, Connectivity.Services.Component.Components componentService) : base (serverState, componentService)
    {
    }

    #endregion 

    #region Public Properties

		/// <summary>
    /// Gets an collection of associated files. The collection contains items of type File
    /// Primary File exists as the first object in the collection
    /// </summary>
    public System.Collections.IEnumerable AssociatedFiles
    {
      get 
      { 
        // Built on first read and never rebuilt afterwards, so later dependency changes are not
        // picked up.
        if (m_associatedFileList == null)
        {
          FillAssociatedFiles();
        }
        return m_associatedFileList; 
      }
    }

    public int NumAssociatedFiles
    {
      get 
      { 
        if (m_associatedFileList == null)
        {
          FillAssociatedFiles();
        }
        return m_associatedFileList.Count; 
      }
    }

    /// <summary>
    /// Gets the number of Properties for the ProductComponent 
    /// </summary>
    public long NumProperties
    {
      get { return m_hashPropertyKeyToPropertyItem.Count; }
    }

    /// <summary>
    /// Gets an enumerable collection containing PropertyItems 
    /// </summary>
    public System.Collections.IEnumerable Properties
    {
      get { return m_hashPropertyKeyToPropertyItem.Values; }
    }

    /// <summary>
    /// Gets the ProductComponent Definition object
    /// </summary>
    public ProductComponent ComponentDefinition
    {
      get 
      { 
        // A non-reference component is its own definition; a reference returns the first entry of
        // ComponentDefinitions, or null when it has none.
        if (this.Type != ComponentType.StandardRef)
        {
          return this;
        }

        foreach(ProductComponent definition in this.ComponentDefinitions)
        {
          return definition; 
        }
        return null;
      }
    }

    /// <summary>
    /// Gets the FileVersion of this PRoductComponents Definition or File
    /// </summary>
    public FileVersion PrimaryFileVersion
    {
      get
      {
        // Looked up once by FileVersionId and cached; the setter can preload or replace the cached
        // value and so bypass the lookup.
        if (m_fileVersion == null)
        {
          File file = Connectivity.Explorer.Document.Files.GetFileByVersionId(this.FileVersionId);
          m_fileVersion = file.FileVersion;
        }
        return m_fileVersion; 
      }
      set
      {
        m_fileVersion = value; 
      }
    }

    /// <summary>
    /// Gets this ProductComponents Definition FileVersion
    /// </summary>
    public FileVersion DefinitionFileVersion
    {
      get 
      { 
        // Branches like ComponentDefinition: a reference with no definitions yields null.
        if (this.Type != ComponentType.StandardRef)
        {
          return this.PrimaryFileVersion;
        }

        foreach( ProductComponent definition in this.ComponentDefinitions)
        {
          return definition.PrimaryFileVersion;
        }
        return null; 
      }
    }

    /// <summary>
    /// Gets the full vault path for the primary component definition file 
    /// </summary>
    public string DefinitionFullPath
    {
      get
			{
				Folder folder = Folder;
				// For example, a folder whose FullName is "A/B" and a definition file named "c"
				// give "A/B/c"; without a folder or definition the result is an empty string.
				if (folder != null && DefinitionFileVersion != null)
				{ 
					return folder.FullName + '/' + DefinitionFileVersion.File.Name;
				}
				return string.Empty;
			}
    }

		/// <summary>
		/// Gets this ProductComponents Definition Folder. 
		/// If no definition file exists, this will return primary file's parent folder or null
		/// </summary>
		public Folder Folder
    {
      get 
      { 
				// Takes the first parent folder of the definition file; only a reference with no
				// definition falls back to its own primary file.
				FileVersion definitionFileVersion = DefinitionFileVersion;
				if (definitionFileVersion != null) 
				{ 
					return definitionFileVersion.File.ParentFolders[0];
				}
				FileVersion primaryFileVersion = PrimaryFileVersion;
				if (primaryFileVersion != null)
				{
					return primaryFileVersion.File.ParentFolders[0];
				}
				return null;
      }
    }
    public Image Thumbnail
    {
      get 
      { 
        // The requested flag is set even when the definition is missing or no item returns, so the
        // lookup runs at most once per instance.
        if (! m_thumbnailRequested && m_thumbnail == null)
        {
          PropertyDefinition propDef = CachedPropertyList.GetPropertyDefinition("17!f29f85e0-4ff9-1068-ab91-08002b27b3d9!image");
          if (propDef != null)
          {
            long [] fileVersionIds = new long [1];
            fileVersionIds[0] = FileVersionId;
            long [] PropIds = new long [1];
            PropIds[0] = propDef.Id;
            // Asks for one property of one file version; the bytes of the first returned item are
            // converted to an Image.
            ArrayList propItems = Document.Files.GetProperties(fileVersionIds, PropIds);
            if (propItems.Count > 0)
            {
              Connectivity.Services.Document.File.Property.Item propItem = propItems[0] as Connectivity.Services.Document.File.Property.Item;
              m_thumbnail = ImageThumbnailUtil.ClipBoardFormatToImage(propItem.Value as byte[]);
            }
            else
            {
              m_thumbnail = null;
            }
          }
          this.m_thumbnailRequested = true;
        }
        return m_thumbnail; 
      }
    }
    #endregion

    #region Private

    /// <summary>
    /// Pre-process callback of the BOM walk. It records each visited component by Id in the shared
    /// table, so later children with the same Id resolve to this instance.
    /// </summary>
    private void GetComponentParentsPreProcessHandler(ProductComponent prodComp, Hashtable hashIdToProductComponent)
    {
      hashIdToProductComponent[prodComp.Id] = prodComp;
    }

    /// <summary>
    /// Post-process callback. It stores the gathered list on the visited component, and also on
    /// this one when the Ids match, because the visited entry can be another instance with the same
    /// Id.
    /// </summary>
    private void GetComponentParentsPostProcessHandler(ProductComponent prodComp, ArrayList parentList, Hashtable hashIdToProductComponent)
    {
      prodComp.SetParents(parentList);
      if (prodComp.Id == this.Id)
        this.SetParents(parentList);
    }

    internal ArrayList ParentList
    {
      get
      {
        // The load repeats on every access while m_parents is still null, for instance when the
        // walk never reaches an entry with this component's Id.
        if (null == m_parents)
        {
          // lazy load here
          if (GetParentsHandler != null)
          {
            GetParentsHandler(this);
          }
          else
          {
            // Default path: a fresh table, shared by both callbacks for this one walk, starting
            // from this component.
            ProductComponentUtils.GetComponentParentsUtil getParentsUtil = new ProductComponentUtils.GetComponentParentsUtil();
            getParentsUtil.GetComponentParentsPreProcessHandler = new ProductComponentUtils.GetComponentParentsUtil.GetComponentParentsPreProcessDelegate(this.GetComponentParentsPreProcessHandler);
            getParentsUtil.GetComponentParentsPostProcessHandler = new ProductComponentUtils.GetComponentParentsUtil.GetComponentParentsPostProcessDelegate(this.GetComponentParentsPostProcessHandler);
            getParentsUtil.GetComponentParents(this, new Hashtable());
          }
        }
        return m_parents;
      }
    }

    /// <summary>
    /// Gets the Parent Components
    /// </summary>
    public System.Collections.IEnumerable Parents
    {
      get
      { 
        // Returns an empty list instead of null so callers can always enumerate.
        if (null == this.ParentList)
        {
          return new ArrayList();
        }
        return this.ParentList;
      }
    }

    public void AddProperty(PropertyItem propItem)
    {
      // A definition ID unknown to ProductDataModel is ignored; otherwise the item is stored under
      // the definition key and that key counts as requested.
      PropertyDefinition propDef = ProductDataModel.AllPropertyDefinitions[propItem.PropertyDefinitionID];
      if (propDef != null)
      {
        m_hashPropertyKeyToPropertyItem[propDef.Key] = propItem;
        m_propertyKeysRequested.Add(propDef.Key);
      }
    }

    public bool HasProperty(string propertyKey)
    {
      // check to see if the request mapped to a built-in property then determin the real key
      PropertyDefinition propDef = ProductDataModel.AllPropertyDefinitions[propertyKey];

      if (propDef != null && propDef.BaseProperty != null)
        propertyKey = propDef.BaseProperty.Key;

      return m_hashPropertyKeyToPropertyItem.Contains(propertyKey);
    }

    public PropertyItem FindProperty (PropertyDefinition propDef)
    {
            // Returns null when no item was stored under this definition's key.
            if (m_hashPropertyKeyToPropertyItem.Contains(propDef.Key))
            {
                return m_hashPropertyKeyToPropertyItem[propDef.Key] as PropertyItem;
            }
      return null;
    }

    /// <summary>
    /// For each definition that is not user-defined and not yet requested here, adds this Id to
    /// needComponentIds and the definition Id to needProperties, each without duplicates. For
    /// definitions already requested, it copies cached values into propertyValues when that table
    /// is given.
    /// </summary>
    public void GetNeededProperties (System.Collections.IEnumerable properties, Hashtable propertyValues, ArrayList needComponentIds, ArrayList needProperties, bool markRequested)
    {
      foreach(PropertyDefinition propDef in properties)
      {       
        if (propDef.Source == PropertyDefinition.PropertyDefinitionSource.Add)  // User Defined
        { // skip
          continue;  
        }  
        if (! m_propertyKeysRequested.Contains(propDef.Key))
        {
          if (! needComponentIds.Contains(this.Id))
            needComponentIds.Add(this.Id);

          if (! needProperties.Contains(propDef.Id))
            needProperties.Add(propDef.Id);

          // Mark this as requested 
          if (markRequested)
          {
            // With markRequested false the same ids are reported again on the next call.
            m_propertyKeysRequested.Add(propDef.Key);
          }            

          // If this is an Assembly Check for properties in a definition
          if (this.Type == ComponentType.StandardRef && this.NumComponentDefinitions > 0)
          {
            // A reference also asks its definition for the same list, so the definition's Id and
            // its missing property ids join the need lists.
            this.ComponentDefinition.GetNeededProperties(properties, propertyValues, needComponentIds, needProperties, markRequested);
          }
        }
        else if (propertyValues != null)
        {
          // If we got properties for a previous option copy propertyItem into the pass in properties hashtable using the cached key 
          if (m_hashPropertyKeyToPropertyItem.Contains(propDef.Key))
          {
            PropertyItem propItem = m_hashPropertyKeyToPropertyItem[propDef.Key] as PropertyItem;
            // Values go into propertyValues under the definition key, so a reference's own cached
            // value wins over its definition's.
            propertyValues[propDef.Key] = propItem.Value;
          }
          // If this is an Assembly Check for properties in a definition
          else if (this.Type == ComponentType.StandardRef && this.NumComponentDefinitions > 0)
          {
            // Falls back to the definition's cached item; nothing is written when the definition
            // has none either.
            PropertyItem propItem = this.ComponentDefinition.FindProperty(propDef);
            if (propItem != null)
            {
              propertyValues[propDef.Key] = propItem.Value;
            }
          }
        }
      }
    }

    /// <summary>
    /// Replaces the contents but keeps the same list instance. An empty argument leaves m_parents
    /// non-null but empty, which ends lazy loading in ParentList.
    /// </summary>
    public void SetParents(ArrayList parents)
    {
      if (m_parents == null)
      {
        m_parents = new ArrayList();
      }
      else
      {
        m_parents.Clear();
      }
      m_parents.AddRange(parents);
    }

    /// <summary>
    /// Appends without a duplicate check; the first call creates the list and so also ends lazy
    /// loading in ParentList.
    /// </summary>
    public void AddParent(ProductComponent parent)
    {
      if (m_parents == null)
      {
        m_parents = new ArrayList();
      }
      m_parents.Add(parent);
    }

    private void FillAssociatedFiles()
    {
      // The primary file goes first; with no primary file version the list stays empty.
      m_associatedFileList = new ArrayList();
      if (this.PrimaryFileVersion != null)
      {
        m_associatedFileList.Add(this.PrimaryFileVersion.File);
        ArrayList list = this.PrimaryFileVersion.GetChildDependencies(Connectivity.Services.Document.File.Attributes.AssociationStatusKnown);
        foreach(FileVersion.Dependency dep in list)
        {
          // Only manually added child dependencies whose file classification is not None count as
          // associated files.
          if (dep.IsManulAdd && dep.Child.FileClass != Connectivity.Proxies.Document.DocumentServiceProxy.FileClassification.None)
          {
            this.m_associatedFileList.Add(dep.Child.File);
          }
        }
      }
    }
    #endregion
    #region IExplorerObject Members

    /// <summary>
    /// Does nothing; cached files, parents, properties and thumbnail are all kept.
    /// </summary>
    void IExplorerObject.RefreshState()
    {
    }

    int IExplorerObject.GetImageIndex(ImageType typeEnum)
    {
      // A reference with no definitions gets the missing-component icon; every other component
      // gets the standard component icon.
      if (this.Type == ComponentType.StandardRef && this.NumComponentDefinitions == 0)
      {
        return FrameworkImages.GetImageIndex((FrameworkImages.ImageIds16.Component_Missing_16));
      }
      return Connectivity.Application.VaultBase.VaultImages.GetImageIndex((Connectivity.Application.VaultBase.VaultImages.ImageIds16.Component_16));
    }

    /// <summary>
    /// Explicit interface implementation that forwards to the component's own Name.
    /// </summary>
    string IExplorerObject.Name
    {
      get
      {
        return this.Name;
      }
    }

    #endregion
  }
  #endregion


}
