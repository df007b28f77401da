/*
 * Adapts component property definitions to the property-management interface. GetInitialData wraps
 * every definition returned by Components.GetAllPropertyDefinitionsExtended in a
 * ComponentPropertyManagementPropertyDefinition and supplies no groups. ProcessChanges later
 * receives those same wrappers and writes their edited display names back by id through
 * Components.SetPropertyDefinitionDisplayName. It then raises the static
 * ComponentPropertiesChanged event. Merge, item states, usage counts and group creation are
 * reported as unsupported.
 */
namespace Connectivity.Explorer.Component
{
    using Connectivity.Explorer.Document;
    using System;
    using System.Collections;
    using System.Collections.Generic;

    internal class ComponentPropertyManagementController : IPropertyManagementController
    {
        /// <summary>
        /// Static, so subscribers hear about changes made through any controller instance. It is
        /// raised only after ProcessChanges has applied at least one display name.
        /// </summary>
        public static event ComponentPropertiesChangedDelegate ComponentPropertiesChanged;

        string IPropertyManagementController.SourceName
        {
            get
            {
                return CompUtilities.ResourceUtil.GetString("compSource");
            }
        }

        bool IPropertyManagementController.SupportsMerge
        {
            get
            {
                return false;
            }
        }

        bool IPropertyManagementController.SupportsItemStates
        {
            get
            {
                return false;
            }
        }

        bool IPropertyManagementController.SupportsUsageCount
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Only changedProps is read here: the group lists and the voided and unvoided lists are
        /// accepted but not applied. Returns true exactly when changedProps held at least one
        /// entry.
        /// </summary>
        bool IPropertyManagementController.ProcessChanges(List<IPropertyManagementPropGroup> deletedGroups, List<IPropertyManagementPropGroup> newGroups, List<IPropertyManagementPropGroup> updatedGroups, List<IPropertyManagementPropDef> voidedProps, List<IPropertyManagementPropDef> unvoidedProps, List<IPropertyManagementPropDef> changedProps)
        {
            bool changed = false;
            if (changedProps.Count > 0)
            {
                // The foreach casts each entry, so every item must be a
                // ComponentPropertyManagementPropertyDefinition, as GetInitialData produces; any
                // other implementation throws InvalidCastException.
                foreach (ComponentPropertyManagementPropertyDefinition definition in changedProps)
                {
                    // The name comes from the wrapped definition, which the wrapper's DisplayName
                    // setter has already modified, so the edited value is sent together with the
                    // definition's Id.
                    Components.SetPropertyDefinitionDisplayName(definition.PropDef.Id, definition.PropDef.DisplayName);
                    changed = true;
                }
            }
            if (changed && (ComponentPropertiesChanged != null))
            {
                ComponentPropertiesChanged(this);
            }
            return changed;
        }

        /// <summary>
        /// Groups are not supported, so no group is ever created; GetInitialData likewise hands out
        /// a null group list.
        /// </summary>
        IPropertyManagementPropGroup IPropertyManagementController.CreateGroup(string name, string dataType)
        {
            return null;
        }

        bool IPropertyManagementController.IsPropertyVoided(IPropertyManagementPropDef propDef)
        {
            ComponentPropertyManagementPropertyDefinition definition = propDef as ComponentPropertyManagementPropertyDefinition;
            // A definition counts as voided only when its wrapped State equals StateEnum.Void.
            return (definition.PropDef.State == Connectivity.Services.Component.Component.Property.Definition.StateEnum.Void);
        }

        bool IPropertyManagementController.IsStateVoided(int state)
        {
            return (state == ((int) Connectivity.Services.Component.Component.Property.Definition.StateEnum.Void));
        }

        int IPropertyManagementController.VoidedStateValue
        {
            get
            {
                return 0;
            }
        }

        int IPropertyManagementController.InUseStateValue
        {
            get
            {
                return 1;
            }
        }

        void IPropertyManagementController.GetInitialData(out List<IPropertyManagementPropGroup> groupList, out List<IPropertyManagementPropDef> defList)
        {
            // Null rather than an empty list, because this source has no property groups.
            groupList = null;
            ArrayList definitions = Components.GetAllPropertyDefinitionsExtended();
            // Sized to the fetched count; one wrapper is added per definition, in the order the
            // service returned them.
            defList = new List<IPropertyManagementPropDef>(definitions.Count);
            foreach (Connectivity.Services.Component.Component.Property.Definition definition in definitions)
            {
                ComponentPropertyManagementPropertyDefinition propDef = new ComponentPropertyManagementPropertyDefinition(definition);
                defList.Add(propDef);
            }
        }

        public delegate void ComponentPropertiesChangedDelegate(object sender);
    }
}
