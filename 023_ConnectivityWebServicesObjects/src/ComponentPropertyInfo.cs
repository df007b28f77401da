/*
 * Carries component identities together with the properties and component attributes that belong
 * to them, as three XML arrays. These are filled from a server ComponentPropertyInfo. The type is
 * one-way: Set converts each server collection through the item type's ToArray, and there are no
 * getters and no way back to a server object.
 */
using System.Xml.Serialization;
using Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects {
    [XmlType("CompPropInfo")]
    
    public class ComponentPropertyInfo {
        [XmlArrayItem(ElementName = "CompIdentity")]
        [XmlArray(ElementName = "CompIdentArray")]
        
        public ComponentIdentity[] m_components;

        [XmlArrayItem(ElementName = "Prop")]
        [XmlArray(ElementName = "PropArray")]
        
        public BOMProperty[] m_properties;

        [XmlArrayItem(ElementName = "Attr")]
        [XmlArray(ElementName = "AttrArray")]
        
        public BOMComponentAttribute[] m_attributes;


        public ComponentPropertyInfo() {}

        /// <summary>
        /// The arrays are kept as given, with no copy and no null check.
        /// </summary>
        public ComponentPropertyInfo(
            ComponentIdentity[] components, 
            BOMProperty[] properties, 
            BOMComponentAttribute[] attributes
            ) {
            m_components = components;
            m_properties = properties;
            m_attributes = attributes;
        }

        public ComponentPropertyInfo(Connectivity.Document.Objects.ComponentPropertyInfo srvComponentPropertyInfo) {
            Set(srvComponentPropertyInfo);
        }

        /// <summary>
        /// A null source throws XmlSerializeException. Otherwise all three fields are replaced,
        /// each from its server collection.
        /// </summary>
        public void Set(Connectivity.Document.Objects.ComponentPropertyInfo srvComponentPropertyInfo) {
            if (srvComponentPropertyInfo == null) {
                throw new XmlSerializeException(typeof(Connectivity.Document.Objects.ComponentPropertyInfo));
            }

            m_components = ComponentIdentity.ToArray(srvComponentPropertyInfo.Components);
            m_properties = BOMProperty.ToArray(srvComponentPropertyInfo.Properties);
            m_attributes = BOMComponentAttribute.ToArray(srvComponentPropertyInfo.Attributes);
        }
    }
}
