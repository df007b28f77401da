namespace Connectivity.Services.Document
{
    using System;
    using System.Collections;
	using System.IO;
    using System.Web.Services.Protocols;
    using Connectivity.Proxies.Document.DocumentServiceProxy;


    /// <summary>
    /// Represents the data associated with a Bill of Materials.
    /// </summary>
    public class BOMData
    {
        /// <summary>
        /// Predicate to match component from another BOM that is being converted to a Phantom.
        /// </summary>
        /// <remarks>
        /// The predicate returns zero or the index of the component that matched otherwise,
        /// if the component was not found matching this predicate return -1.  The code creates
        /// new sub-assemblies below the Phantom if no component match occurs.
        /// </remarks>
        public delegate int FindPhantomComponentHelper(BOMData bomData, long phantomXRef, string phantomName);

        /// <summary>
        /// When this is null, children below a phantom are not copied.
        /// </summary>
        private FindPhantomComponentHelper m_findPhantom;// Predicate for finding components to be converted to Phantoms.

        private BOM m_serverState;// Server BOM state.

        /// <summary>
        /// Supports C# Property. FindPhantomComponentDelegate
        /// Set to the FindPhantomComponent delegate to provide linking behavior when new
        /// components are added as Phantoms and children from the source BOM.
        /// </summary>
        public FindPhantomComponentHelper FindPhantomComponentDelegate
        {
            get { return m_findPhantom; }
            set { m_findPhantom = value; }
        }

		public class PropertyInfo
		{
			private string m_displayName;
			private string m_value;
			private Type m_type;

            /// <summary>
            /// Holds the id of the component the attribute belongs to.
            /// </summary>
            private long m_componentId = -1;

			public PropertyInfo(string displayName, string theValue, Type type, long componentId)
			{
				m_displayName = displayName;
				m_value = theValue;
				m_type = type;

                m_componentId = componentId;
			}

			public string DisplayName { get { return m_displayName; } }
			public string Value { get { return m_value; } }
			public Type Type { get { return m_type; } }

            public long ComponentId { get { return m_componentId; } }
			
		}
        /// <summary>
        /// Constructs an object to hold BOM data.
        /// </summary>
        public BOMData()
        {
            // Creates an empty BOMData
            ClearBom();
        }

        /// <summary>
        /// Constructs BOM container with persistent BOM state.
        /// </summary>
        /// <param name="serverState">Server BOM object.</param>
        /// <param name="fileService">File Service proxy object.</param>
        public BOMData(BOM serverState, Files fileService)
        {
            // Unlike the default constructor, this one does not fill empty arrays. Arrays may be
            // null, and the count properties allow for that.
            m_serverState = serverState;
            Files = fileService;
        }

        /// <summary>
        /// Constructs BOMData object with managed BOMItems state.
        /// </summary>
        /// <param name="bomItems">BOMItem collection.</param>
        /// <param name="fileService">File Service proxy object.</param>
        internal BOMData(BOMItem[] bomItems, Files fileService)
        {
            // Components keep the order of the items. Instances are collected in a second pass
            // because the array size is only known after counting the items that have one.
            m_serverState = new BOM();
            Files = fileService;
            m_serverState.CompArray = new BOMComp[bomItems.Length];
            int numInstances = 0;
            for (int i = 0; i < bomItems.Length; ++i)
            {
                m_serverState.CompArray[i] = bomItems[i].ServerComponentDefinition;
                if (bomItems[i].ServerInstance != null)
                {
                    ++numInstances;
                }
            }
            m_serverState.InstArray = new BOMInst[numInstances];
            int newIndex = 0;
            for (int i = 0; i < bomItems.Length; ++i)
            {
                if (bomItems[i].ServerInstance != null)
                {
                    m_serverState.InstArray[newIndex++] = bomItems[i].ServerInstance;
                }
            }
        }

        // Gets the internal server BOM
        internal BOM ServerState { get { return this.m_serverState; } }

        /// <summary>
        /// Determines whether the BOMData object has been populated.
        /// </summary>
        /// <remarks>
        /// Returns true if the bom object is managing state or if it has had its state assigned via an Assign method.
        /// </remarks>
        public bool HasBomData { get { return (this.m_serverState != null); } }

        /// <summary>
        /// Gets the number of Components defined in the BOM.
        /// </summary>
        /// <remarks>
        /// Component information is not stored in instances. All assimilated data is stored in this Components population.
        /// Use GetInstanceXXX metadata methods to retrieve component information from instances.
        /// </remarks>
        public int NumComponents
        {
            get
            {
                if (this.m_serverState == null || this.m_serverState.CompArray == null)
                {
                    return 0;
                }
                else
                {
                    return this.m_serverState.CompArray.Length;
                }
            }
        }

        /// <summary>
        /// Gets the number of occurrences defined in the BOM.
        /// </summary>
        public int NumInstances
        {
            get
            {
                if (this.m_serverState == null || this.m_serverState.InstArray == null)
                {
                    return 0;
                }
                else
                {
                    return this.m_serverState.InstArray.Length;
                }
            }
        }

        /// <summary>
        /// Gets the number of component properties defined in the BOM.
        /// </summary>
        public int NumProperties
        {
            get
            {
                if (this.m_serverState == null || this.m_serverState.CompAttrArray == null)
                {
                    return 0;
                }
                else
                {
                    return this.m_serverState.CompAttrArray.Length;
                }
            }
        }
		private Files Files;// provides access to File Services.
        /// <summary>
        /// Gets the property with the given index.
        /// </summary>
        /// <param name="propertyIndex">The index of the given property type.</param>
        /// <returns>A PropertyInfo object containing the property's name, value, and type.</returns>
        public PropertyInfo GetProperty(int propertyIndex)
        {
            // This assumes a populated server state, and it throws when the attribute array is
            // null.
            if ((propertyIndex < 0) || (propertyIndex >= this.m_serverState.CompAttrArray.Length))
            {
                return null;
            }
            string name = string.Empty;
            // The name stays empty when no property definition matches the attribute's PropId.
            for (int i = 0; i < this.m_serverState.PropArray.Length; i++)
            {
                if (this.m_serverState.PropArray[i].Id == this.m_serverState.CompAttrArray[propertyIndex].PropId)
                {
                    name = this.m_serverState.PropArray[i].DispName;
                    break;
                }
            }
            string theValue = this.m_serverState.CompAttrArray[propertyIndex].Val;
            // This is the runtime type of the attribute record, not a type derived from the value
            // text.
            Type type = this.m_serverState.CompAttrArray[propertyIndex].GetType();
            long compId = this.m_serverState.CompAttrArray[propertyIndex].CompId;
            PropertyInfo theProperty = new PropertyInfo(name, theValue, type, compId);
            return theProperty;
        }

        /// <summary>
        /// Gets the identifier of the child component for a given instance index.
        /// </summary>
        /// <param name="occIndex">Occurrence index for child component id.</param>
        /// <returns>Child component identifier.</returns>
        public long GetInstanceChildId(int occIndex)
        {
            long childId = 0;
            if (ValidateOccurrenceIndex(occIndex))
            {
                childId = this.m_serverState.InstArray[occIndex].CldId;
            }
            return childId;
        }

        /// <summary>
        /// Gets the identifier of the parent component for a given instance index.
        /// </summary>
        /// <param name="occIndex">Occurrence index for parent component id.</param>
        /// <returns>parent component identifier.</returns>
        public long GetInstanceParentId(int occIndex)
        {
            long parId = 0;
            if (ValidateOccurrenceIndex(occIndex))
            {
                parId = this.m_serverState.InstArray[occIndex].ParId;
            }
            return parId;
        }

        /// <summary>
        /// Gets the identifier of the given instance index.
        /// </summary>
        /// <param name="occIndex">Occurrence index for id.</param>
        /// <returns>Instance identifier.</returns>
        public long GetInstanceId(int occIndex)
        {
            long id = 0;
            if (ValidateOccurrenceIndex(occIndex))
            {
                id = this.m_serverState.InstArray[occIndex].Id;
            }
            return id;
        }

        /// <summary>
        /// Gets the unique identifier for a given component.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <returns>Component's unique identifier.</returns>
        public string GetComponentUniqueId(int compIndex)
        {
            string uniqueId = string.Empty;
            if (ValidateComponentIndex(compIndex))
            {
                uniqueId = this.m_serverState.CompArray[compIndex].UniqueId;
            }
            return uniqueId;
        }

        /// <summary>
        /// Gets the component's type, given the component index.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <returns>Component's type.</returns>
        public string GetComponentType(int compIndex)
        {
            string type = string.Empty;
            if (ValidateComponentIndex(compIndex))
            {
                type = this.m_serverState.CompArray[compIndex].CompTyp.ToString();
            }
            return type;
        }

        /// <summary>
        /// Gets the component's base unit of measure, given the component index.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <returns>Component's base unit of measure.</returns>
        public string GetBaseUnitOfMeasure(int compIndex)
        {
            string baseUnitOfMeasure = string.Empty;
            if (ValidateComponentIndex(compIndex))
            {
                baseUnitOfMeasure = this.m_serverState.CompArray[compIndex].BaseUOM;
            }
            return baseUnitOfMeasure;
        }

        /// <summary>
        /// Gets whether the component is internal, given the component index.
        /// </summary>
        /// <param name="compIndex">Component index..</param>
        /// <returns>True if the component is internal, false otherwise.</returns>
        public bool IsComponentInternal(int compIndex)
        {
            return ValidateComponentIndex(compIndex)
                && this.m_serverState.CompArray[compIndex].XRefTyp == XRefTypeEnum.Internal;
        }

        /// <summary>
        /// Set the name of a component given the component index.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <param name="newName">Replacement name for component.</param>
        /// <remarks>External Component Names are not persisted with BOMData since the name is
        /// determined by the file service.  Be sure to call UpdateComponentName in addition
        /// to this method when completing any internal component changes.
        /// </remarks>
        public void SetComponentName(int compIndex, string newName)
        {
            // A null name or a bad index leaves the component unchanged.
            if (newName == null || !ValidateComponentIndex(compIndex))
            {
                return;
            }
            this.m_serverState.CompArray[compIndex].Name = newName;
        }

        /// <summary>
        /// Gets the name of a component, given the component index.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <returns>Component name.</returns>
        public string GetComponentName(int compIndex)
        {
            string name = string.Empty;
            if (ValidateComponentIndex(compIndex))
            {
                name = this.m_serverState.CompArray[compIndex].Name;
            }
            return name;
        }

        /// <summary>
        /// Gets the component definition id given the component index.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <returns>Unique definition id.</returns>
        public long GetComponentDefId(int compIndex)
        {
            long defId = 0;
            if (ValidateComponentIndex(compIndex))
            {
                defId = this.m_serverState.CompArray[compIndex].Id;
            }
            return defId;
        }

        /// <summary>
        /// Gets the unique file version id for the component.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <returns>Unique file version id for the component.</returns>
        public long GetComponentXRefID(int compIndex)
        {
            if (ValidateComponentIndex(compIndex))
            {
                return this.m_serverState.CompArray[compIndex].XRefId;
            }
            // An invalid index gives -1, the same value internal components store, so callers
            // cannot tell the two apart.
            return -1;
        }

        /// <summary>
        /// Sets the unique file version id for the component
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <param name="refID">Unique file version id for component.</param>
        public void SetComponentXRefID(int compIndex, long refID)
        {
            if (ValidateComponentIndex(compIndex))
            {
                this.m_serverState.CompArray[compIndex].XRefId = refID;
            }
        }

        /// <summary>
        /// Determines whether the component is a phantom, given the component index.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <returns>True if the component is a phantom, false otherwise.</returns>
        public bool IsPhantom(int compIndex)
        {
            return ValidateComponentIndex(compIndex)
                && this.m_serverState.CompArray[compIndex].BOMStruct == BOMStructureEnum.Phantom;
        }

        /// <summary>
        /// Gets the instance quantity, given the instance index.
        /// </summary>
        /// <param name="occIndex">Instance index.</param>
        /// <returns>Count of instances</returns>
        public long GetInstanceQuantity(int occIndex)
        {
            long quantity = 0;
            if (ValidateOccurrenceIndex(occIndex))
            {
                quantity = this.m_serverState.InstArray[occIndex].Quant;
            }
            return quantity;
        }

        /// <summary>
        /// Sets the quantity of the given instance given its index..
        /// </summary>
        /// <param name="occIndex">Instance index.</param>
        /// <param name="qty">Quantity for instance.</param>
        public void SetInstanceQuantity(int occIndex, int qty)
        {
            if (ValidateOccurrenceIndex(occIndex))
            {
                this.m_serverState.InstArray[occIndex].Quant = qty;
            }
        }

        /// <summary>
        /// Finds the matching component index.
        /// </summary>
        /// <param name="xRefId">Component master identifier.</param>
		/// <param name="masterId">The version master identifier.</param>
        /// <param name="name">Component name.</param>
        /// <returns>component index if found or -1.</returns>
        /// <remarks>If the BOM is user defined then this method has no meaning.  If the BOM
        /// is imported then this can aid external file Phantom assemblies from linking to their
        /// children from the source BOM.  Be advised that missing children resulting from non-linking of an
        /// external assembly will be created automatically as a sub-assembly.
        /// </remarks>
        public int FindComponentIndex(long xRefId, long masterId, string name)
        {
            int foundIndex = -1;
            if (this.m_serverState != null)
            {
                // CompArray is assumed non-null whenever a server state exists.
                for (int i = 0; i < this.m_serverState.CompArray.Length; ++i)
                {
                    BOMComp comp = this.m_serverState.CompArray[i];
                    // Matching is tried in this order for each component, and the first component
                    // that satisfies any test wins: same XRefId, then a case-insensitive name
                    // match for internal components, then the same file master for external
                    // components with a positive XRefId.
                    if (comp.XRefId == xRefId)
                    {
                        foundIndex = i;
                        break;
                    }
                    else if (comp.XRefTyp == XRefTypeEnum.Internal)
                    {
                        if (string.Compare(comp.Name, name, true) == 0)
                        {
                            foundIndex = i;
                            break;
                        }
                    }
                    // Use contents masters
                    else if (comp.XRefId > 0) {
                        try {
							// This makes one file-service call per candidate component. A SOAP
							// fault causes that component to be skipped rather than ending the
							// search.
							if (masterId == this.Files.GetFileByVersionId(comp.XRefId).MasterId) {
                                foundIndex = i;
                                break;
                            }
                        }
                        catch (SoapException) {}
                    }
                }
            }
            return foundIndex;
        }

        private bool ValidateOccurrenceIndex(int occIndex)
        {
            return occIndex >= 0 && occIndex < this.m_serverState.InstArray.Length;
        }

        private bool ValidateComponentIndex(int compIndex)
        {
            return compIndex >= 0 && compIndex < this.m_serverState.CompArray.Length;
        }

        /// <summary>
        /// Copies node and all children into target component.  Old target node and all children are
        /// removed.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <param name="newComponentName">The new name.</param>
        /// <param name="xRefId">The updated xref id.</param>
        /// <param name="updatePartNumber">Indicates whether to update the part number.</param>
        /// <remarks>When replacing a node with a new component, no translations are performed.  This would
        /// assume that you would add the same attributes to the new component.</remarks>
        public void CopyBOMNode(int compIndex, string newComponentName, long xRefId, bool updatePartNumber)
        {
            if (!ValidateComponentIndex(compIndex))
            {
                return;
            }

            if (updatePartNumber)
            {
                // The part number is the file name without its extension, so "Bracket.ipt" gives
                // "Bracket". When no part number is wanted, the existing values are cleared
                // instead.
                UpdatePartNumber(GetComponentDefId(compIndex), Path.GetFileNameWithoutExtension(newComponentName));
            }
            else
            {
                RemovePartNumber(GetComponentDefId(compIndex));
            }

			            // Handle update of XRefId
            if (GetComponentXRefID(compIndex) != -1)
            {
                SetComponentXRefID(compIndex, xRefId);	
            }
			
			// Renaming comes last. For external components the name is not persisted, as the
			// SetComponentName remarks state.
			SetComponentName(compIndex,newComponentName);
        }

        /// <summary>
        /// Removes a component from this bom.  Also removes all instances associated with this component.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        public void RemoveComponentInstance(int compIndex)
        {
            if (!ValidateComponentIndex(compIndex))
            {
                return;
            }
            BOMComp bomComp = this.m_serverState.CompArray[compIndex];
            if (bomComp.BOMStruct == BOMStructureEnum.Phantom)
            {
                RemovePhantomChildren(bomComp);
            }
            RemoveComponent(bomComp.Id);
        }

        /// <summary>
        /// Removes a component from this bom.  Also removes all instances associated with this component.
        /// </summary>
        /// <param name="compId">The component identifier.</param>
        private void RemoveComponent(long compId)
        {
            // Instances are removed first, in both directions, so no instance is left pointing at
            // a deleted definition.
            RemoveInstances(compId);
            RemoveComponentAttributes(compId);
            RemoveSchemeOccurrences(compId);
            RemoveComponentDefinition(compId);
        }

        /// <summary>
        /// Removes all children for a  Phantom component.
        /// </summary>
        /// <param name="bomComp">Component Phantom.</param>
        private void RemovePhantomChildren(BOMComp bomComp)
        {
            Hashtable removeChildHash = new Hashtable();
            // find all instance nodes that are under this Phantom
            if (this.m_serverState.InstArray != null)
            {
                ArrayList phantomInstances = GetPhantomInstances(bomComp);
                ArrayList remainingInstances = new ArrayList(this.m_serverState.InstArray);
                foreach (BOMInst inst in phantomInstances)
                {
                    // These are the child component ids of every instance under the phantom,
                    // including instances under nested phantoms.
                    removeChildHash[inst.CldId] = 1;
                    remainingInstances.Remove(inst);
                }
                // The instance array is narrowed before the second pass, so that pass sees only
                // instances that survive.
                this.m_serverState.InstArray = (BOMInst[])remainingInstances.ToArray(typeof(BOMInst));
            }
            // if the Phantom children are referenced by other instances then do not delete them.
            if (removeChildHash.Count > 0)
            {
                // A child id is kept if any surviving instance still uses it as a child or as a
                // parent. Only the ids left in the table are deleted.
                foreach (BOMInst inst in this.m_serverState.InstArray)
                {
                    if (removeChildHash.ContainsKey(inst.CldId))
                    {
                        removeChildHash.Remove(inst.CldId);
                    }
                    else if (removeChildHash.ContainsKey(inst.ParId))
                    {
                        removeChildHash.Remove(inst.ParId);
                    }
                }
                // Each removal cascades to that component's instances, attributes, scheme
                // occurrences and definition.
                foreach (long removeComponentId in removeChildHash.Keys)
                {
                    RemoveComponent(removeComponentId);
                }
            }
        }

        private ArrayList GetPhantomInstances(BOMComp bomComp)
        {
            ArrayList instMatches = new ArrayList();
            foreach (BOMInst inst in this.m_serverState.InstArray)
            {
                if (inst.ParId == bomComp.Id)
                {
                    instMatches.Add(inst);
                    BOMComp childComp = GetComponentFromId(inst.CldId);
                    if (childComp != null && childComp.BOMStruct == BOMStructureEnum.Phantom)
                    {
                        // The search recurses only into children that are themselves phantoms.
                        // Children of a normal sub-assembly keep their own instances.
                        instMatches.AddRange(GetPhantomInstances(childComp));
                    }
                }
            }
            return instMatches;
        }

        private BOMComp GetComponentFromId(long compId)
        {
            foreach (BOMComp comp in this.m_serverState.CompArray)
            {
                if (comp.Id == compId)
                {
                    return comp;
                }
            }
            return null;
        }

        private BOMSchm GetSchemeFromId(long schemeId)
        {
            foreach (BOMSchm scheme in this.m_serverState.SchmArray)
            {
                if (scheme.Id == schemeId)
                {
                    return scheme;
                }
            }
            return null;
        }

        private BOMSchmOccur GetSchemeOccurrenceFromId(long schemeOccurrenceId)
        {
            foreach (BOMSchmOccur schemeOccurrence in this.m_serverState.SchmOccArray)
            {
                if (schemeOccurrence.Id == schemeOccurrenceId)
                {
                    return schemeOccurrence;
                }
            }
            return null;
        }

        private BOMRefDesig GetReferenceDesignatorFromId(long referenceDesignatorId)
        {
            foreach (BOMRefDesig referenceDesignator in this.m_serverState.RefDsgArray)
            {
                if (referenceDesignator.Id == referenceDesignatorId)
                {
                    return referenceDesignator;
                }
            }
            return null;
        }

        /// <summary>
        /// Removes all properties for a given component.
        /// </summary>
        /// <param name="compId">Component (index).</param>
        public void RemoveComponentAttributes(long compId)
        {
            if (this.m_serverState.CompAttrArray == null)
            {
                return;
            }
            ArrayList remainingCompAttr = new ArrayList(this.m_serverState.CompAttrArray);
            for (int i = remainingCompAttr.Count - 1; i >= 0; --i)
            {
                BOMCompAttr compAttr = (BOMCompAttr)remainingCompAttr[i];
                if (compAttr.CompId == compId)
                {
                    remainingCompAttr.RemoveAt(i);
                }
            }
            this.m_serverState.CompAttrArray = (BOMCompAttr[])remainingCompAttr.ToArray(typeof(BOMCompAttr));
        }

        private void RemoveSchemeOccurrences(long compId)
        {
            if (this.m_serverState.SchmOccArray == null)
            {
                return;
            }
            ArrayList remainingSchemeOccurrences = new ArrayList(this.m_serverState.SchmOccArray);
            for (int i = remainingSchemeOccurrences.Count - 1; i >= 0; --i)
            {
                BOMSchmOccur schemeOccurrence = (BOMSchmOccur)remainingSchemeOccurrences[i];
                if (schemeOccurrence.CompId == compId)
                {
                    remainingSchemeOccurrences.RemoveAt(i);
                }
            }
            this.m_serverState.SchmOccArray = (BOMSchmOccur[])remainingSchemeOccurrences.ToArray(typeof(BOMSchmOccur));
        }

        private void RemoveInstances(long compId)
        {
            if (this.m_serverState.InstArray == null)
            {
                return;
            }
            ArrayList remainingInstances = new ArrayList(this.m_serverState.InstArray);
            // The loop walks the original array from the end, so each RemoveAt index still matches
            // the copy after earlier removals.
            for (int i = this.m_serverState.InstArray.Length - 1; i >= 0; --i)
            {
                BOMInst inst = this.m_serverState.InstArray[i];
                if (inst.CldId == compId || inst.ParId == compId)
                {
                    remainingInstances.RemoveAt(i);
                }
            }
            this.m_serverState.InstArray = (BOMInst[])remainingInstances.ToArray(typeof(BOMInst));
        }

        private void RemoveComponentDefinition(long compId)
        {
            if (this.m_serverState.CompArray == null)
            {
                return;
            }
            // Only the last component with this Id is removed.
            for (int i = this.m_serverState.CompArray.Length - 1; i >= 0; --i)
            {
                BOMComp comp = this.m_serverState.CompArray[i];
                if (comp.Id == compId)
                {
                    ArrayList remaining = new ArrayList(this.m_serverState.CompArray);
                    remaining.RemoveAt(i);
                    this.m_serverState.CompArray = (BOMComp[])remaining.ToArray(typeof(BOMComp));
                    return;
                }
            }
        }

        /// <summary>
        /// Replaces the given component with the source node and all of its children.
        /// </summary>
        /// <param name="compIndex">Component index.</param>
        /// <param name="replaceBOMData">Replacement BOMData.</param>
        /// <param name="replaceRootIndex">Root Component (index) in replacement BOMData.</param>
        /// <param name="xRefId">The updated xref id.</param>
        public void ReplaceComponent(int compIndex, BOMData replaceBOMData, int replaceRootIndex, long xRefId)
        {
            // Only negative indices are rejected here. An index past the end of either component
            // array throws instead of returning.
            if (replaceRootIndex < 0 || compIndex < 0)
            {
                return;
            }

            // Phantom children must be removed while the old component is still in place, because
            // the removal walks instances whose parent is the old component's Id.
            BOMComp currentComp = this.m_serverState.CompArray[compIndex];
            if (currentComp.BOMStruct == BOMStructureEnum.Phantom)
            {
                RemovePhantomChildren(currentComp);
                compIndex = Array.IndexOf(this.m_serverState.CompArray, currentComp);
            }
            long currentCompId = currentComp.Id;

            BOMComp replaceComp = CloneComponent(replaceBOMData.m_serverState.CompArray[replaceRootIndex]);
            // The current Id is kept, so existing instances, scheme occurrences and references
            // that point at this component stay valid after the swap.
            replaceComp.Id = currentCompId;
            replaceComp.XRefId = xRefId;
            // The reference type comes from the component being replaced, not from the source, so
            // an internal slot stays internal.
            replaceComp.XRefTyp = this.m_serverState.CompArray[compIndex].XRefTyp;

            this.m_serverState.CompArray[compIndex] = replaceComp;

            // Old properties are dropped before the source properties are copied, so the component
            // never keeps both sets.
            RemoveComponentAttributes(currentCompId);
            CopyCompAttributesFromBOM(replaceBOMData, currentCompId, replaceBOMData.GetComponentDefId(replaceRootIndex));

            if (replaceComp.BOMStruct == BOMStructureEnum.Phantom)
            {
                // Scheme occurrences are dropped only when the replacement is a phantom, before
                // its children are copied in under the same Id.
                RemoveSchemeOccurrences(currentCompId);
                CopyPhantomChildren(replaceBOMData, currentCompId, replaceBOMData.GetComponentDefId(replaceRootIndex));
            }
        }

        private BOMComp CloneComponent(BOMComp copyComp)
        {
            BOMComp newComp = new BOMComp();
            newComp.Id = copyComp.Id;
            newComp.XRefId = copyComp.XRefId;
            newComp.XRefTyp = copyComp.XRefTyp;
            newComp.UniqueId = copyComp.UniqueId;
            newComp.Name = copyComp.Name;
            newComp.CompTyp = copyComp.CompTyp;
            newComp.BaseUOM = copyComp.BaseUOM;
            newComp.BaseQty = copyComp.BaseQty;
            newComp.BOMStruct = copyComp.BOMStruct;
            return newComp;
        }

        private BOMInst CloneInstance(BOMInst copyInst)
        {
            BOMInst newInst = new BOMInst();
            newInst.Id = copyInst.Id;
            newInst.CldId = copyInst.CldId;
            newInst.ParId = copyInst.ParId;
            newInst.Quant = copyInst.Quant;
            newInst.QuantOverde = copyInst.QuantOverde;
            return newInst;
        }

        private void CopyPhantomChildren(BOMData copyFrom, long copyToCompId, long copyFromCompId)
        {
            if (copyFrom.m_serverState.InstArray == null)
            {
                return;
            }
            Hashtable copiedComponents = new Hashtable();
            foreach (BOMInst copyInst in copyFrom.m_serverState.InstArray)
            {
                if (copyInst.ParId == copyFromCompId)
                {
                    BOMComp newComp = CopyPhantomComponent(copyFrom, copyInst.CldId);
                    // Entries are keyed by the component object. When several source instances
                    // share one child, that child is processed once, and CopyChildInstances copies
                    // all of those instances together.
                    if (newComp == null || copiedComponents.ContainsKey(newComp))
                    {
                        continue;
                    }
                    copiedComponents[newComp] = true;
                    CopyChildInstances(copyFrom, copyToCompId, newComp.Id, copyFromCompId, copyInst.CldId);
                    if (newComp != null && newComp.BOMStruct == BOMStructureEnum.Phantom)
                    {
                        // Nested phantoms are copied recursively with the new component as the
                        // target parent.
                        CopyPhantomChildren(copyFrom, newComp.Id, copyInst.CldId);
                    }
                }
            }
        }

        private void CopyChildInstances(BOMData copyFrom, long copyToParentId, long copyToChildId, long copyFromParentId, long copyFromChildId)
        {
            ArrayList copiedInst = new ArrayList();
            foreach (BOMInst copyInst in copyFrom.m_serverState.InstArray)
            {
                if (copyInst.CldId == copyFromChildId && copyInst.ParId == copyFromParentId)
                {
                    BOMInst newInst = CloneInstance(copyInst);
                    newInst.ParId = copyToParentId;
                    newInst.CldId = copyToChildId;
                    copiedInst.Add(newInst);
                }
            }
            AddInstances(copiedInst);
        }

        private BOMComp CopyPhantomComponent(BOMData copyFrom, long copyFromId)
        {
            BOMComp copyComp = copyFrom.GetComponentFromId(copyFromId);
            BOMComp newComp = null;
            // With no delegate set this returns null, so CopyPhantomChildren skips every child and
            // copies nothing below the phantom.
            if (m_findPhantom != null)
            {
                int index = m_findPhantom(this, copyComp.XRefId, copyComp.Name);
                // A result of -1 adds a new external component with the next free Id and copies
                // its attributes. Any other index reuses that existing component, taking the
                // source XRefId and Name.
                if (index == -1)
                {
                    ArrayList comps = new ArrayList(this.m_serverState.CompArray);
                    newComp = CloneComponent(copyComp);
                    newComp.Id = GetNextComponentId();
                    newComp.XRefTyp = XRefTypeEnum.External;
                    comps.Add(newComp);
                    this.m_serverState.CompArray = (BOMComp[])comps.ToArray(typeof(BOMComp));
                    CopyCompAttributesFromBOM(copyFrom, newComp.Id, copyFromId);
                }
                else
                {
                    newComp = this.m_serverState.CompArray[index];
                    newComp.XRefId = copyComp.XRefId;
                    newComp.Name = copyComp.Name;
                }
            }
            return newComp;
        }

        private void CopyCompAttributesFromBOM(BOMData copyFrom, long copyToCompId, long copyFromCompId)
        {
            if (copyFrom == null ||
                copyFrom.m_serverState == null ||
                copyFrom.m_serverState.PropArray == null ||
                copyFrom.m_serverState.CompAttrArray == null)
            {
                return;
            }
            // If this BOM has no property or attribute arrays, nothing is copied, even when the
            // source has data.
            if (this.m_serverState.PropArray == null || this.m_serverState.CompAttrArray == null)
            {
                return;
            }
            ArrayList copyProperties = new ArrayList(this.m_serverState.PropArray);
            Hashtable copyPropertyIds = new Hashtable();
            // The next id is read once and then advanced locally, because the new properties are
            // only stored after the loop. For example, existing ids 0..4 give new properties 5, 6,
            // and so on.
            long nextPropId = GetNextPropertyId();
            foreach (BOMProp copyProp in copyFrom.m_serverState.PropArray)
            {
                // Properties are matched on PropId, PropSetId and type. Matched properties are
                // mapped to the existing local id and are not duplicated.
                BOMProp newProp = FindEquivalentProperty(copyProp);
                if (newProp != null)
                {
                    copyPropertyIds[copyProp.Id] = newProp.Id;
                }
                else
                {
                    copyPropertyIds[copyProp.Id] = nextPropId;
                    newProp = new BOMProp();
                    newProp.Id = nextPropId;
                    newProp.PropSetId = copyProp.PropSetId;
                    newProp.PropId = copyProp.PropId;
                    newProp.Name = copyProp.Name;
                    newProp.DispName = copyProp.DispName;
                    newProp.Typ = copyProp.Typ;
                    copyProperties.Add(newProp);
                    ++nextPropId;
                }
            }
            this.m_serverState.PropArray = (BOMProp[])copyProperties.ToArray(typeof(BOMProp));

            ArrayList newAttrs = new ArrayList(this.m_serverState.CompAttrArray);
            long nextId = GetNextComponentAttributeId();
            foreach (BOMCompAttr copyAttr in copyFrom.m_serverState.CompAttrArray)
            {
                if (copyAttr.CompId == copyFromCompId)
                {
                    BOMCompAttr newAttr = new BOMCompAttr();
                    newAttr.CompId = copyToCompId;
                    newAttr.Id = nextId++;
                    // A source attribute whose property is not in the map keeps its original
                    // PropId.
                    newAttr.PropId = copyPropertyIds.ContainsKey(copyAttr.PropId) ? (long)copyPropertyIds[copyAttr.PropId] : copyAttr.PropId;
                    newAttr.Val = copyAttr.Val;
                    newAttrs.Add(newAttr);
                }
            }
            this.m_serverState.CompAttrArray = (BOMCompAttr[])newAttrs.ToArray(typeof(BOMCompAttr));
        }

        private BOMProp FindEquivalentProperty(BOMProp copyProp)
        {
            foreach (BOMProp newProp in this.m_serverState.PropArray)
            {
                if (copyProp.PropId == newProp.PropId &&
                    copyProp.PropSetId == newProp.PropSetId &&
                    copyProp.Typ == newProp.Typ)
                {
                    return newProp;
                }
            }
            return null;
        }

        private BOMProp FindOrCreateProperty(string propSetId, string propId, PropertyTypeEnum propType, string propName, string propDisplayName) 
        {
            for (int i = 0; i < this.m_serverState.PropArray.Length; ++i)
            {
                BOMProp prop = this.m_serverState.PropArray[i];
                if (string.Compare(prop.PropSetId, propSetId, true) == 0 &&
                    prop.PropId == propId &&
                    prop.Typ == propType)
                {
                    return prop;
                }
            }
            long nextOccId = GetNextPropertyId();
            ArrayList temp = new ArrayList(this.m_serverState.PropArray);
            BOMProp newProp = new BOMProp();
            newProp.Id = nextOccId;
            newProp.PropSetId = propSetId;
            newProp.PropId = propId;
            newProp.Name = propName;
            newProp.DispName = propDisplayName;
            newProp.Typ = propType;
            temp.Add(newProp);
            this.m_serverState.PropArray = (BOMProp[])temp.ToArray(typeof(BOMProp));
            return newProp;
        }

        /// <summary>
        /// This method determines which component in the bom has no parent and is thus the
        /// root level component.
        /// </summary>
        /// <returns>
        /// Returns the component index of the root component or an invalid value -1 if not
        /// found.
        /// </returns>
        public int GetRootComponentIndex()
        {
            // The result is the first component that never appears as a child of an instance. For
            // example, with components A, B, C and instances A→B and B→C, the result is index 0.
            // With no instances, it is always index 0.
            int rootCompIndex = -1;
            if (this.m_serverState == null || this.m_serverState.CompArray == null)
            {
                return rootCompIndex;
            }
            for (int i = 0; i < this.m_serverState.CompArray.Length; ++i)
            {
                BOMComp bomComp = this.m_serverState.CompArray[i];
                rootCompIndex = i;
                if (this.m_serverState.InstArray != null)
                {
                    for (int j = 0; j < this.m_serverState.InstArray.Length; ++j)
                    {
                        BOMInst inst = this.m_serverState.InstArray[j];
                        if (inst.CldId == bomComp.Id)
                        {
                            rootCompIndex = -1;
                            break;
                        }
                    }
                }
                if (rootCompIndex != -1)
                {
                    break;
                }
            }
            return rootCompIndex;
        }

        /// <summary>
        /// Updates an existing phantom subassembly.
        /// </summary>
        /// <param name="compIndex">The phantom index.</param>
        /// <param name="phantomBOM">A phantom BOM which contains the updated information.</param>
        /// <param name="newXRefId">The updated xref id.</param>
        public void RefreshPhantom(int compIndex, BOMData phantomBOM, long newXRefId)
        {
            if (!ValidateComponentIndex(compIndex))
            {
                return;
            }
            if (phantomBOM.m_serverState == null)
            {
                return;
            }
            BOMComp currentComp = this.m_serverState.CompArray[compIndex];

            foreach (BOMComp phantomComp in phantomBOM.m_serverState.CompArray)
            {
                // Only internal components that have no file version (XRefId -1) are candidates.
                // The first one whose UniqueId equals the current component's is used.
                if (phantomComp.XRefId == -1 && phantomComp.XRefTyp == XRefTypeEnum.Internal)
                {
                    if (currentComp.UniqueId == phantomComp.UniqueId)
                    {
                        RefreshPhantom(currentComp, phantomComp, phantomBOM, newXRefId);
                        return;
                    }
                }
            }
        }

        private void RefreshPhantom(BOMComp currentComp, BOMComp phantomComp, BOMData phantomBOM, long newXRefId)
        {
            // Existing children are removed before the new ones are copied. This keeps nodes
            // shared with the new tree from being deleted right after they are linked.
            RemovePhantomChildren(currentComp);
            currentComp.Name = phantomComp.Name;
            currentComp.XRefId = newXRefId;

            CopyPhantomChildren(phantomBOM, currentComp.Id, phantomComp.Id);
        }

        /// <summary>
        /// Replaces an existing instance with a different component name.
        /// </summary>
        /// <param name="oldCompIndex">The component index of the old instance.</param>
        /// <param name="newCompIndex">The component index of the new instance.</param>
        /// <remarks>
        /// There may be a case where you have two root level BOM files you wish to merge together.
        /// If a 2nd level instance is to be swapped from one root BOM file to another.  This extra
        /// assembly level should be discarded and adjusted.
        /// </remarks>
        public void ReplaceInstance(int oldCompIndex, int newCompIndex)
        {
            if (oldCompIndex < 0 || newCompIndex < 0)
            {
                return;
            }

            BOMComp oldComp = this.m_serverState.CompArray[oldCompIndex];
            BOMComp newComp = this.m_serverState.CompArray[newCompIndex];

            if (oldComp.BOMStruct == BOMStructureEnum.Phantom)
            {
                RemovePhantomChildren(oldComp);
            }

            // Instances are redirected before RemoveComponent runs. Otherwise RemoveInstances
            // would delete every instance that refers to the old component.
            UpdateInstanceCompId(oldComp.Id, newComp.Id);
            RemoveComponent(oldComp.Id);

            if (newComp.BOMStruct == BOMStructureEnum.Phantom)
            {
                // Each existing child instance of the new phantom is cloned and appended again
                // with a fresh id.
                ArrayList copiedInst = CopyChildInstances(newComp.Id);
                AddInstances(copiedInst);
            }
        }

        private ArrayList CopyChildInstances(long parentCompId)
        {
            ArrayList copiedInst = new ArrayList();
            if (this.m_serverState.InstArray != null)
            {
                foreach (BOMInst sourceInst in this.m_serverState.InstArray)
                {
                    if (sourceInst.ParId == parentCompId)
                    {
                        copiedInst.Add(CloneInstance(sourceInst));
                    }
                }
            }
            return copiedInst;
        }

        private void AddInstances(ArrayList instancesToAdd)
        {
            ArrayList newInstances = new ArrayList(this.m_serverState.InstArray);
            // Ids are handed out consecutively from one past the current maximum. The passed
            // instance objects are modified in place.
            long nextId = GetNextInstanceId();
            foreach (BOMInst newInst in instancesToAdd)
            {
                newInst.Id = nextId++;
                newInstances.Add(newInst);
            }
            this.m_serverState.InstArray = (BOMInst[])newInstances.ToArray(typeof(BOMInst));
        }

        private long GetNextInstanceId()
        {
            // Each id is one past the largest existing id. For example, ids 0, 3 and 7 give 8. An
            // empty array gives 0 for instances, properties, components and attributes.
            long nextId = 0;
            if (this.m_serverState.InstArray != null)
            {
                foreach (BOMInst carray in this.m_serverState.InstArray)
                {
                    if (carray.Id >= nextId)
                    {
                        nextId = carray.Id + 1;
                    }
                }
            }
            return nextId;
        }

        private long GetNextPropertyId()
        {
            long nextId = 0;
            foreach (BOMProp prop in this.m_serverState.PropArray)
            {
                if (prop.Id >= nextId)
                {
                    nextId = prop.Id + 1;
                }
            }
            return nextId;
        }

        private long GetNextComponentId()
        {
            long nextId = 0;
            foreach (BOMComp comp in this.m_serverState.CompArray)
            {
                if (comp.Id >= nextId)
                {
                    nextId = comp.Id + 1;
                }
            }
            return nextId;
        }

        private long GetNextComponentAttributeId()
        {
            long nextId = 0;
            foreach (BOMCompAttr attr in this.m_serverState.CompAttrArray)
            {
                if (attr.Id >= nextId)
                {
                    nextId = attr.Id + 1;
                }
            }
            return nextId;
        }

        private long GetNextSchemeId()
        {
            // Schemes, scheme occurrences and reference designator records start at 1 when their
            // array is empty, not 0.
            long nextId = 1;
            foreach (BOMSchm scheme in this.m_serverState.SchmArray)
            {
                if (scheme.Id >= nextId)
                {
                    nextId = scheme.Id + 1;
                }
            }
            return nextId;
        }

        private long GetNextSchemeOccurrenceId()
        {
            long nextId = 1;
            foreach (BOMSchmOccur schemeOccurrence in this.m_serverState.SchmOccArray)
            {
                if (schemeOccurrence.Id >= nextId)
                {
                    nextId = schemeOccurrence.Id + 1;
                }
            }
            return nextId;
        }

        private long GetNextReferenceDesignatorId()
        {
            long nextId = 1;
            foreach (BOMRefDesig refDesig in this.m_serverState.RefDsgArray)
            {
                if (refDesig.Id >= nextId)
                {
                    nextId = refDesig.Id + 1;
                }
            }
            return nextId;
        }

        private long GetNextReferenceDesignatorAttributeId()
        {
            long nextId = 1;
            foreach (BOMRefDesigAttr refDesigAttr in this.m_serverState.RefDsgAttrArray)
            {
                if (refDesigAttr.Id >= nextId)
                {
                    nextId = refDesigAttr.Id + 1;
                }
            }
            return nextId;
        }

        private long GetNextComponentReferenceDesignatorId()
        {
            long nextId = 1;
            foreach (BOMCompRefDesig compRefDesig in this.m_serverState.CompRefDsgArray)
            {
                if (compRefDesig.Id >= nextId)
                {
                    nextId = compRefDesig.Id + 1;
                }
            }
            return nextId;
        }
        private void UpdateInstanceCompId(long oldCompId, long newCompId)
        {
            if (this.m_serverState.InstArray == null)
            {
                return;
            }
            // An instance is rewritten on only one side. When its child matches, its parent is
            // left as is.
            foreach (BOMInst inst in this.m_serverState.InstArray)
            {
                if (inst.CldId == oldCompId)
                {
                    inst.CldId = newCompId;
                }
                else if (inst.ParId == oldCompId)
                {
                    inst.ParId = newCompId;
                }
            }
        }

        /// <summary>
        /// Removes the part number from a component Part Number and Prod Name.
        /// </summary>
        /// <param name="compId">component id.</param>
        public void RemovePartNumber(long compId)
        {
            if (this.m_serverState == null || this.m_serverState.PropArray == null)
            {
                return;
            }
            bool partNoRemoved = false;
            bool prodNameRemoved = false; 
            for (int i = 0; i < this.m_serverState.PropArray.Length; ++i)
            {
                BOMProp bomProp = this.m_serverState.PropArray[i];
				// Two text properties in the same set are matched. The set id comparison ignores
				// case, the first PropId must equal "5" exactly, and the second ignores case. The
				// loop stops once both have been cleared.
				if (string.Compare(bomProp.PropSetId, "32853F0F-3444-11D1-9E93-0060B03C1CA6", true) == 0 && bomProp.PropId == "5" && bomProp.Typ == PropertyTypeEnum.Text)
                {
                    ClearProperty(bomProp, compId);
                    partNoRemoved = true;
                }
				else if (string.Compare(bomProp.PropSetId, "32853F0F-3444-11D1-9E93-0060B03C1CA6", true) == 0 && string.Compare(bomProp.PropId, "EquivalenceValue", true) == 0 && bomProp.Typ == PropertyTypeEnum.Text)
                {
                    ClearProperty(bomProp, compId);
                    prodNameRemoved = true;
                }
                if (partNoRemoved && prodNameRemoved)
                {
                    return;
                }
            }
        }

        private void ClearProperty(BOMProp bomProp, long compId)
        {
            // Only the last matching attribute of the component is removed.
            for (int j = this.m_serverState.CompAttrArray.Length - 1; j >= 0; --j)
            {
                BOMCompAttr compAttr = this.m_serverState.CompAttrArray[j];
                if (bomProp.Id == compAttr.PropId && compId == compAttr.CompId)
                {
                    ArrayList remaining = new ArrayList(this.m_serverState.CompAttrArray);
                    remaining.RemoveAt(j);
                    this.m_serverState.CompAttrArray = (BOMCompAttr[])remaining.ToArray(typeof(BOMCompAttr));
                    return;
                }
            }
        }

        /// <summary>
        /// Updates the Part Number to the specified component.
        /// </summary>
        /// <param name="compId">component id.</param>
        /// <param name="newPartNumber">new part number.</param>
        public void UpdatePartNumber(long compId, string newPartNumber)
        {
            if (this.m_serverState == null || this.m_serverState.PropArray == null || this.m_serverState.CompAttrArray == null)
            {
                return;
            }
            bool partNoUpdated = false;
            bool prodNameUpdated = false; 
            for (int i = 0; i < this.m_serverState.PropArray.Length; ++i)
            {
                BOMProp bomProp = this.m_serverState.PropArray[i];
				// This comparison upper-cases the stored set id and compares it to the literal,
				// while the branch below compares case-insensitively.
				if (bomProp.PropSetId.ToUpper() == "32853F0F-3444-11D1-9E93-0060B03C1CA6" && bomProp.PropId == "5" && bomProp.Typ == PropertyTypeEnum.Text)
                {
                    UpdatePropertyValue(bomProp, compId, newPartNumber);
                    partNoUpdated = true;
                }
				else if (string.Compare(bomProp.PropSetId, "32853F0F-3444-11D1-9E93-0060B03C1CA6", true) == 0 && string.Compare(bomProp.PropId, "EquivalenceValue", true) == 0 && bomProp.Typ == PropertyTypeEnum.Text)
                {
                    UpdatePropertyValue(bomProp, compId, newPartNumber);
                    prodNameUpdated = true;
                }
                if (partNoUpdated && prodNameUpdated)
                {
                    return;
                }
            }
        }

        private void UpdatePropertyValue(BOMProp bomProp, long compId, string newValue)
        {
            // Only the last matching attribute is changed. A component with no attribute for this
            // property gets no new one.
            for (int j = this.m_serverState.CompAttrArray.Length - 1; j >= 0; --j)
            {
                BOMCompAttr compAttr = this.m_serverState.CompAttrArray[j];
                if (bomProp.Id == compAttr.PropId && compId == compAttr.CompId)
                {
                    this.m_serverState.CompAttrArray[j].Val = newValue;
                    return;
                }
            }
        }

        public void UpdateProperty(long compId, string propSetId, string propId, PropertyTypeEnum propType, string propName, string propDisplayName, object propValue) 
        {
            // Returns before creating a property when either array is null, so nothing is added to
            // a BOM without those arrays.
            if (this.m_serverState == null || this.m_serverState.PropArray == null || this.m_serverState.CompAttrArray == null)
            {
                return;
            }
            var targetProp = FindOrCreateProperty(propSetId, propId, propType, propName, propDisplayName);
            bool propUpdated = false;
            for (int j = this.m_serverState.CompAttrArray.Length - 1; j >= 0; --j)
            {
                BOMCompAttr compAttr = this.m_serverState.CompAttrArray[j];
                if (targetProp.Id == compAttr.PropId && compId == compAttr.CompId)
                {
                    // propValue must be non-null, since its ToString result is stored as the
                    // value.
                    this.m_serverState.CompAttrArray[j].Val = propValue.ToString();
                    propUpdated = true;
                    break;
                }
            }
            if (!propUpdated)
            {
                // When the component has no value for the property yet, a new attribute is
                // appended with the next attribute id.
                ArrayList temp = new ArrayList(this.m_serverState.CompAttrArray);
                BOMCompAttr compAttr = new BOMCompAttr();
                compAttr.CompId = compId;
                compAttr.Id = GetNextComponentAttributeId();
                compAttr.PropId = targetProp.Id;
                compAttr.Val = propValue.ToString();
                temp.Add(compAttr);
                this.m_serverState.CompAttrArray = (BOMCompAttr[])temp.ToArray(typeof(BOMCompAttr));
            }
        }

        /// <summary>
        /// Adds a new Structured Scheme.
        /// </summary>
        /// <param name="schemeType">Structured or Parts Only.</param>
        /// <param name="rootCompId">The component identifier of the component which is the ancestor of all components (the root component).</param>
        /// <param name="inseparableAsPart">Indicates whether the assembly is inseparable as part.</param>
        /// <param name="inseparablePromotesPurchased">Indicates whether the bom promotes its purchased components.</param>
        /// <param name="purchasedAsPart">Indicates whether components that are bought are considered equivalent to parts.</param>
        /// <returns>Identifier.</returns>
        long AddScheme(SchemeTypeEnum schemeType, long rootCompId, bool inseparableAsPart, bool inseparablePromotesPurchased, bool purchasedAsPart)
        {
            // Returns -1 and adds no scheme when the root component id is unknown.
            if (GetComponentFromId(rootCompId) == null)
            {
                return -1;
            }

            long newId = GetNextSchemeId();

            BOMSchm newScheme = new BOMSchm();
            newScheme.Id = newId;
            newScheme.SchmTyp = schemeType;
            newScheme.RootCompId = rootCompId;
            newScheme.InsepAsPrt = inseparableAsPart;
            newScheme.InsepPrmtsPrch = inseparablePromotesPurchased;
            newScheme.PrchAsPrt = purchasedAsPart;

            ArrayList schemes = new ArrayList(this.m_serverState.SchmArray);
            schemes.Add(newScheme);
            this.m_serverState.SchmArray = (BOMSchm[])schemes.ToArray(typeof(BOMSchm));

            return newId;
        }

        /// <summary>
        /// Adds a new Structured Scheme.
        /// </summary>
        /// <param name="rootCompId">The component identifier of the component which is the ancestor of all components (the root component).</param>
        /// <returns>Identifier.</returns>
        public long AddStructuredScheme(long rootCompId)
        {
            return AddScheme(SchemeTypeEnum.Structured, rootCompId, false, false, false);
        }

        /// <summary>
        /// Adds a new PartsOnly Scheme.
        /// </summary>
        /// <param name="rootCompId">The component identifier of the component which is the ancestor of all components (the root component).</param>
        /// <param name="inseparableAsPart">Indicates whether the assembly is inseparable as part.</param>
        /// <param name="inseparablePromotesPurchased">Indicates whether the bom promotes its purchased components.</param>
        /// <param name="purchasedAsPart">Indicates whether components that are bought are considered equivalent to parts.</param>
        /// <returns>Identifier.</returns>
        public long AddPartsOnlyScheme(long rootCompId, bool inseparableAsPart, bool inseparablePromotesPurchased, bool purchasedAsPart)
        {
            return AddScheme(SchemeTypeEnum.PartsOnly, rootCompId, inseparableAsPart, inseparablePromotesPurchased, purchasedAsPart);
        }

        /// <summary>
        /// Adds a new Scheme Occurrence.
        /// </summary>
        /// <param name="schemeId">The scheme identifier.</param>
        /// <param name="parentOccurrenceId">The parent occurrence identifier.</param>
        /// <param name="compId">The component identifier.</param>
        /// <param name="order">The order.</param>
        /// <param name="detailId">The detail identifier.</param>
        /// <returns>Identifier.</returns>
        public long AddSchemeOccurrence(int schemeId, long parentOccurrenceId, long compId, int order, string detailId)
        {
            if (GetSchemeFromId(schemeId) == null)
            {
                return -1;
            }

            if (GetComponentFromId(compId) == null)
            {
                return -1;
            }

            int depth = 0;
            // A parent id of -1 marks a top-level occurrence at depth 1. Otherwise the depth is
            // one below the parent, so a parent at depth 2 gives 3. An unknown parent returns -1
            // and adds nothing.
            if (parentOccurrenceId == -1)
            {
                depth = 1;
            }
            else
            {
                BOMSchmOccur parentSchemeOccurrence = GetSchemeOccurrenceFromId(parentOccurrenceId);
                if (parentSchemeOccurrence == null)
                {
                    return -1;
                }
                depth = parentSchemeOccurrence.Depth + 1;
            }

            long newId = GetNextSchemeOccurrenceId();       
            BOMSchmOccur newSchemeOccurrence = new BOMSchmOccur();
            newSchemeOccurrence.Id = newId;
            newSchemeOccurrence.SchmId = schemeId;
            newSchemeOccurrence.ParOccurId = parentOccurrenceId;
            newSchemeOccurrence.CompId = compId;
            newSchemeOccurrence.Order = order;
            newSchemeOccurrence.DtlId = detailId;
            newSchemeOccurrence.Depth = depth;

            ArrayList schemeOccurrences = new ArrayList(this.m_serverState.SchmOccArray);
            schemeOccurrences.Add(newSchemeOccurrence);
            this.m_serverState.SchmOccArray = (BOMSchmOccur[])schemeOccurrences.ToArray(typeof(BOMSchmOccur));

            return newId;
        }

        /// <summary>
        /// Adds a new Reference Designator.
        /// </summary>
        /// <param name="tag">The tag.</param>
        /// <param name="location">The location.</param>
        /// <param name="installation">The installation.</param>
        /// <returns>Identifier.</returns>
        public long AddReferenceDesignator(string tag, string location, string installation)
        {
            long newId = GetNextReferenceDesignatorId();

            BOMRefDesig newRefDesig = new BOMRefDesig();
            newRefDesig.Id = newId;
            newRefDesig.Tag = tag;
            newRefDesig.Loc = location;
            newRefDesig.Inst = installation;

            ArrayList refDesigs = new ArrayList(this.m_serverState.RefDsgArray);
            refDesigs.Add(newRefDesig);
            this.m_serverState.RefDsgArray = (BOMRefDesig[])refDesigs.ToArray(typeof(BOMRefDesig));

            return newId;
        }

        /// <summary>
        /// Adds a new Reference Designator Attribute.
        /// </summary>
        /// <param name="referenceDesignatorId">The reference designator identifier.</param>
        /// <param name="propSetId">The property set identifier.</param>
        /// <param name="propId">The property identifier.</param>
        /// <param name="name">The property name.</param>
        /// <param name="displayName">Display name of the property.</param>
        /// <param name="type">The property type.</param>
        /// <param name="value">The property value.</param>
        /// <returns>Identifier.</returns>
        public long AddReferenceDesignatorAttribute(long referenceDesignatorId, string propSetId, string propId, string name, string displayName, PropertyTypeEnum type, string value)
        {
            if (GetReferenceDesignatorFromId(referenceDesignatorId) == null)
            {
                return -1;
            }
            var property = FindOrCreateProperty(propSetId, propId, type, name, displayName);
            long newId = GetNextReferenceDesignatorAttributeId();

            BOMRefDesigAttr newRefDesigAttr = new BOMRefDesigAttr();
            newRefDesigAttr.Id = newId;
            newRefDesigAttr.RefId = referenceDesignatorId;
            newRefDesigAttr.PropId = property.Id;
            newRefDesigAttr.Val = value;

            ArrayList refDesigAttrs = new ArrayList(this.m_serverState.RefDsgAttrArray);
            refDesigAttrs.Add(newRefDesigAttr);
            this.m_serverState.RefDsgAttrArray = (BOMRefDesigAttr[])refDesigAttrs.ToArray(typeof(BOMRefDesigAttr));

            return newId;
        }

        /// <summary>
        /// Adds a new Component ReferenceDesignator.
        /// </summary>
        /// <param name="compId">The component identifier.</param>
        /// <param name="referenceDesignatorId">The reference designator identifier.</param>
        /// <param name="count">The count.</param>
        /// <returns>Identifier.</returns>
        public long AddComponentReferenceDesignator(long compId, long referenceDesignatorId, int count)
        {
            if (GetComponentFromId(compId) == null)
            {
                return -1;
            }

            if (GetReferenceDesignatorFromId(referenceDesignatorId) == null)
            {
                return -1;
            }

            long newId = GetNextComponentReferenceDesignatorId();
        
            BOMCompRefDesig newCompRefDesig = new BOMCompRefDesig(); 
            newCompRefDesig.Id = newId;
            newCompRefDesig.CompId = compId;
            newCompRefDesig.RefId = referenceDesignatorId;
            newCompRefDesig.Cnt = count;

            ArrayList compRefDesigs = new ArrayList(this.m_serverState.CompRefDsgArray);
            compRefDesigs.Add(newCompRefDesig);
            this.m_serverState.CompRefDsgArray = (BOMCompRefDesig[])compRefDesigs.ToArray(typeof(BOMCompRefDesig));

            return newId;
        }

        /// <summary>
        /// Adds a new Instance.
        /// </summary>
        /// <param name="parentId">The parent identifier.</param>
        /// <param name="childId">The child identifier.</param>
        /// <param name="bomStructureOverride">The behavior modifier.</param>
        /// <param name="quantity">The quantity.</param>
        /// <returns>Identifier.</returns>
        public long AddInstance(long parentId, long childId, BOMStructureOverrideEnum bomStructureOverride, int quantity)
        {
            if (GetComponentFromId(parentId) == null)
            {
                return -1;
            }

            if (GetComponentFromId(childId) == null)
            {
                return -1;
            }

            long newId = GetNextInstanceId();

            BOMInst newInstance = new BOMInst();
            newInstance.Id = newId;
            newInstance.ParId = parentId;
            newInstance.CldId = childId;
            newInstance.Quant = quantity;
            newInstance.BOMStructOverde = bomStructureOverride;
            // A quantity override of -1 is stored for every instance added here.
            newInstance.QuantOverde = -1;

            ArrayList instances = new ArrayList(this.m_serverState.InstArray);
            instances.Add(newInstance);
            this.m_serverState.InstArray = (BOMInst[])instances.ToArray(typeof(BOMInst));

            return newId;
        }

        /// <summary>
        /// Adds a new Instance.
        /// </summary>
        /// <param name="parentId">The parent identifier.</param>
        /// <param name="childId">The child identifier.</param>
        /// <param name="quantity">The quantity.</param>
        /// <returns>Identifier.</returns>
        public long AddInstance(long parentId, long childId, int quantity)
        {
            return AddInstance(parentId, childId, BOMStructureOverrideEnum.Default, quantity);
        }

        /// <summary>
        /// Sets the quantity override on an instance.
        /// </summary>
        /// <param name="instanceId">Identifier of the instance.</param>
        /// <param name="quantityOverride">The new value of the quantity override.</param>
        public void SetInstanceQuantityOverride(long instanceId, double quantityOverride)
        {
            // Only the first instance with this id is changed. An unknown id changes nothing.
            foreach (BOMInst instance in this.m_serverState.InstArray)
            {
                if (instance.Id == instanceId)
                {
                    instance.QuantOverde = quantityOverride;
                    break;
                }
            }
        }

        /// <summary>
        /// Adds a new Component Attribute.
        /// </summary>
        /// <param name="compId">The component identifier.</param>
        /// <param name="propSetId">The property set identifier.</param>
        /// <param name="propId">The property identifier.</param>
        /// <param name="name">The property name.</param>
        /// <param name="displayName">Display name of the property.</param>
        /// <param name="type">The property type.</param>
        /// <param name="value">The property value.</param>
        /// <returns>Identifier.</returns>
        public long AddComponentAttribute(long compId, string propSetId, string propId, string name, string displayName, PropertyTypeEnum type, string value)
        {
            if (GetComponentFromId(compId) == null)
            {
                return -1;
            }
            var property = FindOrCreateProperty(propSetId, propId, type, name, displayName);
            long newId = GetNextComponentAttributeId();

            BOMCompAttr newComponentAttribute = new BOMCompAttr();
            newComponentAttribute.Id = newId;
            newComponentAttribute.CompId = compId;
            newComponentAttribute.PropId = property.Id;
            newComponentAttribute.Val = value;

            ArrayList componentAttributes = new ArrayList(this.m_serverState.CompAttrArray);
            componentAttributes.Add(newComponentAttribute);
            this.m_serverState.CompAttrArray = (BOMCompAttr[])componentAttributes.ToArray(typeof(BOMCompAttr));

            return newId;
        }

		/// <summary>
        /// Gets the current data in ServerState form.
        /// </summary>
        /// <returns>ServerState object.</returns>
        public BOM GetBom()
        {
            return this.m_serverState;
        }

        /// <summary>
        /// Clears all internal state from bom.
        /// </summary>
        public void ClearBom()
        {
            // After this, every array is empty rather than null, so the add methods can copy from
            // them directly.
            this.m_serverState = new BOM();
            this.m_serverState.CompArray = new BOMComp[0];
            this.m_serverState.InstArray = new BOMInst[0];
            this.m_serverState.PropArray = new BOMProp[0];
            this.m_serverState.CompAttrArray = new BOMCompAttr[0];
            this.m_serverState.SchmArray = new BOMSchm[0];
            this.m_serverState.SchmOccArray = new BOMSchmOccur[0];
            this.m_serverState.RefDsgArray = new BOMRefDesig[0];
            this.m_serverState.RefDsgAttrArray = new BOMRefDesigAttr[0];
            this.m_serverState.CompRefDsgArray = new BOMCompRefDesig[0];
        }

        /// <summary>
        /// Adds a component.
        /// </summary>
        /// <param name="uniqueId">Unique part number or generated number like: Generic.File.ipt.1</param>
        /// <param name="xrefType">External or Internal reference type.</param>
        /// <param name="xrefId">File Version id.</param>
        /// <param name="name">Component name.</param>
        /// <param name="componentType">Component type.</param>
        /// <param name="baseUofM">Base unit of measure.</param>
        /// <param name="baseQty">Base quantity.</param>
        /// <param name="bomStructure">The bom structure.</param>
        /// <returns></returns>
        long AddComponent(string uniqueId, XRefTypeEnum xrefType, long xrefId, string name, ComponentTypeEnum componentType,
            string baseUofM, double baseQty, BOMStructureEnum bomStructure)
        {
            // Get the next Id for components
            long nextCompId = GetNextComponentId();
            BOMComp comp = new BOMComp();
            comp.Id = nextCompId;
            comp.UniqueId = uniqueId;
            comp.XRefTyp = xrefType;
            comp.XRefId = xrefId;
            comp.Name = name;
            comp.CompTyp = componentType;
            comp.BaseUOM = baseUofM;
            comp.BaseQty = baseQty;
            comp.BOMStruct = bomStructure;

            ArrayList temp = new ArrayList(this.m_serverState.CompArray);
            temp.Add(comp);
            this.m_serverState.CompArray = (BOMComp[])temp.ToArray(typeof(BOMComp));
            return nextCompId;
        }

        /// <summary>
        /// AddExternalComponent:  Add an external component to a BOM.
        /// </summary>
        /// <param name="uniqueId">The unique ID of the component.</param>
        /// <param name="xrefId">The Vault ID of the component.</param>
        /// <returns>The new component ID.</returns>
        protected long AddExternalComponent(string uniqueId, long xrefId)
        {
            // External components are stored with an empty name and a base quantity of -1, since
            // their name comes from the file service.
            return AddComponent(uniqueId, XRefTypeEnum.External, xrefId, "", ComponentTypeEnum.Part,
                                "", -1, BOMStructureEnum.Normal);
        }

        /// <summary>
        /// AddInternalAssembly:  Add an internal Assembly component to a BOM.
        /// </summary>
        /// <param name="uniqueId">The unique ID of the component.</param>
        /// <param name="name">The name of the component.</param>
        /// <param name="baseUom">The Unit of Measure of the component.</param>
        /// <param name="baseQty">The Base Quantity of the component.</param>
        /// <param name="bomStructure">The BOMStructureEnum value of the component.</param>
        /// <returns>The new component ID.</returns>
        protected long AddInternalAssembly(string uniqueId, string name, string baseUom, double baseQty, BOMStructureEnum bomStructure)
        {
            // Internal components are stored with XRefId -1, which FindComponentIndex and
            // RefreshPhantom rely on to treat them as internal.
            return AddComponent(uniqueId, XRefTypeEnum.Internal, -1, name, ComponentTypeEnum.Assembly,
                                baseUom, baseQty, bomStructure);
        }

        /// <summary>
        /// AddInternalPart:  Add an internal Part component to a BOM.
        /// </summary>
        /// <param name="uniqueId">The unique ID of the component.</param>
        /// <param name="name">The name of the component.</param>
        /// <param name="baseUom">The Unit of Measure of the component.</param>
        /// <param name="baseQty">The Base Quantity of the component.</param>
        /// <param name="bomStructure">The BOMStructureEnum value of the component.</param>
        /// <returns>The new component ID.</returns>
        protected long AddInternalPart(string uniqueId, string name, string baseUom, double baseQty, BOMStructureEnum bomStructure)
        {
            return AddComponent(uniqueId, XRefTypeEnum.Internal, -1, name, ComponentTypeEnum.Part,
                                baseUom, baseQty, bomStructure);
        }

        /// <summary>
        /// AddInternalStandardPart:  Add an internal Standard Part component to a BOM.
        /// </summary>
        /// <param name="uniqueId">The unique ID of the component.</param>
        /// <param name="name">The name of the component.</param>
        /// <param name="baseUom">The Unit of Measure of the component.</param>
        /// <param name="baseQty">The Base Quantity of the component.</param>
        /// <param name="bomStructure">The BOMStructureEnum value of the component.</param>
        /// <returns>The new component ID.</returns>
        protected long AddInternalStandardPart(string uniqueId, string name, string baseUom, double baseQty, BOMStructureEnum bomStructure)
        {
            return AddComponent(uniqueId, XRefTypeEnum.Internal, -1, name, ComponentTypeEnum.Standard,
                                baseUom, baseQty, bomStructure);
        }

        /// <summary>
        /// AddInternalVirtualComponent:  Add an internal Virtual component to a BOM.
        /// </summary>
        /// <param name="uniqueId">The unique ID of the component.</param>
        /// <param name="name">The name of the component.</param>
        /// <param name="baseUom">The Unit of Measure of the component.</param>
        /// <param name="baseQty">The Base Quantity of the component.</param>
        /// <param name="bomStructure">The BOMStructureEnum value of the component.</param>
        /// <returns>The new component ID.</returns>
        protected long AddInternalVirtualComponent(string uniqueId, string name, string baseUom, double baseQty, BOMStructureEnum bomStructure)
        {
            return AddComponent(uniqueId, XRefTypeEnum.Internal, -1, name, ComponentTypeEnum.Virtual,
                                baseUom, baseQty, bomStructure);
        }
    }
}
