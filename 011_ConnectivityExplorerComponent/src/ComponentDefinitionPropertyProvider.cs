/*
 * Supplies grid properties for component definitions on top of the product component provider. It
 * adds one relative-path definition to the base set. After the base provider has filled the rest,
 * it fills that property for each component with the component's definition full path. It replaces
 * the data tip with a resource text when a component's primary file version matches the one on the
 * Component property, which the caller sets beforehand. The grid state type it reports is
 * ComponentDefinitionGridState.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Proxies.Component;
using Connectivity.Services.Document;
using Connectivity.Services.Component;
using Connectivity.Explorer.Document;

namespace Connectivity.Explorer.Component
{
    public class ComponentDefinitionPropertyProvider : ProductComponentPropertyProvider
    {
        /// <summary>
        /// Key of the added relative-path property. ComponentDefinitionGridState uses the same
        /// constant for its first column, so changing it here changes both.
        /// </summary>
        public const string PROP_RELATIVEPATH_DEF_KEY = "RelativePath!3CC4ADF3-1F1B-4b53-99E2-7D75D55C23D7!string";
        public const long PROP_RELATIVEPATH_DEF_ID = -897;

        private ProductComponent m_component;

        public ComponentDefinitionPropertyProvider(string name)
            : base(Resource.allComponentDefinitionFields)
        {
        }

        /// <summary>
        /// The context argument is not consulted; every context gets the same grid state type.
        /// </summary>
        public override Type GetPersistentGridStateType(string context)
        {
            return typeof(ComponentDefinitionGridState);
        }

        public override PropertyDefinitions LoadDefinitions()
        {
            // The base definitions come first, and the relative-path definition is appended after
            // them with the document as its source.
            PropertyDefinitions pd = base.LoadDefinitions();

            PropertyDefinition prop = null;
            prop = new PropertyDefinition(
                PROP_RELATIVEPATH_DEF_ID,
                PROP_RELATIVEPATH_DEF_KEY,
                CompUtilities.ResourceUtil.GetString("relativePath"),
                "string");
            prop.Source = PropertyDefinition.PropertyDefinitionSource.Document;
            pd.Add(prop);

            return pd;
        }

        public override PropertyDefinitions LoadDefinitions(PropertyDefinition.PropertyDefinitionSource source)
        {
            throw new NotImplementedException("LoadDefinitions by Source is not yet implemented for this provider");
        }

        public override void GetExplorerObjectProperties(IEnumerable explorerObjects, IEnumerable properties, Hashtable results)
        {
            // The base call fills results first. The loop below then overwrites only the
            // relative-path entry in each object's table, leaving every other key as the base set
            // it. It expects results to already hold a Hashtable for each object.
            base.GetExplorerObjectProperties(explorerObjects, properties, results);

            foreach (IExplorerObject ieo in explorerObjects)
            {
                Hashtable table = results[ieo] as Hashtable;

                foreach (PropertyDefinition propDef in properties)
                {
                    ProductComponent component = ieo as ProductComponent;

                    switch (propDef.Key)
                    {
                        case PROP_RELATIVEPATH_DEF_KEY:
                            {
                                component = ieo as ProductComponent;
                                table[propDef.Key] = component.DefinitionFullPath;
                            }
                            break;
                    }
                }
            }
        }

        public override string GetDataTip(IExplorerObject explorerObject, PropertyDefinition propDef, object currentCellValue, string strCurrentValue)
        {
            string strResult = base.GetDataTip(explorerObject, propDef, currentCellValue, strCurrentValue);
            // The base tip is kept unless the key is the relative path and the component's primary
            // file version equals the definition file version of the Component property. In that
            // case a resource string replaces it.
            ProductComponent component = explorerObject as ProductComponent;

            switch (propDef.Key)
            {
                case PROP_RELATIVEPATH_DEF_KEY:
                    if (component.PrimaryFileVersion.Equals(Component.DefinitionFileVersion))
                    {
                        strResult = CompUtilities.ResourceUtil.GetString("fileRelatetoComponent");
                    }
                    break;
            }

            return strResult;
        }

        public override Image GetPropertyHeaderImage(PropertyDefinition propDef)
        {
            return base.GetPropertyHeaderImage(propDef);
        }

        public ProductComponent Component
        {
            get { return m_component; }
            set { m_component = value; }
        }
    }
}
