/*
 * Wraps a component-service property definition so the property-management code can read and edit
 * it through IPropertyManagementPropDef. Each member forwards to the wrapped definition, so
 * setting DisplayName or State writes straight onto that definition. The controller later reads
 * PropDef to send edited display names back. State crosses the interface as an int and is
 * converted to and from the service enum by plain casts.
 */
namespace Connectivity.Explorer.Component
{
    using Connectivity.Explorer.Document;
    using Connectivity.Explorer.Framework;

    internal class ComponentPropertyManagementPropertyDefinition : IPropertyManagementPropDef
    {
        /// <summary>
        /// Set once in the constructor; every interface member reads or writes this object.
        /// </summary>
        private Connectivity.Services.Component.Component.Property.Definition m_propDef;

        public ComponentPropertyManagementPropertyDefinition(Connectivity.Services.Component.Component.Property.Definition propDef)
        {
            this.m_propDef = propDef;
        }

        string IPropertyManagementPropDef.GetPropertyDefinitionTypeName()
        {
            // Maps the definition's DataType string to a type name through PropertyUtils.
            return PropertyUtils.GetPropertyDefinitionTypeName(this.m_propDef.DataType);
        }

        /// <summary>
        /// Lets ComponentPropertyManagementController reach the wrapped definition's Id and current
        /// DisplayName when it saves changes.
        /// </summary>
        public Connectivity.Services.Component.Component.Property.Definition PropDef
        {
            get
            {
                return this.m_propDef;
            }
        }

        string IPropertyManagementPropDef.DisplayName
        {
            get
            {
                return this.m_propDef.DisplayName;
            }
            set
            {
                this.m_propDef.DisplayName = value;
            }
        }

        string IPropertyManagementPropDef.ColumnName
        {
            get
            {
                return this.m_propDef.ColumnName;
            }
        }

        /// <summary>
        /// Exposes the enum's underlying integer. The setter casts without a range check, so an int
        /// that matches no StateEnum member is still stored.
        /// </summary>
        int IPropertyManagementPropDef.State
        {
            get
            {
                return (int) this.m_propDef.State;
            }
            set
            {
                this.m_propDef.State = (Connectivity.Services.Component.Component.Property.Definition.StateEnum) value;
            }
        }

        /// <summary>
        /// Read-only here: only DisplayName can be edited, while this keeps the name the definition
        /// had before.
        /// </summary>
        string IPropertyManagementPropDef.OriginalDisplayName
        {
            get
            {
                return this.m_propDef.OriginalDisplayName;
            }
        }

        string IPropertyManagementPropDef.DataType
        {
            get
            {
                return this.m_propDef.DataType;
            }
        }

        long IPropertyManagementPropDef.UsageCount
        {
            get
            {
                return this.m_propDef.UsageCount;
            }
        }

        bool IPropertyManagementPropDef.IsDefaultProperty
        {
            get
            {
                return this.m_propDef.IsDefaultProperty;
            }
        }
    }
}
