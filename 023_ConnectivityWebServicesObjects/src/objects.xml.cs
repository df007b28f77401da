namespace Connectivity.Web.Services.Objects {
    using System;
    using System.Xml.Serialization;
    using Connectivity.Document;
    using Connectivity.Document.Util;
    using Connectivity.Document.Objects;
    using System.Collections;
    
    
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="FileRenameRestric")]
    public class FileRenameRestriction {
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Code")]
        public int m_code;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "FileId")]
        public long m_fileId;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Info")]
        public string m_param;        

        /// <summary>
        /// Empty constructor used for xml serialization
        /// </summary>
        public FileRenameRestriction() {
        }


        /// <summary>
        /// Constructor for creating a Web Service Object
        /// </summary>
        /// <param name="r">File Rename Restriction</param>
        public FileRenameRestriction(Connectivity.Document.Util.RenameRestriction r) {
            // Delegates to Set, so a null r throws NullReferenceException on the first member read
            // instead of producing an empty object.
            Set(r);
        }

        /// <summary>
        /// Copies a RenameRestriction into this Web Service Object
        /// </summary>
        /// <param name="r">File Rename Restriction</param>
        public void Set(Connectivity.Document.Util.RenameRestriction r) {
            // Overwrites all three fields, so an existing instance can be reused for another
            // restriction.
            this.m_code = r.Code;
            this.m_fileId = r.FileID;
            this.m_param = r.Param;
        }

        /// <summary>
        /// Constructs an array of Web Service Objects
        /// </summary>
        /// <param name="renameRestricArr">Array of Web Service Renane Object </param>
        /// <param name="renameRestricArrList">Array List of file rename restriction</param>
        public static void SetArray(out FileRenameRestriction[] renameRestricArr, ArrayList renameRestricArrList) {
            // An out parameter must be assigned on every path. It stays null when the list is
            // empty, so callers get null rather than a zero-length array.
            renameRestricArr = null;
            Connectivity.Document.Util.RenameRestriction[] termGroupArr;

            // ArrayList.ToArray(Type) throws InvalidCastException if any element is not a
            // RenameRestriction. A null list throws before any conversion.
            termGroupArr = (Connectivity.Document.Util.RenameRestriction[])renameRestricArrList.ToArray( typeof( Connectivity.Document.Util.RenameRestriction ));

            // Empty input skips allocation, leaving the null set above.
            if (termGroupArr.Length > 0) {
                renameRestricArr = new FileRenameRestriction[termGroupArr.Length];
                for (int i=0; i<termGroupArr.Length; i++) {
                    renameRestricArr[i] = new FileRenameRestriction(termGroupArr[i]);
                }
            }
        }


        /// <summary>
        /// Converts an ArrayList of server objects into an array of web service objects
        /// </summary>
        /// <param name="svrRestrictList">Array List of file rename restriction</param>
        /// <returns></returns>
        public static FileRenameRestriction[] ToArray( ArrayList svrRestrictList ) {
            // An empty list returns null, not an empty array, which matches SetArray. A null list
            // throws NullReferenceException here.
            if (svrRestrictList.Count == 0) {
                return null;
            }
            FileRenameRestriction[] webRestricArr = new FileRenameRestriction[svrRestrictList.Count];
            for (int i=0; i<svrRestrictList.Count; i++) {
                // An element of another type throws InvalidCastException. A null element passes
                // the cast and then fails inside Set.
                webRestricArr[i] = new FileRenameRestriction((RenameRestriction)svrRestrictList[i] );
            }
            return webRestricArr;
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="FileRenameRestricArray")]
    public class FileRenameRestrictionArray {

        /// <summary>
        /// A public field, so XmlSerializer writes it as child elements. A null array is left out
        /// of the XML.
        /// </summary>
        public FileRenameRestriction[] FileRenameRestrictions;

        /// <summary>
        /// Empty constructor used for xml serialization
        /// </summary>
        public FileRenameRestrictionArray() {
        }


        /// <summary>
        /// Constructor for creating a Web Service Object
        /// </summary>
        /// <param name="restrictions">Array of rename restrictions</param>
        public FileRenameRestrictionArray(FileRenameRestriction[] restrictions) {
            FileRenameRestrictions = restrictions;
        }

        /// <summary>
        /// Constructs an array of array of Web Service Objects
        /// </summary>
        /// <param name="restrictionArrayArr">Array of Web Service Rename Object Arrays</param>
        /// <param name="restrictionArrayArrList">Array of Array List of file name restriction</param>
        public static void SetArray(out FileRenameRestrictionArray[] restrictionArrayArr, ArrayList restrictionArrayArrList) {
            restrictionArrayArr = null;
            // The outer array is always allocated, even for a count of 0, so it is never null. Its
            // entries can hold a null array wherever the matching inner list was empty. For
            // example, inner lists of sizes 2, 0 and 1 give entries holding 2, null and 1
            // restrictions.
            restrictionArrayArr = new FileRenameRestrictionArray[restrictionArrayArrList.Count];
            for ( int i=0; i<restrictionArrayArrList.Count; i++ ) {
                // Every element of the outer list must itself be an ArrayList of
                // RenameRestriction, or the casts throw InvalidCastException.
                FileRenameRestriction[] restricArray = FileRenameRestriction.ToArray( (ArrayList)restrictionArrayArrList[i] );
                restrictionArrayArr[i] = new FileRenameRestrictionArray( restricArray );
            }
        }
    }

    /// <summary>
    /// XML form of one reference designator attribute value, keyed by its own id, its designator id
    /// and its property id.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(TypeName = "BOMRefDesigAttr")]
    public class BOMReferenceDesignatorAttribute {

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Id")]
        public long m_id = -1;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "RefId")]
        public long m_refDesignatorId = -1;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "PropId")]
        public long m_propertyId = -1;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Val")]
        public string m_value;

        /// <summary>
        /// Empty constructor used for xml serialization
        /// </summary>
        public BOMReferenceDesignatorAttribute() {
        }

        /// <summary>
        /// Constructor for creating Web Service Object
        /// </summary>
        /// <param name="referenceDesginatorAttributeId"></param>
        /// <param name="referenceDesignatorId"></param>
        /// <param name="propId"></param>
        /// <param name="val"></param>
        public BOMReferenceDesignatorAttribute(
            long referenceDesginatorAttributeId,
            long referenceDesignatorId,
            long propId,
            string val){

            // Stores the arguments as given, with no range checks, so -1 can be passed through
            // explicitly.
            m_id = referenceDesginatorAttributeId;
            m_refDesignatorId = referenceDesignatorId;
            m_propertyId = propId;
            m_value = val;

        }

        /// <summary>
        /// Constructor for creating Web Service Object
        /// </summary>
        /// <param name="srvobj"></param>
        public BOMReferenceDesignatorAttribute(Connectivity.Document.Objects.BOMReferenceDesignatorAttribute srvobj) {
            Set(srvobj);        
        }

        /// <summary>
        /// Copies a server BOM object an XML Add-In object
        /// </summary>
        /// <param name="srvobj">Server BOM object to copy from</param>
        public void Set(Connectivity.Document.Objects.BOMReferenceDesignatorAttribute srvobj) {
            // A null server object is rejected with XmlSerializeException. In the server-to-web
            // ToArray, a single null element therefore aborts the whole conversion.
            if (srvobj == null) {
                throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOMReferenceDesignatorAttribute));
            }            
            m_id = srvobj.ReferenceDesignatorAttributeId;
            m_refDesignatorId = srvobj.ReferenceDesignatorId;
            m_propertyId = srvobj.PropertyId;
            m_value = srvobj.Value;
        }


        /// <summary>
        /// Converts an server BOM object array to an XML Add-In object array
        /// </summary>
        /// <param name="srvobjs">Array of Server BOM objects to convert from</param>
        /// <returns></returns>
        public static BOMReferenceDesignatorAttribute[] ToArray(Connectivity.Document.Objects.BOMReferenceDesignatorAttribute[] srvobjs) {
            BOMReferenceDesignatorAttribute[] webobjs = null;
            // Null and empty input both give null, never a zero-length array.
            if (srvobjs != null && srvobjs.Length > 0) {
                int count = srvobjs.Length;
                webobjs = new BOMReferenceDesignatorAttribute[count];
                for (int i = 0; i < count; i++) {
                    webobjs[i] = new BOMReferenceDesignatorAttribute(srvobjs[i]);
                }
            }
            return webobjs;
        }

        /// <summary>
        /// Converts an server BOM object array to an XML Add-In object array
        /// </summary>
        /// <param name="webobjs">Array of Web Service objects to convert from</param>
        /// <returns></returns>
        public static Connectivity.Document.Objects.BOMReferenceDesignatorAttribute[] ToArray(BOMReferenceDesignatorAttribute[] webobjs) {
            Connectivity.Document.Objects.BOMReferenceDesignatorAttribute[] srvobjs = null;
            if (webobjs != null && webobjs.Length > 0) {
                int count = webobjs.Length;
                srvobjs = new Connectivity.Document.Objects.BOMReferenceDesignatorAttribute[count];
                for (int i = 0; i < count; i++) {
                    // Null web entries leave a null slot at the same index, so output positions
                    // still line up with input positions.
                    if (webobjs[i] != null) {
                        srvobjs[i] = new Connectivity.Document.Objects.BOMReferenceDesignatorAttribute(
                            webobjs[i].Id,
                            webobjs[i].ReferenceDesignatorId,
                            webobjs[i].PropertyId,
                            webobjs[i].Value);
                    }
                }
            }
            return srvobjs;
        }

        #region Accessors
        
		/// <summary>
		/// The accessors are get-only, which XmlSerializer skips, so only the m_ fields appear in
		/// the XML.
		/// </summary>
		public long Id {
			get {
				return m_id;
			}
		}
		
		public long ReferenceDesignatorId {
			get {
				return m_refDesignatorId;
			}
		}
		
		public long PropertyId {
			get {
				return m_propertyId;
			}
		}
		
		public string Value {
			get {
				return m_value;
			}
		}
        #endregion

    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="FileLockRestric")]
    public class FileLockRestriction {
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Code")]
        public int m_code;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Info")]
        public string m_param;

        /// <summary>
        /// Empty constructor used for xml serialization
        /// </summary>
        public FileLockRestriction() {
        }


        /// <summary>
        /// Constructor for creating a Web Service Object
        /// </summary>
        /// <param name="r">File Lock Restriction</param>
        public FileLockRestriction(Connectivity.Document.Util.LockRestriction r) {
            // Delegates to Set, so a null r throws NullReferenceException on the first member
            // read.
            Set(r);
        }

        /// <summary>
        /// Copies a LockRestriction into this Web Service Object
        /// </summary>
        public void Set(Connectivity.Document.Util.LockRestriction r) {
            // Only the code and the info text are carried.
            this.m_code = r.Code;
            this.m_param = r.Param;
        }

        /// <summary>
        /// Constructs an array of Web Service Objects
        /// </summary>
        /// <param name="lockRestricArr">Array of Web Service Lock Object Arrays</param>
        /// <param name="lockRestricArrList">Array List of file lock restriction</param>
        public static void SetArray(out FileLockRestriction[] lockRestricArr, ArrayList lockRestricArrList) {
            // Left null when the list is empty, so callers see null rather than a zero-length
            // array.
            lockRestricArr = null;
            Connectivity.Document.Util.LockRestriction[] termGroupArr;

            // Throws InvalidCastException if any element is not a LockRestriction.
            termGroupArr = (Connectivity.Document.Util.LockRestriction[])lockRestricArrList.ToArray( typeof( Connectivity.Document.Util.LockRestriction ));

            if (termGroupArr.Length > 0) {
                lockRestricArr = new FileLockRestriction[termGroupArr.Length];
                for (int i=0; i<termGroupArr.Length; i++) {
                    lockRestricArr[i] = new FileLockRestriction(termGroupArr[i]);
                }
            }
        }


        /// <summary>
        /// Converts an ArrayList of server objects into an array of web service objects
        /// </summary>
        /// <param name="svrRestrictList"></param>
        /// <returns></returns>
        public static FileLockRestriction[] ToArray( ArrayList svrRestrictList ) {
            // An empty list returns null, not an empty array. A null list throws
            // NullReferenceException.
            if (svrRestrictList.Count == 0) {
                return null;
            }
            FileLockRestriction[] webRestricArr = new FileLockRestriction[svrRestrictList.Count];
            for (int i=0; i<svrRestrictList.Count; i++) {
                // A null element passes the cast and then fails inside Set.
                webRestricArr[i] = new FileLockRestriction( (LockRestriction) svrRestrictList[i] );
            }
            return webRestricArr;
        }
    }
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="FileLockRestricArray")]
    public class FileLockRestrictionArray {

        /// <summary>
        /// A null array is left out of the serialized XML.
        /// </summary>
        public FileLockRestriction[] FileLockRestrictions;

        /// <summary>
        /// Empty constructor used for xml serialization
        /// </summary>
        public FileLockRestrictionArray() {
        }


        /// <summary>
        /// Constructor for creating a Web Service Object
        /// </summary>
        /// <param name="restrictions">File Lock Restrictions</param>
        public FileLockRestrictionArray(FileLockRestriction[] restrictions) {
            FileLockRestrictions = restrictions;
        }

        /// <summary>
        /// Constructs an array of array of Web Service Objects
        /// </summary>
        /// <param name="restrictionArrayArr">Array of Web Service Lock Object Arrays</param>
        /// <param name="restrictionArrayArrList">Array of Array List of file lock restriction</param>
        public static void SetArray(out FileLockRestrictionArray[] restrictionArrayArr, ArrayList restrictionArrayArrList) {
            restrictionArrayArr = null;
            // Always allocated, even for an empty list, so the result is never null. Entries hold
            // null arrays where the inner list was empty.
            restrictionArrayArr = new FileLockRestrictionArray[restrictionArrayArrList.Count];
            for (int i=0; i<restrictionArrayArrList.Count; i++) {
                // Each outer element must be an ArrayList of LockRestriction, or the casts throw
                // InvalidCastException.
                FileLockRestriction[] restricArray = FileLockRestriction.ToArray( (ArrayList)restrictionArrayArrList[i] );
                restrictionArrayArr[i] = new FileLockRestrictionArray( restricArray );
            }
        }
    }

    /// <summary>
    /// XML form of a custom parts-list property definition, including its value type.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(TypeName = "BOMProp")]
    public class BOMProperty
    {

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "PropSetId")]
        public string m_propSetId;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "PropId")]
        public string m_propId;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Name")]
        public string m_name;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "DispName")]
        public string m_displayName;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Typ")]
        public PropertyTypeEnum m_type;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Id")]
        public long m_id = -1;

        /// <summary>
        /// Empty constructor used for xml serialization
        /// </summary>
        public BOMProperty()
        {
        }

        /// <summary>
        /// Constructor for creating a Web Service Object
        /// </summary>
        /// <param name="propertyId"></param>
        /// <param name="propSetId"></param>
        /// <param name="propId"></param>
        /// <param name="name"></param>
        /// <param name="displayName"></param>
        /// <param name="type"></param>
        public BOMProperty(
            long propertyId,
            string propSetId,
            string propId,
            string name,
            string displayName,
            PropertyTypeEnum type)
        {
            m_id = propertyId;
            m_propSetId = propSetId;
            m_propId = propId;
            m_name = name;
            m_displayName = displayName;
            m_type = type;
        }

        /// <summary>
        /// Constructor for creating Web Service Object
        /// </summary>
        /// <param name="srvobj"></param>
        public BOMProperty(Connectivity.Document.Objects.BOMProperty srvobj)
        {
            Set(srvobj);
        }

        /// <summary>
        /// Copies a server BOM object an XML Add-In object
        /// </summary>
        /// <param name="srvobj">Server BOM object to copy from</param>
        public void Set(Connectivity.Document.Objects.BOMProperty srvobj)
        {
            if (srvobj == null)
            {
                throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOMProperty));
            }
            // Maps Id from PropertyId. The other names line up one to one.
            m_id = srvobj.PropertyId;
            m_propSetId = srvobj.PropSetId;
            m_propId = srvobj.PropId;
            m_name = srvobj.Name;
            m_displayName = srvobj.DisplayName;
            // The mapping goes by member name, not numeric value, so the two enums may number
            // their members differently. There is no default branch: an unmatched server type
            // leaves m_type unchanged. On a freshly built object that is Number, the zero member.
            switch (srvobj.Type)
            {
                case Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Boolean:
                    m_type = BOMProperty.PropertyTypeEnum.Boolean;
                    break;
                case Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Date:
                    m_type = BOMProperty.PropertyTypeEnum.Date;
                    break;
                case Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Number:
                    m_type = BOMProperty.PropertyTypeEnum.Number;
                    break;
                case Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Text:
                    m_type = BOMProperty.PropertyTypeEnum.Text;
                    break;
            }
        }


        /// <summary>
        /// Converts an server BOM object array to an XML Add-In object array
        /// </summary>
        /// <param name="srvobjs">Array of Server BOM objects to convert from</param>
        /// <returns></returns>
        public static BOMProperty[] ToArray(Connectivity.Document.Objects.BOMProperty[] srvobjs)
        {
            // Null and empty input both give null.
            BOMProperty[] webobjs = null;
            if (srvobjs != null && srvobjs.Length > 0)
            {
                int count = srvobjs.Length;
                webobjs = new BOMProperty[count];
                for (int i = 0; i < count; i++)
                {
                    // A null server element throws XmlSerializeException from Set, which aborts
                    // the whole conversion.
                    webobjs[i] = new BOMProperty(srvobjs[i]);
                }
            }
            return webobjs;
        }

        /// <summary>
        /// Converts an server BOM object array to an XML Add-In object array
        /// </summary>
        /// <param name="webobjs">Array of Web service BOM objects to convert from</param>
        /// <returns></returns>
        public static Connectivity.Document.Objects.BOMProperty[] ToArray(BOMProperty[] webobjs)
        {
            Connectivity.Document.Objects.BOMProperty[] srvobjs = null;
            if (webobjs != null && webobjs.Length > 0)
            {
                int count = webobjs.Length;
                srvobjs = new Connectivity.Document.Objects.BOMProperty[count];
                for (int i = 0; i < count; i++)
                {
                    // Null entries leave null at the same index.
                    if (webobjs[i] != null)
                    {
                        // Any web value outside the four named members falls through to this
                        // Boolean default.
                        Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum type = Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Boolean;
                        switch (webobjs[i].Type)
                        {
                            case BOMProperty.PropertyTypeEnum.Boolean:
                                type = Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Boolean;
                                break;
                            case BOMProperty.PropertyTypeEnum.Date:
                                type = Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Date;
                                break;
                            case BOMProperty.PropertyTypeEnum.Number:
                                type = Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Number;
                                break;
                            case BOMProperty.PropertyTypeEnum.Text:
                                type = Connectivity.Document.Objects.BOMProperty.PropertyTypeEnum.Text;
                                break;
                            default:
                                break;
                        }
                        srvobjs[i] = new Connectivity.Document.Objects.BOMProperty(
                            webobjs[i].Id,
                            webobjs[i].PropSetId,
                            webobjs[i].PropId,
                            webobjs[i].Name,
                            webobjs[i].DisplayName,
                            type);
                    }
                }
            }
            return srvobjs;
        }

        #region Accessors
        
		public long Id {
			get {
				return m_id;
			}
		}
		
		public string PropSetId {
			get {
				return m_propSetId;
			}
		}
		
		public string PropId {
			get {
				return m_propId;
			}
		}
		
		public string Name {
			get {
				return m_name;
			}
		}
		
		public string DisplayName {
			get {
				return m_displayName;
			}
		}
		
		/// <summary>
		/// The get-only accessors are not serialized. Only the m_ fields travel.
		/// </summary>
		public PropertyTypeEnum Type {
			get {
				return m_type;
			}
		}
        #endregion

        //This is used to designate the type of the property
        //property in the custom bom objects list
        public enum PropertyTypeEnum
        {
            /// <summary>
            /// Declaration order fixes the numbers, and Number = 0 is the value an unset m_type
            /// holds. XmlSerializer writes member names, so renaming a member changes the wire
            /// format, while reordering changes only the default.
            /// </summary>
            Number,
            Date,
            Boolean,
            Text
        }
    }

    /// <summary>
    /// XML form of one parts-list entry: a parent/child link with a structure override and
    /// quantities.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(TypeName = "BOMInst")]
    public class BOMInstance
    {
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Id")]
        public long m_id = -1;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "ParId")]
        public long m_parentId = -1;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "CldId")]
        public long m_childId = -1;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "BOMStructOverde")]
        public BOMStructureOverrideEnum m_bomStructureOverride;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "Quant")]
        public int m_quantity = -1;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName = "QuantOverde")]
        public double m_quantityOverride = -1;

        /// <summary>
        /// Empty constructor used for xml serialization
        /// </summary>
        public BOMInstance()
        {
        }

        /// <summary>
        /// Constructor for creating a Web Service Object
        /// </summary>
        /// <param name="id"></param>
        /// <param name="parentId"></param>
        /// <param name="childId"></param>
        /// <param name="bomStructureOverride"></param>
        /// <param name="quantity"></param>
        public BOMInstance(
            long id,
            long parentId,
            long childId,
            BOMStructureOverrideEnum bomStructureOverride,
            int quantity,
            double quantityOverride)
        {
            // Stores the arguments unchecked. The quantity and the override are independent
            // values.
            m_id = id;
            m_parentId = parentId;
            m_childId = childId;
            m_bomStructureOverride = bomStructureOverride;
            m_quantity = quantity;
            m_quantityOverride = quantityOverride;
        }

        /// <summary>
        /// Constructor for creating Web Service Object
        /// </summary>
        /// <param name="srvobj"></param>
        public BOMInstance(Connectivity.Document.Objects.BOMInstance srvobj)
        {
            Set(srvobj);
        }

        /// <summary>
        /// Copies a server BOM object an XML Add-In object
        /// </summary>
        /// <param name="srvobj">Server BOM object to copy from</param>
        public void Set(Connectivity.Document.Objects.BOMInstance srvobj)
        {
            if (srvobj == null)
            {
                throw new XmlSerializeException(typeof(Connectivity.Document.Objects.BOMInstance));
            }
            // Maps Id from InstanceId. The other fields copy by matching names.
            m_id = srvobj.InstanceId;
            m_parentId = srvobj.ParentId;
            m_childId = srvobj.ChildId;
            m_quantity = srvobj.Quantity;
            m_quantityOverride = srvobj.QuantityOverride;
            Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum bomStructureOverride = srvobj.BOMStructureOverride;
            // The mapping goes by member name. There is no default branch, so an unmatched server
            // value leaves the field unchanged. On a new object that field holds Normal (0), not
            // Default (-1).
            switch (bomStructureOverride)
            {
                case
                    Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Default:
                    m_bomStructureOverride = BOMStructureOverrideEnum.Default;
                    break;
                case
                    Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Normal:
                    m_bomStructureOverride = BOMStructureOverrideEnum.Normal;
                    break;
                case
                    Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Purchased:
                    m_bomStructureOverride = BOMStructureOverrideEnum.Purchased;
                    break;
                case
                    Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Inseperable:
                    m_bomStructureOverride = BOMStructureOverrideEnum.Inseperable;
                    break;
                case
                    Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Phantom:
                    m_bomStructureOverride = BOMStructureOverrideEnum.Phantom;
                    break;
                case
                    Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Reference:
                    m_bomStructureOverride = BOMStructureOverrideEnum.Reference;
                    break;
                case
                    Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.DynamicPhantom:
                    m_bomStructureOverride = BOMStructureOverrideEnum.DynamicPhantom;
                    break;
            }
        }


        /// <summary>
        /// Converts an server BOM object array to an XML Add-In object array
        /// </summary>
        /// <param name="srvobjs">Array of Server BOM objects to convert from</param>
        /// <returns></returns>
        public static BOMInstance[] ToArray(Connectivity.Document.Objects.BOMInstance[] srvobjs)
        {
            // Null and empty input both give null.
            BOMInstance[] webobjs = null;
            if (srvobjs != null && srvobjs.Length > 0)
            {
                int count = srvobjs.Length;
                webobjs = new BOMInstance[count];
                for (int i = 0; i < count; i++)
                {
                    // A null server element throws XmlSerializeException from Set and aborts the
                    // loop.
                    webobjs[i] = new BOMInstance(srvobjs[i]);
                }
            }
            return webobjs;
        }

        /// <summary>
        /// Converts an server BOM object array to an XML Add-In object array
        /// </summary>
        /// <param name="webobjs">Array of Web service BOM objects to convert from</param>
        /// <returns></returns>
        public static Connectivity.Document.Objects.BOMInstance[] ToArray(BOMInstance[] webobjs)
        {
            Connectivity.Document.Objects.BOMInstance[] srvobjs = null;
            if (webobjs != null && webobjs.Length > 0)
            {
                int count = webobjs.Length;
                srvobjs = new Connectivity.Document.Objects.BOMInstance[count];
                for (int i = 0; i < count; i++)
                {
                    // Null entries leave null at the same index.
                    if (webobjs[i] != null)
                    {
                        // Any web value that matches none of the cases below becomes Default.
                        Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Default;
                        switch (webobjs[i].BOMStructureOverride)
                        {
                            case BOMStructureOverrideEnum.Default:
                                bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Default;
                                break;
                            case BOMStructureOverrideEnum.Normal:
                                bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Normal;
                                break;
                            case BOMStructureOverrideEnum.Inseperable:
                                bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Inseperable;
                                break;
                            case BOMStructureOverrideEnum.Purchased:
                                bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Purchased;
                                break;
                            case BOMStructureOverrideEnum.Phantom:
                                bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Phantom;
                                break;
                            case BOMStructureOverrideEnum.Reference:
                                bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.Reference;
                                break;
                            case BOMStructureOverrideEnum.DynamicPhantom:
                                bomOverride = Connectivity.Document.Objects.BOMInstance.BOMStructureOverrideEnum.DynamicPhantom;
                                break;
                        }
                        srvobjs[i] = new Connectivity.Document.Objects.BOMInstance(
                            webobjs[i].Id,
                            webobjs[i].ParentId,
                            webobjs[i].ChildId,
                            bomOverride,
                            webobjs[i].Quantity,
                            webobjs[i].QuantityOverride);
                    }
                }
            }
            return srvobjs;
        }

        #region Accessors
        public long Id
        {
            get
            {
                return m_id;
            }
        }

        public long ParentId
        {
            get
            {
                return m_parentId;
            }
        }

        public long ChildId
        {
            get
            {
                return m_childId;
            }
        }

        /// <summary>
        /// Get-only accessors are skipped by XmlSerializer. The enum goes over the wire through
        /// m_bomStructureOverride as a member name.
        /// </summary>
        public BOMStructureOverrideEnum BOMStructureOverride
        {
            get
            {
                return m_bomStructureOverride;
            }
        }

        public int Quantity
        {
            get
            {
                return m_quantity;
            }
        }

        public double QuantityOverride 
        {
            get
            {
                return m_quantityOverride;
            }
        }
        #endregion

        //This is BOM structure override options
        public enum BOMStructureOverrideEnum
        {
            /// <summary>
            /// Default is -1, so default(BOMStructureOverrideEnum), which is 0, is Normal. An
            /// instance built by the empty constructor, or deserialized without the attribute,
            /// carries Normal rather than Default.
            /// </summary>
            Default = -1,
            Normal = 0,
            Purchased = 1,
            Inseperable = 2,
            Phantom = 3,
            Reference = 4,
            DynamicPhantom = 5
        }
    }
}
