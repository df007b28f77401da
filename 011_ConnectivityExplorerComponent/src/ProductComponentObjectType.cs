/*
 * Describes ProductComponent objects to the explorer by supplying their view, commands, icons, URI
 * handling and search. A component's URI is "componentpath:" followed by its folder's full name,
 * "/" and the component UID. ResolveObject reverses this by loading the folder's files, collecting
 * their file-version ids and matching the UID among the components tied to those versions. Search
 * turns client conditions into component-service conditions and scopes them from the chosen
 * locations. It then searches either everywhere or only the latest file versions of the scoped
 * folders, expanding hits with their children through AddWithChildren.
 */
namespace Connectivity.Explorer.Component
{
    using Connectivity.Application.VaultBase;
    using Connectivity.Explorer.Document;
    using Connectivity.Explorer.Framework;
    using Connectivity.Services.Document;
    using System;
    using System.Collections;

    public class ProductComponentObjectType : IExplorerObjectType, IObjectResolver, ISearchProvider
    {
        /// <summary>
        /// Keeps the trailing colon: URISchemes strips it for registration, while GetObjectURI and
        /// ResolveObject use it as a prefix.
        /// </summary>
        private readonly string URIscheme = "componentpath:";
        private ViewProvider m_viewProvider;
        private string m_name;

        public ProductComponentObjectType()
        {
            this.m_name = CompUtilities.ResourceUtil.GetString("componentObjectTypeName");
        }

        public string[] URISchemes
        {
            get
            {
                // For example "componentpath:" is reported as "componentpath".
                return new string[] { this.URIscheme.TrimEnd(new char[] { ':' }) };
            }
        }

        public override ISearchProvider SearchProvider
        {
            get
            {
                return this;
            }
        }

        public override ITreenodeProvider TreenodeProvider
        {
            get
            {
                return null;
            }
        }

        public override IViewProvider ViewProvider
        {
            get
            {
                // Built on first access and cached in m_viewProvider, so every later call returns
                // the same provider.
                if (this.m_viewProvider == null)
                {
                    IExplorerControl explorerControl = new ProductComponentViewControl();
                    this.m_viewProvider = new ViewProvider(explorerControl, false);
                }
                return this.m_viewProvider;
            }
        }

        public override CommandMenu CommandMenu
        {
            get
            {
                return ComponentMenu.Instance.ProductComponentCommandMenu;
            }
        }

        public override ICommandProvider CommandProvider
        {
            get
            {
                return ComponentMenu.Instance;
            }
        }

        public override IObjectResolver ObjectResolver
        {
            get
            {
                return this;
            }
        }

        public override int DefaultIconIndex
        {
            get
            {
                return VaultImages.GetImageIndex(VaultImages.ImageIds16.Dotnet);
            }
        }

        public string Name
        {
            get
            {
                return this.m_name;
            }
        }

        public override System.Type Type
        {
            get
            {
                return typeof(ProductComponent);
            }
        }

        public override string Typename
        {
            get
            {
                return this.Type.FullName;
            }
        }

        /// <summary>
        /// Same resource string as Name, but read again on each access instead of cached.
        /// </summary>
        public string SearchTypeName
        {
            get
            {
                string typeName = CompUtilities.ResourceUtil.GetString("componentObjectTypeName");
                return typeName;
            }
        }

        /// <summary>
        /// Recursively puts a component and everything below it into comps, keyed by Id. An Id
        /// already present is not replaced, but its children are still walked. A Substitute takes
        /// its children from its ComponentDefinition; when that is null, it adds only itself.
        /// </summary>
        private static void AddWithChildren(Hashtable comps, ProductComponent productComponent)
        {
            if (!comps.Contains(productComponent.Id))
            {
                comps.Add(productComponent.Id, productComponent);
            }
            if (productComponent.Type == Connectivity.Services.Component.Component.ComponentType.Substitute)
            {
                ProductComponent componentDefinition = productComponent.ComponentDefinition;
                if (componentDefinition != null)
                {
                    foreach (ProductComponent child in componentDefinition.Children)
                    {
                        AddWithChildren(comps, child);
                    }
                }
            }
            else
            {
                foreach (ProductComponent child in productComponent.Children)
                {
                    AddWithChildren(comps, child);
                }
            }
        }

        /// <summary>
        /// Subdirectory-always search is reported as unsupported; SUBDIR_OPTIONAL and every other
        /// capability fall through to true.
        /// </summary>
        public bool HasCapability(ESearchCapabilities capability)
        {
            switch (capability)
            {
                case ESearchCapabilities.ESEARCH_SEARCH_SUBDIR_ALWAYS:
                    return false;

                case ESearchCapabilities.ESEARCH_SEARCH_SUBDIR_OPTIONAL:
                    break;
            }
            return true;
        }

        public string GetObjectURI(IExplorerObject current, IExplorerObject container)
        {
            Folder folder = container as Folder;
            ProductComponent component = current as ProductComponent;
            // Throws ApplicationException when the container is not a Folder or the object is not
            // a ProductComponent.
            if ((folder == null) || (component == null))
            {
                throw new ApplicationException(CompUtilities.ResourceUtil.GetString("invalidObjectType"));
            }
            // For example, a folder named "$/Designs" and UID "abc" give
            // "componentpath:$/Designs/abc". string.Concat calls ToString on each element,
            // including the '/' char.
            object[] args = new object[] { this.URIscheme, folder.FullName, '/', component.UID };
            return string.Concat(args);
        }

        /// <summary>
        /// Returns null for a URI without the scheme, an empty folder, files without versions or no
        /// UID match. The bare catch also turns any exception into null.
        /// </summary>
        public IExplorerObject ResolveObject(string uri)
        {
            try
            {
                if (uri.StartsWith(this.URIscheme))
                {
                    string path = uri.Substring(this.URIscheme.Length);
                    // Splits at the last '/' so that slashes inside the folder path stay in the
                    // path. If the text has no '/', index is -1 and Substring(0, -1) throws; the
                    // catch then makes the result null.
                    int index = path.LastIndexOf('/');
                    string uID = path.Substring(index + 1);
                    path = path.Substring(0, index);
                    Folder folderByPath = Connectivity.Explorer.Document.Folders.GetFolderByPath(path);
                    ArrayList files = folderByPath.GetFiles(HiddenFilesVisibility.Setting);
                    if ((files == null) || (files.Count == 0))
                    {
                        return null;
                    }
                    ArrayList versionIds = new ArrayList();
                    // Files without a FileVersion are skipped, and each version id is kept once.
                    foreach (File file in files)
                    {
                        if ((file.FileVersion != null) && !versionIds.Contains(file.FileVersion.Id))
                        {
                            versionIds.Add(file.FileVersion.Id);
                        }
                    }
                    if (versionIds.Count == 0)
                    {
                        return null;
                    }
                    // ToArray(typeof(long)) needs every collected Id to be a boxed long.
                    long[] fileVersionIds = (long[]) versionIds.ToArray(typeof(long));
                    ArrayList componentListByFileVersionIds = Components.GetComponentListByFileVersionIds(fileVersionIds);
                    if ((componentListByFileVersionIds != null) && (componentListByFileVersionIds.Count != 0))
                    {
                        foreach (ProductComponent component in componentListByFileVersionIds)
                        {
                            // The first component whose UID matches, by ordinal case-sensitive
                            // comparison, is returned.
                            if (component.UID.Equals(uID))
                            {
                                return component;
                            }
                        }
                    }
                }
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// The metadata is the component's Type enum name, or an empty string for anything that is
        /// not a ProductComponent; ResolveObjectImage reads it back.
        /// </summary>
        public string GetObjectImageMetaData(IExplorerObject current, IExplorerObject container)
        {
            string metaData = string.Empty;
            ProductComponent component = current as ProductComponent;
            if (component != null)
            {
                metaData = component.Type.ToString();
            }
            return metaData;
        }

        /// <summary>
        /// Null metadata gives -1 and the name of Substitute gives the substitute icon. Any other
        /// text, including an empty string, gives the Dotnet icon.
        /// </summary>
        public int ResolveObjectImage(string uri, string metaData, ImageType typeEnum)
        {
            if (metaData == null)
            {
                return -1;
            }
            if (string.Compare(metaData, Connectivity.Services.Component.Component.ComponentType.Substitute.ToString()) == 0)
            {
                return FrameworkImages.GetImageIndex(FrameworkImages.ImageIds16.Substitute);
            }
            return VaultImages.GetImageIndex(VaultImages.ImageIds16.Dotnet);
        }

        public ArrayList Search(SearchData srchData)
        {
            SearchParameters searchParameters = srchData.m_searchParameters;
            ArrayList serverConditions = searchParameters.GetServerConditions();
            // One service condition per server condition, in the same order.
            Connectivity.Services.Component.Component.SearchCondition[] searchConditions = new Connectivity.Services.Component.Component.SearchCondition[serverConditions.Count];
            for (int i = 0; i < serverConditions.Count; i++)
            {
                SearchCondition condition = serverConditions[i] as SearchCondition;
                searchConditions[i] = new Connectivity.Services.Component.Component.SearchCondition();
                // Set and property ids are fixed at "0"; a known property is identified by
                // PropertyDefinitionID instead.
                searchConditions[i].PropertySetID = "0";
                searchConditions[i].PropertyID = "0";
                searchConditions[i].PropertySetID = "0";
                // The operator is passed as the numeric value of condition.Type.
                searchConditions[i].SearchOperator = (long) condition.Type;
                Explorer.Framework.PropertyDefinition propDef = null;
                if (condition.PropertyKey != null)
                {
                    // The key is looked up among the property definitions cached for
                    // ProductComponent.
                    Explorer.Framework.PropertyProvider providerCache = ExplorerApp.PropertyManager.GetProviderCache(this.Type);
                    if (providerCache != null)
                    {
                        propDef = providerCache.Definitions[condition.PropertyKey];
                    }
                }
                // When the key does not resolve: a non-empty key from a MultiPropertyProvider ends
                // the whole search with an empty list. Otherwise the condition matches across
                // content or all properties, with value type "any" and definition id 0.
                if (propDef == null)
                {
                    if (((condition.PropertyKey != null) && (condition.PropertyKey != string.Empty)) && (srchData.m_searchParameters.PropertyProvider is MultiPropertyProvider))
                    {
                        return new ArrayList();
                    }
                    if (searchParameters.SearchFullContent)
                    {
                        searchConditions[i].PropSearchType = Connectivity.Services.Component.Component.SearchCondition.PropertySearchType.Content;
                    }
                    else
                    {
                        searchConditions[i].PropSearchType = Connectivity.Services.Component.Component.SearchCondition.PropertySearchType.All;
                    }
                    searchConditions[i].ValueType = "any";
                    searchConditions[i].PropertyDefinitionID = 0L;
                }
                else
                {
                    searchConditions[i].PropertyDefinitionID = propDef.Id;
                    searchConditions[i].ValueType = propDef.DataType;
                }
                // A null value leaves SearchText at the service object's default.
                if (condition.Value != null)
                {
                    searchConditions[i].SearchText = condition.Value;
                }
            }
            // hasScope records that at least one location gave something to search. It stays true
            // with an empty id list only after the whole-vault case below.
            bool hasScope = false;
            ArrayList fileVersionIdList = new ArrayList();
            for (int j = 0; j < searchParameters.Locations.Count; j++)
            {
                Folder explorerObject;
                LocationContext context = searchParameters.Locations[j] as LocationContext;
                if (context != null)
                {
                    explorerObject = context.GetExplorerObject(true) as Folder;
                    // A Vault location, or the vault root searched with subfolders, means the
                    // whole vault. Collected ids are cleared and the loop stops, so the search
                    // runs without a file restriction.
                    if (((context.GetExplorerObject(true) is Vault) || ((explorerObject != null) && explorerObject.IsVaultRoot && searchParameters.SearchSubfolders)))
                    {
                        hasScope = true;
                        fileVersionIdList.Clear();
                        break;
                    }
                    if (explorerObject != null)
                    {
                        ArrayList folders = new ArrayList();
                        folders.Add(explorerObject);
                        if (searchParameters.SearchSubfolders)
                        {
                            // The true flag asks for the folders beneath as well, so they all join
                            // the scope.
                            folders.AddRange(Connectivity.Explorer.Document.Folders.GetFolders(explorerObject, true));
                        }
                        ArrayList[] all = Connectivity.Explorer.Document.Folders.GetLatestFileVersions((Folder[]) folders.ToArray(typeof(Folder)), HiddenFilesVisibility.Setting);
                        if ((all != null) && (all.Length > 0))
                        {
                            foreach (ArrayList versions in all)
                            {
                                foreach (FileVersion version in versions)
                                {
                                    // Ids from all locations go into one list, so overlapping
                                    // locations can add the same id twice.
                                    fileVersionIdList.Add(version.VersionId);
                                }
                            }
                        }
                        // A folder whose latest versions add nothing does not create scope. If no
                        // location gives ids, Search returns an empty list.
                        if (fileVersionIdList.Count > 0)
                        {
                            hasScope = true;
                        }
                    }
                }
            }
            if (!hasScope)
            {
                return new ArrayList();
            }
            ArrayList result = null;
            // Reached with no ids only after the whole-vault break, so the search runs across
            // every component.
            if (fileVersionIdList.Count == 0)
            {
                return Components.FindComponentsBySearchConditions(searchConditions, searchParameters.LatestOnly);
            }
            long[] resultIds = null;
            // The restricted search uses the EBOM view; resultIds lists the matching component ids
            // in result order.
            ArrayList foundComponents = Components.FindComponentsAndBOMBySearchConditionsAndFileIds(searchConditions, searchParameters.LatestOnly, (long[]) fileVersionIdList.ToArray(typeof(long)), Connectivity.Proxies.Component.ComponentServiceProxy.CompBOMViewOptions.EBOMView, out resultIds);
            // When resultIds is null, result stays null and the method returns null rather than an
            // empty list.
            if (resultIds != null)
            {
                // Hits and all their descendants are indexed by Id, so an id in resultIds is found
                // even when it sits nested as a child. Ids with no entry are dropped, and result
                // follows resultIds order.
                Hashtable comps = new Hashtable();
                foreach (ProductComponent component in foundComponents)
                {
                    AddWithChildren(comps, component);
                }
                result = new ArrayList();
                foreach (long id in resultIds)
                {
                    if (comps.Contains(id))
                    {
                        result.Add(comps[id]);
                    }
                }
            }
            return result;
        }
    }
}
