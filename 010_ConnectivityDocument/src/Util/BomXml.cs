/*
 * Converts bill-of-materials data between XML text and BOM object graphs. Incoming text goes
 * through CreateXmlFromString into MigrateBomXml, which reads the version from the root element's
 * namespace and applies embedded XSLT resources until the document is in the v3 layout.
 * CreateBomFromXmlString then walks that v3 document in one forward pass, sizing each item array
 * from its container's Count attribute through BoundedCount. The reverse path, CreateXmlFromBom,
 * builds a v3 document element by element and checks it against an embedded v3 schema, and
 * CreateXmlStringFromBom serializes it. All members are static and share only constant resource
 * names and namespace URIs.
 */
namespace Connectivity.Document.Util {
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Xml;
    using System.Xml.Schema;
    using System.Xml.XPath;
    using System.Xml.Xsl;

    using Connectivity.Core.Exceptions;
    using Connectivity.Document.Objects;


    /// <summary>
    /// Holds no instance state: each public method is called on the type, and each call creates its
    /// own documents, readers, transforms and schema collections, so separate calls share nothing
    /// but the constants declared below.
    /// </summary>
    public class BomXml {
        #region Private Static Constants

        // The Name of the Namespace used for reading BOMData from a file 
        private const string m_SchemaPrefix = "bom";

        /// <summary>
        /// Root namespace URIs of the two older layouts. MigrateBomXml compares the root element's
        /// NamespaceURI with them by exact string match, so a difference in case or in the trailing
        /// slash sends a document to the unknown-version branch, which throws.
        /// </summary>
        private const string UriUID_v1 = "http://AutodeskPLM/Schemas/Design/BOM/08/02/2004/";
        private const string UriUID_v2 = "http://AutodeskDM/Schemas/Design/BOM/10/01/2004/";

        /// <summary>
        /// Namespace of the current layout. Migration ends in it, the GUID XPath binds the bom
        /// prefix to it, and every element that CreateXmlFromBom creates is placed in it, so
        /// documents written here need no migration when read back.
        /// </summary>
        private const string UriUID_v3 = "http://AutodeskDM/Schemas/Design/BOM/07/27/2005/";
        private const string UriUID_v3_Prefix = "bom";

        // A constant containing the Xpath used to retrieve the UniqueId's from the BOM Xml
        private const string ComponentXPathStr = "/bom:BOMData//bom:Components//bom:Component//@UniqueId";

        private const string resourceNamespace = "Connectivity.Document.Util"; // Assembly Directory

        // The filename of the BOM v1 to v2 XSLT transformation
        private const string v1_TO_v2_TRANSFORM = "Connectivity.Document.Util.BOMData_v1_to_v2.xslt";

        // The filename of the BOM v2 XSD definition
        private const string v2_XSD = "Connectivity.Document.Util.BOMData_v2.xsd";

        // The filename of the BOM v2 to v3 XSLT transformation
        private const string v2_TO_v3_TRANSFORM = "Connectivity.Document.Util.BOMData_v2_to_v3.xslt";

        // The filename of the BOM v3 XSD definition
        private const string v3_XSD = "Connectivity.Document.Util.BOMData_v3.xsd";

        #endregion Private Static Constants

        #region Public Static Methods

        /// <summary>
        /// Parses BOM XML of any known version into a BOM object. The text is migrated to v3 with
        /// the GUID rewrite turned on (the second argument is true), then parsed again and streamed
        /// with an XmlNodeReader. Null input gives null. Malformed text or an unknown root
        /// namespace throws from MigrateBomXml before the try block, so that exception reaches the
        /// caller; a failure during the walk itself, such as a non-numeric id or a negative Count,
        /// is caught and the result is null.
        /// </summary>
        public static BOM CreateBomFromXmlString(string xml) {
            // Stays null unless the walk reaches the end and the BOM is constructed; a root with
            // the wrong name, a null migrated document and every caught exception all return this
            // null.
            BOM bom = null;

            // Return a Migrated BOM data xml - without reformatting the guids
            XmlDocument bomXmlDoc = BomXml.CreateXmlFromString(BomXml.MigrateBomXml(xml, true));

            // Null here when MigrateBomXml returned null, which happens for null input or when a
            // transform resource needed by a v1 or v2 document is absent from the assembly.
            if (bomXmlDoc != null) {
                try {
                    // The reader walks the already parsed document, so the migrated text is parsed
                    // twice in all: once inside MigrateBomXml and once by CreateXmlFromString just
                    // above.
                    XmlNodeReader reader = new XmlNodeReader(bomXmlDoc);
                    // Skips the XML declaration, comments, processing instructions and whitespace
                    // so the reader sits on the root element before its name is checked.
                    reader.MoveToContent();

                    // Name is the qualified name, so this matches only a root written without a
                    // prefix, which is how CreateXmlFromBom writes it; a root written as
                    // bom:BOMData fails the test and the method returns null. Every case label in
                    // the switch below matches qualified names in the same way.
                    if (reader.Name == "BOMData") {
                        // Each item list stays null until its container element supplies a Count.
                        // An item element met while its list is still null fails the null test in
                        // its case and is skipped.
                        BOMComponent[] components = null;
                        BOMInstance[] instances = null;
                        BOMProperty[] properties = null;
                        BOMComponentAttribute[] componentAttributes = null;
                        BOMScheme[] schemes = null;
                        BOMSchemeOccurrence[] schemeOccurrences = null;
                        BOMReferenceDesignator[] referenceDesignators = null;
                        BOMReferenceDesignatorAttribute[] referenceDesignatorAttributes = null;
                        BOMComponentReferenceDesignator[] componentReferenceDesignators = null;

                        // Each pair is a capacity, taken from the container's bounded Count, and a
                        // write cursor into the array. An item is stored only while cursor <
                        // capacity, so surplus items are dropped instead of running past the end
                        // of the array.
                        int componentCount = 0;
                        int currentComponent = 0;

                        int instanceCount = 0;
                        int currentInstance = 0;

                        int propertyCount = 0;
                        int currentProperty = 0;

                        int componentAttributeCount = 0;
                        int currentComponentAttribute = 0;

                        int schemeCount = 0;
                        int currentScheme = 0;

                        int schemeOccurrenceCount = 0;
                        int currentSchemeOccurrence = 0;

                        int referenceDesignatorCount = 0;
                        int currentReferenceDesignator = 0;

                        int referenceDesignatorAttributeCount = 0;
                        int currentReferenceDesignatorAttribute = 0;

                        int componentReferenceDesignatorCount = 0;
                        int currentComponentReferenceDesignator = 0;

                        // Single forward pass over every node after the root's start tag.
                        // Containers and items are told apart only by their names, not by where
                        // they sit, so an item element nested anywhere below the root is taken
                        // into its list once that list exists.
                        while (reader.Read()) {
                            // Exit conditions
                            if (reader.Name == "BOMData" && reader.NodeType == System.Xml.XmlNodeType.EndElement) {
                                // Stops at the root's closing tag, so nothing after it is read.
                                // The name check alone is not enough, because the root's start tag
                                // carries the same name.
                                break;
                            }

                            // We want to process all elements, but ignore the closing elements
                            if (reader.NodeType != System.Xml.XmlNodeType.EndElement) {
                                // Element names select the list. Text and whitespace nodes have
                                // empty or non-matching names, and unknown elements match no
                                // label, so all of them fall through the switch and are ignored.
                                switch (reader.Name){
                                    case "Component":
                                        // Example: with Components Count="2" and three Component
                                        // elements, componentCount is 2, so the third element
                                        // fails this test and is dropped. HasAttributes keeps a
                                        // bare Component element from adding an entry made
                                        // entirely of defaults.
                                        if (currentComponent < componentCount && components != null && reader.HasAttributes) {
                                            // These starting values are what the new BOMComponent
                                            // receives for any attribute that is absent.
                                            // CreateXmlFromBom leaves out Name, BaseUOM, BaseQty,
                                            // BOMStructure and ComponentType on external
                                            // components, so those read back as "", "", -1, Normal
                                            // and Part.
                                            long compId = -1;
                                            string uniqueId = "";

                                            BOMComponent.XRefTypeEnum xRefType = BOMComponent.XRefTypeEnum.Internal;
                                            long xRefId = -1;
                                            string name = "";

                                            BOMComponent.ComponentTypeEnum componentType = BOMComponent.ComponentTypeEnum.Part;
                                            string baseUOM = "";
                                            double baseQty = -1;
                                            BOMComponent.BOMStructureEnum bomStructure = BOMComponent.BOMStructureEnum.Normal;

                                            // Attributes are visited by index, so their order in
                                            // the element does not matter, and an attribute with
                                            // no label is passed over. Standing on an attribute
                                            // does not disturb the outer loop: the next Read moves
                                            // on to the node after this element's start tag.
                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);

                                                switch (reader.Name) {
                                                    case "CompId":
                                                        // long.Parse uses the current culture. Text that is
                                                        // not an integer, or one past long range, throws,
                                                        // and through the catch at the end of the method the
                                                        // whole result becomes null, not just this
                                                        // component.
                                                        compId = long.Parse(reader.Value);
                                                        break;
                                                    case "UniqueId":
                                                        uniqueId = reader.Value;
                                                        break;
                                                    case "XRefType":
                                                        // Enum labels are compared after lower-casing, so
                                                        // "External" and "external" both match. A value with
                                                        // no label, or an empty one, leaves the default set
                                                        // above instead of failing.
                                                        switch (reader.Value.ToLower()) {
                                                            case "internal":
                                                                xRefType = BOMComponent.XRefTypeEnum.Internal;
                                                                break;
                                                            case "external":
                                                                xRefType = BOMComponent.XRefTypeEnum.External;
                                                                break;
                                                        }
                                                        break;
                                                    case "XRefId":
                                                        xRefId = long.Parse(reader.Value);
                                                        break;
                                                    case "Name":
                                                        name = reader.Value;
                                                        break;
                                                    case "ComponentType":
                                                        switch (reader.Value.ToLower()) {
                                                            case "assembly":
                                                                componentType = BOMComponent.ComponentTypeEnum.Assembly;
                                                                break;
                                                            case "part":
                                                                componentType = BOMComponent.ComponentTypeEnum.Part;
                                                                break;
                                                            case "virtual":
                                                                componentType = BOMComponent.ComponentTypeEnum.Virtual;
                                                                break;
                                                            case "standard":
                                                                componentType = BOMComponent.ComponentTypeEnum.Standard;
                                                                break;
                                                        }
                                                        break;
                                                    case "BaseUOM":
                                                        baseUOM = reader.Value;
                                                        break;
                                                    case "BaseQty":
                                                        // The invariant culture fixes the decimal separator
                                                        // as a point: "2.5" reads as 2.5 even where the
                                                        // current culture uses a comma, which matches the
                                                        // way CreateXmlFromBom writes BaseQty.
                                                        baseQty = double.Parse(reader.Value, NumberFormatInfo.InvariantInfo);
                                                        break;
                                                    case "BOMStructure":
                                                        switch (reader.Value.ToLower()) {
                                                            case "normal":
                                                                bomStructure = BOMComponent.BOMStructureEnum.Normal;
                                                                break;
                                                            // Matched in this spelling, which is also the
                                                            // spelling CreateXmlFromBom writes, so the value
                                                            // round-trips.
                                                            case "inseperable":
                                                                bomStructure = BOMComponent.BOMStructureEnum.Inseperable;
                                                                break;
                                                            case "purchased":
                                                                bomStructure = BOMComponent.BOMStructureEnum.Purchased;
                                                                break;
                                                            case "phantom":
                                                                bomStructure = BOMComponent.BOMStructureEnum.Phantom;
                                                                break;
                                                            case "reference":
                                                                bomStructure = BOMComponent.BOMStructureEnum.Reference;
                                                                break;
                                                            // The writer emits "dynamicPhantom" with a capital
                                                            // P; lower-casing the value read here is what lets
                                                            // it match this label.
                                                            case "dynamicphantom":
                                                                bomStructure = BOMComponent.BOMStructureEnum.DynamicPhantom;
                                                                break;
                                                        }
                                                        break;
                                                }
                                            }
                                            // Post-increment stores at the cursor and then
                                            // advances it, so entries keep document order. Slots
                                            // stay null at the end of the array when fewer
                                            // Component elements with attributes arrive than the
                                            // bounded Count allows.
                                            components[currentComponent++] = new BOMComponent(compId, uniqueId, xRefType, xRefId, name, componentType, baseUOM, baseQty, bomStructure);
                                        }
                                        break;

                                    case "Instance":
                                        // Same guards as for components: a list must exist, the
                                        // cursor must be below capacity, and the element must
                                        // carry attributes.
                                        if (currentInstance < instanceCount && instances != null && reader.HasAttributes) {
                                            long instanceId = -1;
                                            long parentId = -1;
                                            long childId = -1;
                                            // Default is kept when BOMStructureOverride is absent,
                                            // which is how CreateXmlFromBom writes a Default
                                            // override. This switch has no dynamicphantom label,
                                            // so that value also stays Default.
                                            BOMInstance.BOMStructureOverrideEnum bomStructureOverride = BOMInstance.BOMStructureOverrideEnum.Default;
                                            // Quantity is parsed as an int, unlike the long ids; a
                                            // value past int range throws OverflowException and
                                            // the method returns null.
                                            int quantity = 0;
                                            // Minus one marks an absent override. The writer emits
                                            // QuantityOverride only when the value is above -1, so
                                            // every override at or below -1 reads back as exactly
                                            // -1.
                                            double quantityOverride = -1;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);

                                                switch (reader.Name){
                                                    case "InstanceId":
                                                        instanceId = long.Parse(reader.Value);
                                                        break;
                                                    case "ParentId":
                                                        parentId = long.Parse(reader.Value);
                                                        break;
                                                    case "ChildId":
                                                        childId = long.Parse(reader.Value);
                                                        break;
                                                    case "Quantity":
                                                        quantity = int.Parse(reader.Value);
                                                        break;
                                                    case "BOMStructureOverride":
                                                        switch (reader.Value.ToLower()) {
                                                            case "normal":
                                                                bomStructureOverride = BOMInstance.BOMStructureOverrideEnum.Normal;
                                                                break;
                                                            case "inseperable":
                                                                bomStructureOverride = BOMInstance.BOMStructureOverrideEnum.Inseperable;
                                                                break;
                                                            case "purchased":
                                                                bomStructureOverride = BOMInstance.BOMStructureOverrideEnum.Purchased;
                                                                break;
                                                            case "phantom":
                                                                bomStructureOverride = BOMInstance.BOMStructureOverrideEnum.Phantom;
                                                                break;
                                                            case "reference":
                                                                bomStructureOverride = BOMInstance.BOMStructureOverrideEnum.Reference;
                                                                break;
                                                        }
                                                        break;
                                                    case "QuantityOverride":
                                                        quantityOverride = double.Parse(reader.Value, NumberFormatInfo.InvariantInfo);
                                                        break;
                                                }
                                            }

                                            // Stored in document order, like components; the
                                            // parent and child ids are kept as plain numbers and
                                            // not checked against any component list.
                                            instances[currentInstance++] = new BOMInstance(instanceId, parentId, childId, bomStructureOverride, quantity, quantityOverride);

                                        }
                                        break;

                                    case "Property":
                                        // Same guards as for components, applied to the Properties
                                        // list.
                                        if (currentProperty < propertyCount && properties != null && reader.HasAttributes) {
                                            long propertyId = -1;
                                            // String fields start as null here, unlike the empty
                                            // strings used for components, so an absent PropSetId,
                                            // PropId, Name or DisplayName reaches the BOMProperty
                                            // constructor as null.
                                            string propSetId = null;
                                            string propId = null;
                                            string name = null;
                                            string displayName = null;
                                            // Text is the fallback both for a missing Type
                                            // attribute and for a value matching none of the four
                                            // labels.
                                            BOMProperty.PropertyTypeEnum type = BOMProperty.PropertyTypeEnum.Text;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);

                                                switch (reader.Name) {
                                                    case "PropertyId":
                                                        propertyId = long.Parse(reader.Value);
                                                        break;
                                                    case "PropSetId":
                                                        propSetId = reader.Value;
                                                        break;
                                                    case "PropId":
                                                        propId = reader.Value;
                                                        break;
                                                    case "Name":
                                                        name = reader.Value;
                                                        break;
                                                    case "DisplayName":
                                                        displayName = reader.Value;
                                                        break;
                                                    case "Type":
                                                        switch (reader.Value.ToLower()) {
                                                            case "boolean":
                                                                type = BOMProperty.PropertyTypeEnum.Boolean;
                                                                break;
                                                            case "date":
                                                                type = BOMProperty.PropertyTypeEnum.Date;
                                                                break;
                                                            case "number":
                                                                type = BOMProperty.PropertyTypeEnum.Number;
                                                                break;
                                                            case "text":
                                                                type = BOMProperty.PropertyTypeEnum.Text;
                                                                break;
                                                        }
                                                        break;
                                                }
                                            }

                                            // Property ids are kept exactly as read; whether
                                            // component attributes that point to them find a match
                                            // is not checked here.
                                            properties[currentProperty++] = new BOMProperty(propertyId, propSetId, propId, name, displayName, type);
                                        }
                                        break;

                                    case "ComponentAttribute":
                                        // Same guards as for components, applied to the
                                        // ComponentAttributes list.
                                        if (currentComponentAttribute < componentAttributeCount && componentAttributes != null && reader.HasAttributes) {
                                            long componentAttributeId = -1;
                                            long compId = -1;
                                            long propertyId = -1;
                                            // Value keeps its text exactly as read; no conversion
                                            // takes place, even when the referenced property
                                            // declares a Boolean, Date or Number type.
                                            string attrValue = null;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);
                                                switch (reader.Name) {
                                                    case "ComponentAttributeId":
                                                        componentAttributeId = long.Parse(reader.Value);
                                                        break;
                                                    case "CompId":
                                                        compId = long.Parse(reader.Value);
                                                        break;
                                                    case "PropertyId":
                                                        propertyId = long.Parse(reader.Value);
                                                        break;
                                                    case "Value":
                                                        attrValue = reader.Value;
                                                        break;
                                                }
                                            }

                                            // CompId and PropertyId are stored as given, so an
                                            // attribute that points to a component or property
                                            // missing from the document is still kept.
                                            componentAttributes[currentComponentAttribute++] = new BOMComponentAttribute(componentAttributeId, compId, propertyId, attrValue);
                                        }
                                        break;

                                    case "Scheme":
                                        // Same guards as for components, applied to the Schemes
                                        // list.
                                        if (currentScheme < schemeCount && schemes != null && reader.HasAttributes) {
                                            // SchemeId is an int, unlike the long ids of the other
                                            // items, so int.Parse rejects values past int range
                                            // and the result becomes null.
                                            int schemeId = -1;
                                            BOMScheme.SchemeTypeEnum schemeType = BOMScheme.SchemeTypeEnum.Structured;
                                            long rootCompId = -1;
                                            // The three flags start as false, so an absent flag
                                            // attribute reads as false.
                                            bool inseperableAsPart = false;
                                            bool inseperablePromotesPurchased = false;
                                            bool purchasedAsPart = false;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);
                                                switch (reader.Name) {
                                                    case "SchemeId":
                                                        schemeId = int.Parse(reader.Value);
                                                        break;
                                                    case "SchemeType":
                                                        switch (reader.Value.ToLower()) {
                                                            // Matches the writer's "PartsOnly" once lower-cased;
                                                            // Structured remains the default for a missing or
                                                            // unknown SchemeType.
                                                            case "partsonly":
                                                                schemeType = BOMScheme.SchemeTypeEnum.PartsOnly;
                                                                break;
                                                            case "structured":
                                                                schemeType = BOMScheme.SchemeTypeEnum.Structured;
                                                                break;
                                                        }
                                                        break;
                                                    case "RootCompId":
                                                        rootCompId = long.Parse(reader.Value);
                                                        break;
                                                    case "InseperableAsPart":
                                                        // bool.Parse ignores case, so both the lower-case
                                                        // text the writer produces and "True" parse; other
                                                        // text such as "1" or "yes" throws and makes the
                                                        // whole result null.
                                                        inseperableAsPart = bool.Parse(reader.Value);
                                                        break;
                                                    case "InseperablePromotesPurchased":
                                                        inseperablePromotesPurchased = bool.Parse(reader.Value);
                                                        break;
                                                    case "PurchasedAsPart":
                                                        purchasedAsPart = bool.Parse(reader.Value);
                                                        break;
                                                }
                                            }


                                            // Stored in document order; RootCompId is kept as a
                                            // plain number and not checked against the component
                                            // list.
                                            schemes[currentScheme++] = new BOMScheme(schemeId, schemeType, rootCompId, inseperableAsPart, inseperablePromotesPurchased, purchasedAsPart);
                                        }
                                        break;
                                    case "SchemeOccurrence":
                                        // Same guards as for components, applied to the
                                        // SchemeOccurrences list.
                                        if (currentSchemeOccurrence < schemeOccurrenceCount && schemeOccurrences != null && reader.HasAttributes) {
                                            long schemeOccurrenceId = -1;
                                            int schemeId = -1;
                                            // ParentOccurrenceId, Order and Depth start as -1, and
                                            // DetailId as null, so each absent attribute keeps
                                            // these values.
                                            long parentOccurrenceId = -1;
                                            long compId = -1;
                                            int order = -1;
                                            string detailId = null;
                                            int depth = -1;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);

                                                switch (reader.Name) {
                                                    case "SchemeOccurrenceId":
                                                        schemeOccurrenceId = long.Parse(reader.Value);
                                                        break;
                                                    case "SchemeId":
                                                        schemeId = int.Parse(reader.Value);
                                                        break;
                                                    case "ParentOccurrenceId":
                                                        parentOccurrenceId = long.Parse(reader.Value);
                                                        break;
                                                    case "CompId":
                                                        compId = long.Parse(reader.Value);
                                                        break;
                                                    case "Order":
                                                        order = int.Parse(reader.Value);
                                                        break;
                                                    case "DetailId":
                                                        detailId = reader.Value;
                                                        break;
                                                    case "Depth":
                                                        depth = int.Parse(reader.Value);
                                                        break;
                                                }
                                            }

                                            // Occurrences are kept as a flat list; the parent link
                                            // is carried as an id only and no tree is built from
                                            // it here.
                                            schemeOccurrences[currentSchemeOccurrence++] = new BOMSchemeOccurrence(schemeOccurrenceId, schemeId, parentOccurrenceId, compId, order, detailId, depth);
                                        }
                                        break;

                                    case "ReferenceDesignator":
                                        // Same guards as for components, applied to the
                                        // ReferenceDesignators list.
                                        if (currentReferenceDesignator < referenceDesignatorCount && referenceDesignators != null && reader.HasAttributes) {
                                            long referenceDesignatorId = -1;
                                            // Tag, Location and Installation start as null and
                                            // stay null when their attribute is absent.
                                            string tag = null;
                                            string location = null;
                                            string installation = null;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);
                                                switch (reader.Name) {
                                                    case "ReferenceDesignatorId":
                                                        referenceDesignatorId = long.Parse(reader.Value);
                                                        break;
                                                    case "Tag":
                                                        tag = reader.Value;
                                                        break;
                                                    case "Location":
                                                        location = reader.Value;
                                                        break;
                                                    case "Installation":
                                                        installation = reader.Value;
                                                        break;
                                                }
                                            }

                                            // Stored in document order, with the id parsed as a
                                            // long.
                                            referenceDesignators[currentReferenceDesignator++] = new BOMReferenceDesignator(referenceDesignatorId, tag, location, installation);
                                        }
                                        break;
                                    case "ReferenceDesignatorAttribute":
                                        // Same guards as for components, applied to the
                                        // ReferenceDesignatorAttributes list.
                                        if (currentReferenceDesignatorAttribute < referenceDesignatorAttributeCount && referenceDesignatorAttributes != null && reader.HasAttributes) {
                                            long referenceDesignatorAttributeId = -1;
                                            long referenceDesignatorId = -1;
                                            long propertyId = -1;
                                            string attrValue = null;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);
                                                switch (reader.Name) {
                                                    case "ReferenceDesignatorAttributeId":
                                                        referenceDesignatorAttributeId = long.Parse(reader.Value);
                                                        break;
                                                    case "ReferenceDesignatorId":
                                                        referenceDesignatorId = long.Parse(reader.Value);
                                                        break;
                                                    case "PropertyId":
                                                        propertyId = long.Parse(reader.Value);
                                                        break;
                                                    case "Value":
                                                        attrValue = reader.Value;
                                                        break;
                                                }
                                            }

                                            // Stored as given; the designator and property ids are
                                            // not checked against the lists read elsewhere in the
                                            // pass.
                                            referenceDesignatorAttributes[currentReferenceDesignatorAttribute++] = new BOMReferenceDesignatorAttribute(referenceDesignatorAttributeId, referenceDesignatorId, propertyId, attrValue);
                                        }
                                        break;
                                    case "ComponentReferenceDesignator":
                                        // Same guards as for components, applied to the
                                        // ComponentReferenceDesignators list.
                                        if (currentComponentReferenceDesignator < componentReferenceDesignatorCount && componentReferenceDesignators != null && reader.HasAttributes) {
                                            long compRefDesignatorId = -1;
                                            long compId = -1;
                                            long referenceDesignatorId = -1;
                                            // This Count is an attribute of each item and is read
                                            // as that item's own number, starting at -1 when
                                            // absent. It is separate from the Count on the
                                            // ComponentReferenceDesignators container, which sizes
                                            // the list.
                                            int count = -1;

                                            for (int i = 0; i < reader.AttributeCount; i++) {
                                                reader.MoveToAttribute(i);
                                                switch (reader.Name) {
                                                    case "ComponentReferenceDesignatorId":
                                                        compRefDesignatorId = long.Parse(reader.Value);
                                                        break;
                                                    case "CompId":
                                                        compId = long.Parse(reader.Value);
                                                        break;
                                                    case "ReferenceDesignatorId":
                                                        referenceDesignatorId = long.Parse(reader.Value);
                                                        break;
                                                    case "Count":
                                                        count = int.Parse(reader.Value);
                                                        break;
                                                }
                                            }

                                            componentReferenceDesignators[currentComponentReferenceDesignator++] = new BOMComponentReferenceDesignator(compRefDesignatorId, compId, referenceDesignatorId, count);
                                        }
                                        break;

                                    // Container elements come before their items in document
                                    // order, so the list exists by the time its first item is met.
                                    case "Components":
                                        // MoveToAttribute places the reader on the Count attribute
                                        // and ReadAttributeValue on its text node, whose Value is
                                        // the count text. Without a Count attribute the list stays
                                        // null and every Component item is skipped.
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Example: Count="1000000" with 12 Component elements
                                            // in the document allocates 12 slots, not a million. A
                                            // non-numeric Count throws FormatException, and a
                                            // negative one makes the array allocation below throw;
                                            // either way the result is null.
                                            componentCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "Component");
                                            // A fresh array is allocated each time an element
                                            // named Components is met.
                                            components = new BOMComponent[componentCount];
                                        }
                                        break;
                                    case "Instances":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Bounded by the number of Instance elements anywhere
                                            // in the document, including ones outside an Instances
                                            // element.
                                            instanceCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "Instance");
                                            instances = new BOMInstance[instanceCount];
                                        }
                                        break;
                                    case "Properties":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Count="0" gives an empty array, which the BOM
                                            // receives in place of null.
                                            propertyCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "Property");
                                            properties = new BOMProperty[propertyCount];
                                        }
                                        break;
                                    case "ComponentAttributes":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Bounded by the number of ComponentAttribute elements
                                            // anywhere in the document.
                                            componentAttributeCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "ComponentAttribute");
                                            componentAttributes = new BOMComponentAttribute[componentAttributeCount];
                                        }
                                        break;
                                    case "Schemes":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Bounded by the number of Scheme elements; the
                                            // Schemes container itself is not counted, because the
                                            // tag name must match exactly.
                                            schemeCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "Scheme");
                                            schemes = new BOMScheme[schemeCount];
                                        }
                                        break;
                                    case "SchemeOccurrences":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Bounded by the number of SchemeOccurrence elements
                                            // anywhere in the document.
                                            schemeOccurrenceCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "SchemeOccurrence");
                                            schemeOccurrences = new BOMSchemeOccurrence[schemeOccurrenceCount];
                                        }
                                        break;
                                    case "ReferenceDesignators":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Bounded by the number of ReferenceDesignator
                                            // elements anywhere in the document.
                                            referenceDesignatorCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "ReferenceDesignator");
                                            referenceDesignators = new BOMReferenceDesignator[referenceDesignatorCount];
                                        }
                                        break;
                                    case "ReferenceDesignatorAttributes":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Bounded by the number of
                                            // ReferenceDesignatorAttribute elements anywhere in
                                            // the document.
                                            referenceDesignatorAttributeCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "ReferenceDesignatorAttribute");
                                            referenceDesignatorAttributes = new BOMReferenceDesignatorAttribute[referenceDesignatorAttributeCount];
                                        }
                                        break;
                                    case "ComponentReferenceDesignators":
                                        if (reader.MoveToAttribute("Count") && reader.ReadAttributeValue() && reader.Value != null) {
                                            // Bounded by the number of
                                            // ComponentReferenceDesignator elements anywhere in
                                            // the document.
                                            componentReferenceDesignatorCount = BomXml.BoundedCount(bomXmlDoc, reader.Value, "ComponentReferenceDesignator");
                                            componentReferenceDesignators = new BOMComponentReferenceDesignator[componentReferenceDesignatorCount];
                                        }
                                        break;
                                }
                            }
                        }
                        // Lists whose container never appeared are passed as null, while declared
                        // lists are passed as arrays that may end in null slots.
                        bom = new BOM(components, instances, properties, componentAttributes, schemes, schemeOccurrences, referenceDesignators, referenceDesignatorAttributes, componentReferenceDesignators);
                    }
                } catch (Exception) {
                }
            }
            // Null for a missing migrated document, a root with another name or a caught
            // exception; otherwise the fully built BOM.
            return bom;
        }

        /// <summary>
        /// Brings BOM XML of any known version up to the v3 layout and returns it as text. The
        /// version comes from the root element's namespace: v3 passes through, v2 gets one
        /// transform and v1 gets two in sequence. Null input gives null, as does a needed transform
        /// resource that is absent; an unknown namespace throws DocumentException with
        /// BOMUnknownVersion, and malformed text throws from parsing. When reformatGuids is true,
        /// component UniqueId attributes that parse as GUIDs are rewritten in hyphenated form.
        /// </summary>
        public static string MigrateBomXml(string bomXml, bool reformatGuids) {
            // Stays null for null input; otherwise set to the final document text just before
            // returning.
            string migratedBomXml = null;

            // Both transform streams are opened from embedded resources up front, whether or not
            // the document needs them; a null stream means the named resource is not in this
            // assembly.
            Assembly executingAssembly = Assembly.GetExecutingAssembly();
            Stream v1_TO_v2_Transform = executingAssembly.GetManifestResourceStream(BomXml.v1_TO_v2_TRANSFORM);
            Stream v2_TO_v3_Transform = executingAssembly.GetManifestResourceStream(BomXml.v2_TO_v3_TRANSFORM);

            // Parsing happens here, outside any try block, so an XmlException from malformed text
            // goes straight to the caller.
            XmlDocument bomXmlDoc = BomXml.CreateXmlFromString(bomXml);

            // The document is null only for null input; any other input has either been parsed or
            // has already thrown.
            if (bomXmlDoc != null) { // Open and migrate the XML if applicable
                // The version is taken from the namespace of the document's root element. A
                // leading declaration or comment is not consulted.
                switch (bomXmlDoc.DocumentElement.NamespaceURI) {
                    // Already current: no transform is applied, only the optional GUID pass below.
                    case BomXml.UriUID_v3:
                        break;
                    // One step: the embedded v2-to-v3 stylesheet is loaded and applied to the
                    // whole document.
                    case BomXml.UriUID_v2:
                        if (v2_TO_v3_Transform != null) {
                            XmlTextReader reader = new XmlTextReader(v2_TO_v3_Transform);
                            XslTransform xslt = new XslTransform();

                            xslt.Load(reader);
                            // The null argument list passes no parameters to the stylesheet, and
                            // the output comes back as a reader over nodes, not as a document.
                            XmlReader results = xslt.Transform(bomXmlDoc, null);

                            // Moves to the output's root element so that ReadOuterXml returns the
                            // whole transformed tree in one string.
                            results.MoveToContent();
                            // Reloads the same XmlDocument with the transformed text, so the GUID
                            // pass and OuterXml below work on the v3 result.
                            bomXmlDoc.LoadXml(results.ReadOuterXml());
                        } else {
                            // Without this stylesheet the document cannot reach v3, so null is
                            // returned and the GUID pass is skipped.
                            return null;
                        }
                        break;
                    // Two steps: the v1-to-v2 stylesheet runs first, and the second stylesheet,
                    // the same v2-to-v3 resource used above, is applied to its output.
                    case BomXml.UriUID_v1:
                        XslTransform v1_v2_xslt = new XslTransform();

                        if (v1_TO_v2_Transform != null){
                            XmlTextReader v1_v2_reader = new XmlTextReader(v1_TO_v2_Transform);

                            v1_v2_xslt.Load(v1_v2_reader);
                            // Same pattern as the v2 branch: load the stylesheet, transform with
                            // no parameters, read back the root element.
                            XmlReader v1_v2_results = v1_v2_xslt.Transform(bomXmlDoc, null);

                            v1_v2_results.MoveToContent();
                            // The intermediate v2 result replaces the document before the second
                            // transform reads it, so the second step sees only the first step's
                            // output.
                            bomXmlDoc.LoadXml(v1_v2_results.ReadOuterXml());

                            XslTransform v2_v3_xslt = new XslTransform();
                            if (v2_TO_v3_Transform != null) {
                                XmlTextReader v2_v3_reader = new XmlTextReader(v2_TO_v3_Transform);

                                v2_v3_xslt.Load(v2_v3_reader);
                                XmlReader v2_v3_results = v2_v3_xslt.Transform(bomXmlDoc, null);

                                v2_v3_results.MoveToContent();
                                // After this reload the document holds the v3 result, ready for
                                // the GUID pass.
                                bomXmlDoc.LoadXml(v2_v3_results.ReadOuterXml());
                            } else {
                                // A missing v2-to-v3 stylesheet yields null, so a document
                                // migrated only as far as v2 is never returned.
                                return null;
                            }
                        } else {
                            // A missing v1-to-v2 stylesheet yields null before any transform runs.
                            return null;
                        }
                        break;
                    default:
                        // Any other root namespace, including none at all, is rejected. This
                        // exception is not caught here and reaches callers such as
                        // CreateBomFromXmlString.
                        throw new DocumentException(DocServiceErrCodes.BOMUnknownVersion);
                }

                // Runs after migration for every known version, so the XPath can rely on the v3
                // namespace being in place.
                if (reformatGuids) {
                    // Reformat the GUID's from "d68cf70140b0495b99ee69ddab9550f3" to "d68cf701-40b0-495b-99ee-69ddab9550f3"
                    XmlNamespaceManager manager = new XmlNamespaceManager(bomXmlDoc.NameTable);
                    // Binds the bom prefix used in the XPath to the v3 URI; the prefix written in
                    // the document text does not matter, only the namespace does.
                    manager.AddNamespace("bom", UriUID_v3);
                    // Selects UniqueId attributes on Component elements, or their descendants,
                    // below a Components element under the BOMData root; UniqueId attributes
                    // elsewhere are left as they are.
                    XmlNodeList uniqueIds = bomXmlDoc.SelectNodes(BomXml.ComponentXPathStr, manager);

                    // Use a foreach loop to iterate the matching nodes.
                    foreach (XmlNode node in uniqueIds) {
                        // Each node is handled on its own: a value that does not parse as a GUID
                        // stays as it was, and the loop goes on to the next node.
                        try {
                            // The Guid constructor accepts the 32-digit form as well as hyphenated
                            // and braced forms, so hyphenated values come out in the same layout,
                            // braces are dropped and upper-case hex becomes lower case.
                            Guid guid = new Guid(node.Value);
                            // The converter yields the GUID's default string form: 36 characters
                            // of lower-case hex in hyphen-separated groups, without braces.
                            string guidStr = System.ComponentModel.TypeDescriptor.GetConverter(guid).ConvertToString(guid);
                            // Setting the attribute value changes the document in place, so the
                            // OuterXml read below carries the rewritten GUIDs.
                            node.Value = guidStr;
                        } catch {
                            // I'm sorry I couldn't be cast... I'll just ignore you and continue on my merry way....
                        }
                    }
                }

                // Return an XMLString represeting the file 
                migratedBomXml = bomXmlDoc.OuterXml;
            }
            // Null for null input or a missing stylesheet; otherwise the v3 text, with GUIDs
            // rewritten when requested.
            return migratedBomXml;
        }

        /// <summary>
        /// Parses text into an XmlDocument, or returns null for null input. Malformed text throws
        /// XmlException to the caller, since nothing here catches it.
        /// </summary>
        public static XmlDocument CreateXmlFromString(string xml) {
            XmlDocument xmlDoc = null;

            if (xml != null) {
                xmlDoc = new System.Xml.XmlDocument();
                // With no resolver, external entities or DTDs named in the text are not resolved,
                // so loading reads nothing beyond the given string.
                xmlDoc.XmlResolver = null;
                xmlDoc.LoadXml(xml);
            }
            return xmlDoc;
        }

        /// <summary>
        /// Serializes the result of CreateXmlFromBom. Gives null when no document was built (a null
        /// BOM, no components, or a missing schema resource) and lets the DocumentException from
        /// building or validation pass to the caller.
        /// </summary>
        public static string CreateXmlStringFromBom(BOM bom) {
            // Convert the BOM into an XML Document
            string bomXmlString = null;
            XmlDocument bomXml = CreateXmlFromBom(bom);

            if (bomXml != null) {
                // OuterXml is the whole document with no XML declaration, since none is added
                // while building it.
                bomXmlString = bomXml.OuterXml;
            }
            return bomXmlString;
        }

        /// <summary>
        /// Builds a v3 BOMData document from a BOM and validates it against the embedded v3 schema.
        /// Nine sections are written in a fixed order: Components, Instances, Properties,
        /// ComponentAttributes, Schemes, SchemeOccurrences, ReferenceDesignators,
        /// ReferenceDesignatorAttributes, ComponentReferenceDesignators. Each gets a Count equal to
        /// its array length, or 0 for a null array. A BOM without components gives null without
        /// validation, and any exception, a schema violation included, is wrapped in
        /// DocumentException with BOMProcessing.
        /// </summary>
        public static XmlDocument CreateXmlFromBom(BOM bom) {
            // Convert the BOM into an XML Document
            XmlDocument bomXml = null;

            try {
                // Components are required: with a null BOM or a null or empty Components array
                // nothing is built, bomXml stays null, validation is skipped and the method
                // returns null.
                if (bom != null && bom.Components != null && bom.Components.Length > 0) {
                    bomXml = new XmlDocument();
                    // Every element is created in the v3 namespace without a prefix, so the root's
                    // qualified name is plain BOMData, the name CreateBomFromXmlString checks for.
                    XmlElement bomData = bomXml.CreateElement("BOMData", UriUID_v3);
                    bomXml.AppendChild(bomData);

                    // Components Branch of the XML (mandatory)
                    int componentCount = bom.Components.Length;
                    XmlElement componentsE = bomXml.CreateElement("Components", UriUID_v3);
                    // Count always equals the number of Component children appended below, so
                    // BoundedCount on read-back returns it unchanged.
                    componentsE.SetAttribute("Count", componentCount.ToString());
                    bomData.AppendChild(componentsE);

                    for (int componentIndex = 0; componentIndex < componentCount; componentIndex++) {
                        XmlElement componentE = bomXml.CreateElement("Component", UriUID_v3);

                        // CompId, UniqueId and XRefId are written for every component, internal or
                        // external; the remaining attributes depend on XRefType.
                        componentE.SetAttribute("CompId", bom.Components[componentIndex].CompId.ToString());
                        componentE.SetAttribute("UniqueId", bom.Components[componentIndex].UniqueId);
                        componentE.SetAttribute("XRefId", bom.Components[componentIndex].XRefId.ToString());

                        // An XRefType outside the two labels writes no XRefType attribute, and the
                        // reader then falls back to Internal.
                        switch (bom.Components[componentIndex].XRefType) {
                            case BOMComponent.XRefTypeEnum.Internal:
                                componentE.SetAttribute("XRefType", "internal");
                                break;
                            case BOMComponent.XRefTypeEnum.External:
                                componentE.SetAttribute("XRefType", "external");
                                break;
                        }

                        //Some properties only have values for internal items
                        if (bom.Components[componentIndex].XRefType == BOMComponent.XRefTypeEnum.Internal) {
                            // External components get none of these five attributes, so on
                            // read-back they take the reader's defaults: "", "", -1, Normal and
                            // Part.
                            componentE.SetAttribute("Name", bom.Components[componentIndex].Name);
                            componentE.SetAttribute("BaseUOM", bom.Components[componentIndex].BaseUOM);
                            // The invariant culture writes a point as decimal separator: 2.5
                            // becomes "2.5" on any machine, which the invariant parse on read
                            // accepts.
                            componentE.SetAttribute("BaseQty", bom.Components[componentIndex].BaseQty.ToString(NumberFormatInfo.InvariantInfo));

                            switch (bom.Components[componentIndex].BOMStructure) {
                                case BOMComponent.BOMStructureEnum.Inseperable:
                                    componentE.SetAttribute("BOMStructure", "inseperable");
                                    break;
                                case BOMComponent.BOMStructureEnum.Normal:
                                    componentE.SetAttribute("BOMStructure", "normal");
                                    break;
                                case BOMComponent.BOMStructureEnum.Phantom:
                                    componentE.SetAttribute("BOMStructure", "phantom");
                                    break;
                                case BOMComponent.BOMStructureEnum.Purchased:
                                    componentE.SetAttribute("BOMStructure", "purchased");
                                    break;
                                case BOMComponent.BOMStructureEnum.Reference:
                                    componentE.SetAttribute("BOMStructure", "reference");
                                    break;
                                case BOMComponent.BOMStructureEnum.DynamicPhantom:
                                    // Written with a capital P; the reader lower-cases before
                                    // matching, so it still maps back to DynamicPhantom.
                                    componentE.SetAttribute("BOMStructure", "dynamicPhantom");
                                    break;
                            }

                            switch (bom.Components[componentIndex].ComponentType) {
                                case BOMComponent.ComponentTypeEnum.Assembly:
                                    componentE.SetAttribute("ComponentType", "assembly");
                                    break;
                                case BOMComponent.ComponentTypeEnum.Part:
                                    componentE.SetAttribute("ComponentType", "part");
                                    break;
                                case BOMComponent.ComponentTypeEnum.Virtual:
                                    componentE.SetAttribute("ComponentType", "virtual");
                                    break;
                                case BOMComponent.ComponentTypeEnum.Standard:
                                    componentE.SetAttribute("ComponentType", "standard");
                                    break;
                            }
                        }

                        componentsE.AppendChild(componentE);
                    }

                    // Instances Branch of the XML
                    int instanceCount = 0;
                    // A null Instances array still produces an Instances element with Count="0",
                    // so all nine sections are present in every document built here.
                    if (bom.Instances != null) {
                        instanceCount = bom.Instances.Length;
                    }
                    XmlElement instancesE = bomXml.CreateElement("Instances", UriUID_v3);
                    instancesE.SetAttribute("Count", instanceCount.ToString());
                    bomData.AppendChild(instancesE);

                    for (int instanceIndex = 0; instanceIndex < instanceCount; instanceIndex++) {
                        XmlElement instanceE = bomXml.CreateElement("Instance", UriUID_v3);
                        instanceE.SetAttribute("InstanceId", bom.Instances[instanceIndex].InstanceId.ToString());
                        instanceE.SetAttribute("ParentId", bom.Instances[instanceIndex].ParentId.ToString());
                        instanceE.SetAttribute("ChildId", bom.Instances[instanceIndex].ChildId.ToString());
                        // Quantity is an int, and the reader parses it back with int.Parse.
                        instanceE.SetAttribute("Quantity", bom.Instances[instanceIndex].Quantity.ToString());

                        switch (bom.Instances[instanceIndex].BOMStructureOverride) {
                            case BOMInstance.BOMStructureOverrideEnum.Inseperable:
                                instanceE.SetAttribute("BOMStructureOverride", "inseperable");
                                break;
                            case BOMInstance.BOMStructureOverrideEnum.Normal:
                                instanceE.SetAttribute("BOMStructureOverride", "normal");
                                break;
                            case BOMInstance.BOMStructureOverrideEnum.Phantom:
                                instanceE.SetAttribute("BOMStructureOverride", "phantom");
                                break;
                            case BOMInstance.BOMStructureOverrideEnum.Purchased:
                                instanceE.SetAttribute("BOMStructureOverride", "purchased");
                                break;
                            case BOMInstance.BOMStructureOverrideEnum.Reference:
                                instanceE.SetAttribute("BOMStructureOverride", "reference");
                                break;
                            // Default writes no attribute; the reader starts from Default, so
                            // leaving the attribute out is how Default round-trips.
                            case BOMInstance.BOMStructureOverrideEnum.Default:
                                break;
                        }

                        // Example: 0 and 2.5 are written; -1 is left out and reads back as -1, and
                        // so is -3, which also reads back as -1.
                        if (bom.Instances[instanceIndex].QuantityOverride > -1) {
                            instanceE.SetAttribute("QuantityOverride", bom.Instances[instanceIndex].QuantityOverride.ToString(NumberFormatInfo.InvariantInfo));
                        }

                        instancesE.AppendChild(instanceE);
                    }

                    // Properties Branch of the XML
                    int bomPropertyCount = 0;
                    // A null Properties array gives a Properties element with Count="0".
                    if (bom.Properties != null) {
                        bomPropertyCount = bom.Properties.Length;
                    }
                    XmlElement propertiesE = bomXml.CreateElement("Properties", UriUID_v3);
                    propertiesE.SetAttribute("Count", bomPropertyCount.ToString());
                    bomData.AppendChild(propertiesE);

                    for (int propertyIndex = 0; propertyIndex < bomPropertyCount; propertyIndex++) {
                        XmlElement propertyE = bomXml.CreateElement("Property", UriUID_v3);
                        propertyE.SetAttribute("PropertyId", bom.Properties[propertyIndex].PropertyId.ToString());
                        propertyE.SetAttribute("PropSetId", bom.Properties[propertyIndex].PropSetId);
                        propertyE.SetAttribute("PropId", bom.Properties[propertyIndex].PropId);
                        propertyE.SetAttribute("Name", bom.Properties[propertyIndex].Name);
                        propertyE.SetAttribute("DisplayName", bom.Properties[propertyIndex].DisplayName);

                        // Each defined property type gets a lower-case label, which the reader
                        // maps back after lower-casing its input.
                        switch (bom.Properties[propertyIndex].Type) {
                            case BOMProperty.PropertyTypeEnum.Boolean:
                                propertyE.SetAttribute("Type", "boolean");
                                break;
                            case BOMProperty.PropertyTypeEnum.Date:
                                propertyE.SetAttribute("Type", "date");
                                break;
                            case BOMProperty.PropertyTypeEnum.Number:
                                propertyE.SetAttribute("Type", "number");
                                break;
                            case BOMProperty.PropertyTypeEnum.Text:
                                propertyE.SetAttribute("Type", "text");
                                break;
                        }

                        propertiesE.AppendChild(propertyE);
                    }

                    // ComponentAttributes Branch of the XML
                    int bomComponentAttributeCount = 0;
                    // A null ComponentAttributes array gives an empty section with Count="0".
                    if (bom.ComponentAttributes != null) {
                        bomComponentAttributeCount = bom.ComponentAttributes.Length;
                    }
                    XmlElement componentAttributesE = bomXml.CreateElement("ComponentAttributes", UriUID_v3);
                    componentAttributesE.SetAttribute("Count", bomComponentAttributeCount.ToString());
                    bomData.AppendChild(componentAttributesE);

                    for (int componentAttributeIndex = 0; componentAttributeIndex < bomComponentAttributeCount; componentAttributeIndex++) {
                        XmlElement componentAttributeE = bomXml.CreateElement("ComponentAttribute", UriUID_v3);
                        componentAttributeE.SetAttribute("ComponentAttributeId", bom.ComponentAttributes[componentAttributeIndex].ComponentAttributeId.ToString());
                        componentAttributeE.SetAttribute("CompId", bom.ComponentAttributes[componentAttributeIndex].CompId.ToString());
                        componentAttributeE.SetAttribute("PropertyId", bom.ComponentAttributes[componentAttributeIndex].PropertyId.ToString());
                        // The value text is written as stored; no conversion according to the
                        // property's Type takes place.
                        componentAttributeE.SetAttribute("Value", bom.ComponentAttributes[componentAttributeIndex].Value);
                        componentAttributesE.AppendChild(componentAttributeE);
                    }

                    // Schemes Branch of the XML
                    int bomSchemeCount = 0;
                    // A null Schemes array gives an empty section with Count="0".
                    if (bom.Schemes != null) {
                        bomSchemeCount = bom.Schemes.Length;
                    }
                    // The Schemes container element, named without the E suffix the other
                    // container variables carry.
                    XmlElement schemes = bomXml.CreateElement("Schemes", UriUID_v3);
                    schemes.SetAttribute("Count", bomSchemeCount.ToString());
                    bomData.AppendChild(schemes);

                    for (int schemeIndex = 0; schemeIndex < bomSchemeCount; schemeIndex++) {
                        XmlElement schemeE = bomXml.CreateElement("Scheme", UriUID_v3);
                        schemeE.SetAttribute("SchemeId", bom.Schemes[schemeIndex].SchemeId.ToString());
                        schemeE.SetAttribute("RootCompId", bom.Schemes[schemeIndex].RootCompId.ToString());
                        // bool.ToString gives "True" or "False"; lower-casing turns these into
                        // "true" and "false", and bool.Parse on read accepts either case.
                        schemeE.SetAttribute("InseperableAsPart", bom.Schemes[schemeIndex].InseperableAsPart.ToString().ToLower());
                        schemeE.SetAttribute("InseperablePromotesPurchased", bom.Schemes[schemeIndex].InseperablePromotesPurchased.ToString().ToLower());
                        schemeE.SetAttribute("PurchasedAsPart", bom.Schemes[schemeIndex].PurchasedAsPart.ToString().ToLower());

                        switch (bom.Schemes[schemeIndex].SchemeType) {
                            case BOMScheme.SchemeTypeEnum.PartsOnly:
                                // SchemeType is written in mixed case, unlike the other enum
                                // labels; the reader lower-cases it before matching.
                                schemeE.SetAttribute("SchemeType", "PartsOnly");
                                break;
                            case BOMScheme.SchemeTypeEnum.Structured:
                                schemeE.SetAttribute("SchemeType", "Structured");
                                break;
                        }

                        schemes.AppendChild(schemeE);
                    }

                    // SchemeOccurrences Branch of the XML
                    int schemeOccurrenceCount = 0;
                    // A null SchemeOccurrences array gives an empty section with Count="0".
                    if (bom.SchemeOccurrences != null) {
                        schemeOccurrenceCount = bom.SchemeOccurrences.Length;
                    }
                    XmlElement schemeOccurrencesE = bomXml.CreateElement("SchemeOccurrences", UriUID_v3);
                    schemeOccurrencesE.SetAttribute("Count", schemeOccurrenceCount.ToString());
                    bomData.AppendChild(schemeOccurrencesE);

                    for (int schemeOccurrenceIndex = 0; schemeOccurrenceIndex < schemeOccurrenceCount; schemeOccurrenceIndex++) {
                        XmlElement schemeOccurrenceE = bomXml.CreateElement("SchemeOccurrence", UriUID_v3);
                        schemeOccurrenceE.SetAttribute("SchemeOccurrenceId", bom.SchemeOccurrences[schemeOccurrenceIndex].SchemeOccurrenceId.ToString());
                        schemeOccurrenceE.SetAttribute("SchemeId", bom.SchemeOccurrences[schemeOccurrenceIndex].SchemeId.ToString());
                        schemeOccurrenceE.SetAttribute("ParentOccurrenceId", bom.SchemeOccurrences[schemeOccurrenceIndex].ParentOccurrenceId.ToString());
                        schemeOccurrenceE.SetAttribute("CompId", bom.SchemeOccurrences[schemeOccurrenceIndex].CompId.ToString());
                        schemeOccurrenceE.SetAttribute("Order", bom.SchemeOccurrences[schemeOccurrenceIndex].Order.ToString());
                        // DetailId is the only string attribute in this element; the others are
                        // numbers written with ToString.
                        schemeOccurrenceE.SetAttribute("DetailId", bom.SchemeOccurrences[schemeOccurrenceIndex].DetailId);
                        schemeOccurrenceE.SetAttribute("Depth", bom.SchemeOccurrences[schemeOccurrenceIndex].Depth.ToString());

                        schemeOccurrencesE.AppendChild(schemeOccurrenceE);
                    }

                    // ReferenceDesignators Branch of the XML
                    int referenceDesignatorCount = 0;
                    // A null ReferenceDesignators array gives an empty section with Count="0".
                    if (bom.ReferenceDesignators != null) {
                        referenceDesignatorCount = bom.ReferenceDesignators.Length;
                    }
                    XmlElement referenceDesignatorsE = bomXml.CreateElement("ReferenceDesignators", UriUID_v3);
                    referenceDesignatorsE.SetAttribute("Count", referenceDesignatorCount.ToString());
                    bomData.AppendChild(referenceDesignatorsE);

                    for (int referenceDesignatorIndex = 0; referenceDesignatorIndex < referenceDesignatorCount; referenceDesignatorIndex++) {
                        XmlElement referenceDesignatorE = bomXml.CreateElement("ReferenceDesignator", UriUID_v3);
                        referenceDesignatorE.SetAttribute("ReferenceDesignatorId", bom.ReferenceDesignators[referenceDesignatorIndex].ReferenceDesignaotrId.ToString());
                        referenceDesignatorE.SetAttribute("Tag", bom.ReferenceDesignators[referenceDesignatorIndex].Tag);
                        referenceDesignatorE.SetAttribute("Location", bom.ReferenceDesignators[referenceDesignatorIndex].Location);
                        referenceDesignatorE.SetAttribute("Installation", bom.ReferenceDesignators[referenceDesignatorIndex].Installation);

                        referenceDesignatorsE.AppendChild(referenceDesignatorE);
                    }

                    // ReferenceDesignatorAttributes Branch of the XML
                    int referenceDesignatorAttributeCount = 0;
                    // A null ReferenceDesignatorAttributes array gives an empty section with
                    // Count="0".
                    if (bom.ReferenceDesignatorAttributes != null) {
                        referenceDesignatorAttributeCount = bom.ReferenceDesignatorAttributes.Length;
                    }
                    XmlElement referenceDesignatorAttributesE = bomXml.CreateElement("ReferenceDesignatorAttributes", UriUID_v3);
                    referenceDesignatorAttributesE.SetAttribute("Count", referenceDesignatorAttributeCount.ToString());
                    bomData.AppendChild(referenceDesignatorAttributesE);

                    for (int referenceDesignatorAttributeIndex = 0; referenceDesignatorAttributeIndex < referenceDesignatorAttributeCount; referenceDesignatorAttributeIndex++) {
                        XmlElement referenceDesignatorAttributeE = bomXml.CreateElement("ReferenceDesignatorAttribute", UriUID_v3);
                        referenceDesignatorAttributeE.SetAttribute("ReferenceDesignatorAttributeId", bom.ReferenceDesignatorAttributes[referenceDesignatorAttributeIndex].ReferenceDesignatorAttributeId.ToString());
                        referenceDesignatorAttributeE.SetAttribute("ReferenceDesignatorId", bom.ReferenceDesignatorAttributes[referenceDesignatorAttributeIndex].ReferenceDesignatorId.ToString());
                        referenceDesignatorAttributeE.SetAttribute("PropertyId", bom.ReferenceDesignatorAttributes[referenceDesignatorAttributeIndex].PropertyId.ToString());
                        referenceDesignatorAttributeE.SetAttribute("Value", bom.ReferenceDesignatorAttributes[referenceDesignatorAttributeIndex].Value);
                        referenceDesignatorAttributesE.AppendChild(referenceDesignatorAttributeE);
                    }

                    // ComponentReferenceDesignators Branch of the XML
                    int componentReferenceDesignatorCount = 0;
                    // A null ComponentReferenceDesignators array gives an empty section with
                    // Count="0".
                    if (bom.ComponentReferenceDesignators != null) {
                        componentReferenceDesignatorCount = bom.ComponentReferenceDesignators.Length;
                    }
                    XmlElement componentReferenceDesignatorsE = bomXml.CreateElement("ComponentReferenceDesignators", UriUID_v3);
                    componentReferenceDesignatorsE.SetAttribute("Count", componentReferenceDesignatorCount.ToString());
                    bomData.AppendChild(componentReferenceDesignatorsE);

                    for (int componentReferenceDesignatorIndex = 0; componentReferenceDesignatorIndex < componentReferenceDesignatorCount; componentReferenceDesignatorIndex++) {
                        XmlElement componentReferenceDesignatorE = bomXml.CreateElement("ComponentReferenceDesignator", UriUID_v3);
                        // The item's id is written under the attribute name
                        // ComponentReferenceDesignatorId, the name the reader's switch looks for.
                        componentReferenceDesignatorE.SetAttribute("ComponentReferenceDesignatorId", bom.ComponentReferenceDesignators[componentReferenceDesignatorIndex].CompRefDesignatorId.ToString());
                        componentReferenceDesignatorE.SetAttribute("CompId", bom.ComponentReferenceDesignators[componentReferenceDesignatorIndex].CompId.ToString());
                        componentReferenceDesignatorE.SetAttribute("ReferenceDesignatorId", bom.ComponentReferenceDesignators[componentReferenceDesignatorIndex].ReferenceDesignatorId.ToString());
                        // This per-item Count is separate from the container's Count set above,
                        // which only tells the reader how many items to expect.
                        componentReferenceDesignatorE.SetAttribute("Count", bom.ComponentReferenceDesignators[componentReferenceDesignatorIndex].Count.ToString());
                        componentReferenceDesignatorsE.AppendChild(componentReferenceDesignatorE);
                    }
                }

                // Only a built document is validated; when bomXml is null the method goes straight
                // to the final return.
                if (bomXml != null) {
                    // Validate the Xml
                    XmlValidatingReader validatingReader = null;
                    // Collection that holds the v3 schema loaded from the assembly's embedded
                    // resource.
                    XmlSchemaCollection schema = new XmlSchemaCollection();

                    Assembly executingAssembly = Assembly.GetExecutingAssembly();
                    // A missing schema resource makes the method return null even though a
                    // document was built.
                    Stream bomSchema = executingAssembly.GetManifestResourceStream(v3_XSD);

                    if (bomSchema != null) {
                        XmlTextReader txtReader = new XmlTextReader(bomSchema);
                        // The null namespace argument makes the collection use the schema's own
                        // targetNamespace.
                        schema.Add(null, txtReader);

                        // Bind the reader to the XSD (Schema)

                        // Create an instance of XmlValidatingReader passing it our reader.
                        // Instruct the XmlValidatingReader to use our Schema collection

                        try {
                            // Validates the serialized text rather than the in-memory nodes:
                            // OuterXml is read again as a whole document under an empty parser
                            // context.
                            validatingReader = new XmlValidatingReader(bomXml.OuterXml, XmlNodeType.Document, new XmlParserContext(null, null, "", XmlSpace.None));

                            // Schema validation with no ValidationEventHandler attached means the
                            // first violation throws XmlSchemaException, which the outer catch
                            // wraps as BOMProcessing.
                            validatingReader.ValidationType = System.Xml.ValidationType.Schema;
                            validatingReader.Schemas.Add(schema);

                            // Read the xml content tree - any error will be picked up by the schema validator
                            while (validatingReader.Read()) {
                                // Do nothing -- simply validate the Xml
                            }
                        } finally {
                            // Closing in the finally block runs whether validation finished or
                            // threw; the reader is unassigned only when its constructor failed.
                            if (validatingReader != null) {
                                validatingReader.Close();
                            }
                        }
                    } else {
                        // A plain return inside the try, so this null reaches the caller without
                        // being wrapped in an exception.
                        return null;
                    }
                }
            } catch (Exception exc) {
                // Every failure in building or validating surfaces as DocumentException with the
                // original exception attached as the inner one.
                throw new DocumentException(DocServiceErrCodes.BOMProcessing, exc);
            }
            // Returns the in-memory document, not the text that was validated; both hold the same
            // content.
            return bomXml;
        }

        #endregion Public Static Methods

        // A list never holds more entries than there are matching elements in the document
        private static int BoundedCount(XmlDocument doc, string value, string itemName) {
            // int.Parse throws for non-numeric text or values past int range, and the exception
            // goes on to the catch in CreateBomFromXmlString.
            int count = int.Parse(value);
            // GetElementsByTagName matches the qualified name anywhere in the document, so
            // matching elements outside the expected container are counted too.
            int present = doc.GetElementsByTagName(itemName).Count;
            // Example: value "50" with 3 matching elements returns 3, and value "2" with 3 returns
            // 2. A negative value is returned unchanged, since it is never above present.
            return count > present ? present : count;
        }
    }
}
