using System;
using System.Collections;
using System.Collections.Generic;

using Connectivity.Services.Component;
using CompServ = Connectivity.Proxies.Component.ComponentServiceProxy;
using Connectivity.Proxies.Utils;
using Connectivity.Services.Document;
using Connectivity.Services.Component.Server;
using CDProxies = Connectivity.Proxies.Document;


namespace Connectivity.Services.Component
{
    /// <summary>
    /// Component service calls. BOM results are turned into linked Component trees whose nodes are
    /// shared between parents.
    /// </summary>
    public sealed class Components : Base
	{
		/// <summary>
		/// Instances are created only inside this assembly through the factory, and they share its
		/// security context.
		/// </summary>
		internal Components(Factory factory, SecurityContext securityContext) : base(factory, securityContext)
		{
		}

        public Component.IFactory ComponentFactory
        {
            get
            {
                return this.Factory.ComponentFactory;
            }
        }

        public ComponentInstance.IFactory ComponentInstanceFactory
        {
            get
            {
                return this.Factory.ComponentInstanceFactory;
            }
        }

        public ComponentBOM.IFactory ComponentBOMFactory
        {
            get
            {
                return this.Factory.ComponentBOMFactory;
            }
        }

        /// <summary>
        /// Gets component structure
        /// </summary>
        /// <param name="fileVersionIds">Array of file version Ids</param>
        /// <returns>Component BOM for new server</returns>
        public ArrayList GetComponentBOMByFileVersionIds(long[] fileVersionIds)
        {
            //<get_component_bom_by_file_version_ids>
            BeginCall(this, EventArgs.Empty);
            CompServ.CompBOM compBOMProxy = Connectivity.Proxies.Component.ComponentServiceMethods.GetComponentBOMByFileIds(this.SecurityContext,
                                        fileVersionIds, CompServ.CompBOMViewOptions.kInclAllChildren);

            ArrayList rootCompList = GetRootComponentsList(compBOMProxy, false);
            //</get_component_bom_by_file_version_ids>
            return rootCompList;

        }

        /// <summary>
        /// Gets component list by given file version Ids
        /// </summary>
        /// <param name="fileVersionIds">File Version Ids</param>
        /// <returns>List of components</returns>
        public ArrayList GetComponentListByFileVersionIds(long[] fileVersionIds)
        {
            BeginCall(this, EventArgs.Empty);
            CompServ.CompBOM compBOMProxy = Connectivity.Proxies.Component.ComponentServiceMethods.GetComponentBOMByFileIds(SecurityContext,
                            fileVersionIds, CompServ.CompBOMViewOptions.kInclAllChildren);

            //Create a map of component in the bom
            ArrayList compList = new ArrayList();
            if (compBOMProxy == null || compBOMProxy.CompArray == null || compBOMProxy.CompArray.Length == 0)
            {
                return compList;
            }

            CompServ.Comp[] comps = compBOMProxy.CompArray;
            foreach (CompServ.Comp comp in comps)
            {
                Component newComp = Component.Create(comp, this);
                // Contains uses Component's Equals and scans the whole list on each call.
                if (!compList.Contains(newComp))
                {
                    compList.Add(newComp);
                }
            }

            return compList;
        }

        /// <summary>
        /// Gets component structure
        /// </summary>
        /// <param name="componentIds">Array of component Ids</param>
        /// <returns>Component BOM for new server</returns>
        public ArrayList GetComponentBOMByComponentIds(long[] componentIds, CompServ.CompBOMViewOptions options)
        {
            //<get_component_bom_by_component_ids>
            BeginCall(this, EventArgs.Empty);
            CompServ.CompBOM compBOMProxy = Connectivity.Proxies.Component.ComponentServiceMethods.GetComponentBOMByComponentIds(SecurityContext, componentIds,
                options);

            // The where-used flag is read from the option bits, so it still applies when
            // kForWhereUsed is combined with other options.
            ArrayList rootCompList = GetRootComponentsList(compBOMProxy, ((options & CompServ.CompBOMViewOptions.kForWhereUsed) == CompServ.CompBOMViewOptions.kForWhereUsed));
            return rootCompList;
            //</get_component_bom_by_component_ids>
        }

        /// <summary>
        /// Get component properties
        /// </summary>
        /// <param name="componentIds">Component Ids</param>
        /// <param name="propertyDefIds">Property Definition Ids. Use array size zero to get all property values</param>
        /// <returns>Arraylist of property items</returns>
        public ArrayList GetComponentProperties(long[] componentIds, long[] propertyDefIds)
        {
            //<get_component_properties>
            BeginCall(this, EventArgs.Empty);
            ArrayList propList = new ArrayList();
            // If either array is null the server is not called and an empty list is returned. A
            // zero-length propertyDefIds asks for all property values.
            if ((componentIds != null) && (propertyDefIds != null))
            {
                //Call server method to get component properites
                CompServ.PropInst[] propInsts = Connectivity.Proxies.Component.ComponentServiceMethods.GetComponentProperties(this.SecurityContext, componentIds,
                    propertyDefIds);

                if (propInsts == null)
                {
                    return propList;
                }

                foreach (CompServ.PropInst propInst in propInsts)
                {
                    propList.Add(new Component.Property.Item(propInst));
                }
            }

            //</get_component_properties>
            return propList;

        }
        /// <summary>
        /// Get all component property definitions
        /// </summary>
        /// <returns>List of all Component property definitions</returns>
        public ArrayList GetAllComponentPropertyDefinitions()
        {
            //<get_all_component_prop_defs>
            BeginCall(this, EventArgs.Empty);
            ArrayList propDefList = new ArrayList();

            CompServ.PropDef[] propDefs = Connectivity.Proxies.Component.ComponentServiceMethods.GetAllComponentPropertyDefinitions(this.SecurityContext);

            // This returns null, not an empty list, when the server returns nothing, so callers
            // must check for null.
            if (propDefs == null)
            {
                return null;
            }

            foreach (CompServ.PropDef propDef in propDefs)
            {
                propDefList.Add(new Component.Property.Definition(propDef));
            }

            //</get_all_component_prop_defs>
            return propDefList;


        }

        /// <summary>
        /// Gets the extraction template folder
        /// </summary>
        /// <returns>Folder container for component extraction templates</returns>
        public Connectivity.Services.Document.Folder GetExtractionTemplateFolder()
        {
            //<get_component_extraction_template_folder>
            BeginCall(this, EventArgs.Empty);
            CompServ.Folder compFolder = Connectivity.Proxies.Component.ComponentServiceMethods.GetExtractionTemplateFolder(this.SecurityContext);

            if (compFolder != null)
            {
                // The service is created only to supply FolderServices to the document Folder
                // built below.
                Service<Connectivity.Services.Document.Purge.Restriction> srv = new Service<Connectivity.Services.Document.Purge.Restriction>(this.SecurityContext);

                // The component proxy's folder type differs from the document proxy's, so the
                // fields are copied one by one. A field added to both types is not carried over
                // unless it is copied here.
                CDProxies.DocumentServiceProxy.Folder folder = new CDProxies.DocumentServiceProxy.Folder();
                folder.Id = compFolder.Id;
                folder.Name = compFolder.Name;
                folder.FullName = compFolder.FullName;
                folder.ParId = compFolder.ParId;
                folder.CreateDate = compFolder.CreateDate;
                folder.CreateUserId = compFolder.CreateUserId;
                folder.IsAct = compFolder.IsAct;
                folder.IsLib = compFolder.IsLib;
                folder.CreateUserName = compFolder.CreateUserName;
                folder.NumClds = compFolder.NumClds;
                folder.FullUncName = compFolder.FullUncName;
                folder.Cloaked = compFolder.Cloaked;
                return Connectivity.Services.Document.Folder.Create(folder, srv.FolderServices);
            }


            // Null means the server reported no extraction template folder.
            return null;

            //</get_component_extraction_template_folder>
        }

        /// <summary>
        /// Sets the extraction template folder
        /// </summary>
        /// <param name="folderId">Id of folder container extraction templates</param>
        public void SetExtractionTemplateFolder(long folderId)
        {
            //<set_component_extraction_template_folder>
            BeginCall(this, EventArgs.Empty);
            Connectivity.Proxies.Component.ComponentServiceMethods.SetExtractionTemplateFolder(this.SecurityContext, folderId);

            //</set_component_extraction_template_folder>
        }

        /// <summary>
        /// Gets all component properties
        /// </summary>
        /// <returns>All component property definitions</returns>
        public ArrayList GetAllComponentPropertyDefinitionsExtended()
        {
            //<get_all_component_prop_defs_extended>
            BeginCall(this, EventArgs.Empty);
            ArrayList propDefList = new ArrayList();

            CompServ.PropDef[] propDefs = Connectivity.Proxies.Component.ComponentServiceMethods.GetAllComponentPropertyDefinitionsExtended(this.SecurityContext);

            // As with the non-extended call, a null server result gives null and not an empty
            // list.
            if (propDefs == null)
            {
                return null;
            }

            foreach (CompServ.PropDef propDef in propDefs)
            {
                propDefList.Add(new Component.Property.Definition(propDef));
            }

            //</get_all_component_prop_defs_extended>
            return propDefList;
        }

        /// <summary>
        /// Sets or changes the display name of property
        /// </summary>
        /// <param name="propertyDefinitionId">Id of  property definition </param>
        /// <param name="displayName">The new display name</param>
        public void SetPropertyDefinitionDisplayName(long propertyDefinitionId, string displayName)
        {
            //<set_prop_def_display_name>
            BeginCall(this, EventArgs.Empty);

            Connectivity.Proxies.Component.ComponentServiceMethods.SetPropertyDefinitionDisplayName(this.SecurityContext, propertyDefinitionId, displayName);


            //</set_prop_def_display_name>


        }

        /// <summary>
        /// Find components by search criteria
        /// </summary>
        /// <param name="searchConditions">Search conditions to search</param>
        /// <param name="requestLatestOnly">True if the search result should be tipmost</param>
        /// <returns>search result</returns>
        public ArrayList FindComponentsBySearchConditions(Component.SearchCondition[] searchConditions, bool requestLatestOnly)
        {
            BeginCall(this, EventArgs.Empty);
            ArrayList searchConditionList = new ArrayList();
            // searchConditions must not be null, and an empty array sends an empty condition set.
            foreach (Component.SearchCondition searchCondition in searchConditions)
            {
                searchConditionList.Add(searchCondition.ServerState);
            }

            //call service method
            ArrayList compList = new ArrayList();
            // ToArray with a type throws InvalidCastException if any ServerState is not a
            // CompServ.SrchCond.
            CompServ.Comp[] comps = Connectivity.Proxies.Component.ComponentServiceMethods.FindComponentsBySearchConditions(this.SecurityContext,
                (CompServ.SrchCond[])searchConditionList.ToArray(typeof(CompServ.SrchCond)), requestLatestOnly);


            if (comps == null)
            {
                return compList;
            }

            foreach (CompServ.Comp comp in comps)
            {
                compList.Add(Component.Create(comp, this));
            }
            return compList;
        }

        /// <summary>
        /// Find components for given file ids
        /// Also returns the file that caused the search hit in each component
        /// </summary>
        /// <param name="searchConditions">Search conditions</param>
        /// <param name="requestLatestOnly">Find tip only?</param>
        /// <param name="fileIds">File ids</param>
        /// <param name="options">Options for BOM</param>
        /// <param name="componentSearchHits">Components search hits</param>
        /// <returns>Returns ArrayList of component BOM</returns>
        //<call_find_component_bom_files>
        public ArrayList FindComponentsAndBOMBySearchConditionsAndFileIds(Component.SearchCondition[] searchConditions, bool requestLatestOnly, long[] fileIds,
          CompServ.CompBOMViewOptions options, out long[] componentSearchHits)
        {

            //</call_find_component_bom_files>
            //<cseharp_find_comp_bom_files>
            ArrayList searchConditionList = new ArrayList();
            foreach (Component.SearchCondition searchCondition in searchConditions)
            {
                searchConditionList.Add(searchCondition.ServerState);
            }

            long[] comp_hits = null;
            ArrayList rootCompList = new ArrayList();
            CompServ.CompBOM compBOMProxy = Connectivity.Proxies.Component.ComponentServiceMethods.FindComponentsAndBOMBySearchConditionsAndFileIds(this.SecurityContext,
                        (CompServ.SrchCond[])searchConditionList.ToArray(typeof(CompServ.SrchCond)), requestLatestOnly,
                         fileIds, options, out comp_hits);

            // The search hits are passed through as the server returned them.
            componentSearchHits = comp_hits;

            rootCompList = GetRootComponentsList(compBOMProxy, false);
            //</cseharp_find_comp_bom_files>
            return rootCompList;
        }

        /// <summary>
        /// Returns urls for all associated file paths for given components
        /// </summary>
        /// <param name="components">Components</param>
        /// <param name="relation">Direction of associated component</param>
        /// <param name="recurse">Recurse</param>
        /// <param name="includeHidden">Include hidden file paths</param>
        /// <returns>Returns lists of file paths, first list corresponds to first component</returns>
        public List<FilePath>[] GetAssociatedFilePathsByComponents(ArrayList components, CompServ.ComponentAssociationRelationEnum relation,
            bool recurse, bool includeHidden)
        {
            BeginCall(this, EventArgs.Empty);

            long[] compIds = new long[components.Count];

            int index = 0;
            // Each element of components must be a Component, because the foreach casts it.
            foreach (Component comp in components)
            {
                compIds[index++] = comp.Id;
            }

            // The result has one slot per component in input order. Every slot stays null when the
            // server returns no path arrays.
            List<FilePath>[] filePathLists = new List<FilePath>[components.Count];

            CompServ.CompFilePathArray[] comp_paths = Connectivity.Proxies.Component.ComponentServiceMethods.GetAssociatedFilePathsByComponentIds(this.SecurityContext,
                compIds, relation, recurse, includeHidden);

            //<cs_get_file_path_component_assoc>

            if (comp_paths != null)
            {
                index = 0;
                // The server's arrays are taken to line up with compIds in order, one per
                // component; more arrays than components would overrun filePathLists.
                foreach (CompServ.CompFilePathArray paths in comp_paths)
                {
                    List<FilePath> singlePathList = new List<FilePath>();
                    filePathLists[index++] = singlePathList;

                    // A null entry from the server still gets an empty list, so only the
                    // null-result case leaves slots null.
                    if (paths != null)
                    {
                        foreach (CompServ.CompFilePath path in paths.CompFilePaths)
                        {
                            singlePathList.Add(new FilePath(path));
                        }
                    }
                }
            }

            //</cs_get_file_path_component_assoc>
            return filePathLists;
        }

        #region private methods


        private ArrayList GetRootComponentsList(CompServ.CompBOM compBom, bool forWhereUsed)
        {
            ArrayList rootCompList = new ArrayList();

            // An empty list, never null, is returned when the BOM or either of its id arrays is
            // missing.
            if ((compBom != null) &&
                        (compBom.CompArray != null) &&
                        (compBom.RootCompIdArray != null))
            {

                // One Component per id, first occurrence wins. All parents that reference an id
                // share that object, so the result is a graph with shared nodes, not a copied
                // tree.
                Hashtable compIdToComp = new Hashtable();
                Component component;
                //create a map of components
                foreach (CompServ.Comp comp in compBom.CompArray)
                {
                    if (!compIdToComp.Contains(comp.Id))
                    {

                        component = Component.Create(comp, this);
                        compIdToComp.Add(comp.Id, component);
                    }
                }

                //create a map of instances, virtual parent (comp id and virtual equivalent comp id) to children (comp ids and inst ids as arraylist)
                Hashtable virtualParentToInst;
                if (compBom.InstArray != null)
                {
                    virtualParentToInst = OrganizeInstanceArray(compBom.InstArray);
                }
                else
                {
                    // Without instance data the roots are returned with no children attached.
                    virtualParentToInst = new Hashtable();
                }

                Component topCompInStructure;
                //Build component structure using this map
                foreach (Int64 rootCompId in compBom.RootCompIdArray)
                {
                    // A fresh visited set for each root lets a component shared by two roots be
                    // visited under both. Its children were already linked on the first visit
                    // because Component objects are shared.
                    BuildBOMTree(compIdToComp[rootCompId] as Component, rootCompId, compIdToComp, virtualParentToInst, new Hashtable(), forWhereUsed);
                    topCompInStructure = compIdToComp[rootCompId] as Component;
                    if (topCompInStructure != null)
                    {
                        // A root id not found in CompArray is skipped, and a root id listed twice
                        // is added twice.
                        rootCompList.Add(topCompInStructure);
                    }
                }
            }
            return rootCompList;
        }

        /// <summary>
        /// This method takes the array and re-organized the information in easier to use map
        /// </summary>
        /// <param name="instArray">Array of instances from compBOM</param>
        /// <returns>Map of parent comp -> virtual parent comp -> children list</returns>
        private Hashtable OrganizeInstanceArray(CompServ.CompInst[] instArray)
        {
            // Two-level map, ParCompId, then ParEquivCompId, then instances in array order. For
            // example, (par 1, equiv 10, child 5), (1, 10, 6) and (1, 11, 7) give {1: {10: [5, 6],
            // 11: [7]}}.
            Hashtable virtualParentToInst = new Hashtable();

            foreach (CompServ.CompInst inst in instArray)
            {
                Hashtable childInstArray = null;
                ArrayList instList;

                if (!virtualParentToInst.ContainsKey(inst.ParCompId))
                {
                    childInstArray = new Hashtable();
                    virtualParentToInst[inst.ParCompId] = childInstArray;
                }
                else
                {
                    childInstArray = virtualParentToInst[inst.ParCompId] as Hashtable;
                }

                if (!childInstArray.ContainsKey(inst.ParEquivCompId))
                {
                    instList = new ArrayList();
                    childInstArray[inst.ParEquivCompId] = instList;
                }
                else
                {
                    instList = childInstArray[inst.ParEquivCompId] as ArrayList;
                }
                instList.Add(inst);
            }
            return virtualParentToInst;
        }

        private void BuildBOMTree(Component parentComp, long parentCompId, Hashtable compIdToComponent, Hashtable virtualParentToInst, Hashtable alreadyProcessedComponents, bool forWhereUsed)
        {

            //detect loops
            if (alreadyProcessedComponents.Contains(parentComp))
            {
                return;
            }

            // Only the key matters here; the value 0 is never read. The set is shared down one
            // root's recursion, so each component is expanded at most once per root.
            alreadyProcessedComponents.Add(parentComp, 0);

            //Connect all children
            //Iterate all virtual parents (it may be just 1)
            Hashtable virtualParentHashtable = virtualParentToInst[parentCompId] as Hashtable;
            if (virtualParentHashtable != null)
            {
                // Hashtable enumeration order is unspecified, so the groups of one parent are
                // processed in no fixed order.
                foreach (System.Collections.DictionaryEntry child in virtualParentHashtable)
                {
                    //disconnected virtual components will have no instance info, so skip them while building parent child relationship

                    ArrayList children = child.Value as ArrayList;
                    long virtualParentId = (long)child.Key;
                    Component virtualChild = null;

                    //In copy mode or master virtual mode, we don't have the virtual
                    //component in compIdToComponent, we use live component.
                    if (parentComp.Type == Component.ComponentType.Virtual)
                    {
                        // For a virtual parent, the instance group key is its equivalent component
                        // id. That id must be in the map, because a null result leaves
                        // virtualChild null at the NumChildren check.
                        virtualChild = compIdToComponent[virtualParentId] as Component;
                        if ((virtualChild != null) && (parentComp != null) && (virtualChild.Id != parentComp.Id))
                        {

                            //If a component was both master virtual and owner virtual, we can get the same component
                            //returned by the server for both calls to this build routine.  If so, just treat the
                            //component as a live component
                            if (virtualChild.Type == Component.ComponentType.Virtual)
                            {
                                virtualChild = parentComp;
                            }
                            else
                            {
                                // The live equivalent becomes the parent's component definition
                                // and receives the instances' children in place of the virtual
                                // parent.
                                parentComp.AddComponentDefinition(virtualChild);
                            }
                        }
                    }
                    else
                    {
                        // A non-virtual parent takes the children of every virtual-parent group
                        // directly.
                        virtualChild = parentComp;
                    }

                    // Children are attached only when NumChildren reports none, so a component
                    // reached again from another parent keeps the children it got on its first
                    // visit. The where-used view skips this check and relies on the HasChild test
                    // below instead.
                    if ((virtualChild.NumChildren <= 0) || (forWhereUsed))
                    {
                        //connect children (live components)
                        foreach (CompServ.CompInst inst in children)
                        {
                            if (inst.CldCompId != -1)
                            {
                                // Every child id other than -1 must appear in CompArray; a missing
                                // one leaves childComp null for the next line.
                                Component childComp = compIdToComponent[inst.CldCompId] as Component;
                                // Each id has one shared Component object, so the usage count is
                                // overwritten by every instance that points at it. If B sits under
                                // A with usage 2 and under C with usage 3, B keeps whichever value
                                // was processed last.
                                childComp.UsageCount = inst.Usage;

                                // Only add the child if another comp is not already there. This problem occurs when a root assembly has 
                                // an indirect self reference, eg. A->B, A->C, C->B, so B->A.
                                if (!forWhereUsed || !(virtualChild.HasChild(childComp)))
                                {
                                    virtualChild.AddChild(childComp);
                                    // The child is added before recursing. When the visited check
                                    // then returns early, the child is still linked but not
                                    // expanded again, which is how a loop stays finite.
                                    BuildBOMTree(childComp, inst.CldCompId, compIdToComponent, virtualParentToInst, alreadyProcessedComponents, forWhereUsed);
                                }
                            }
                        }
                    }
                }
            }
        }

        #endregion //private methods


	}
    
}
