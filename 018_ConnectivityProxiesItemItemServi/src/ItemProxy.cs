namespace Connectivity.Proxies.Item.ItemServiceProxy {
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class Item {
        
        private long revIdField;
        
        private string revNumField;
        
        private string lastModUserNameField;
        
        private long lastModUserIdField;
        
        private System.DateTime lastModDateField;
        
        private long masterIdField;
        
        private string itemNumField;
        
        private int itemTypIdField;
        
        private string titleField;
        
        private string detailField;
        
        private long idField;
        
        private long verNumField;
        
        private string commField;
        
        private string unitsField;
        
        private long lfCycStateIdField;
        
        private long unitIdField;
        
        private long numSchmIdField;
        
        private long cadBOMStructIdField;
        
        private bool controlledByChangeOrderField;
        
        private ItemEffectivity effField;
        
        private System.DateTime effStartField;
        
        private System.DateTime effEndField;
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long RevId {
            get {
                return this.revIdField;
            }
            set {
                this.revIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string RevNum {
            get {
                return this.revNumField;
            }
            set {
                this.revNumField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string LastModUserName {
            get {
                return this.lastModUserNameField;
            }
            set {
                this.lastModUserNameField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long LastModUserId {
            get {
                return this.lastModUserIdField;
            }
            set {
                this.lastModUserIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime LastModDate {
            get {
                return this.lastModDateField;
            }
            set {
                this.lastModDateField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long MasterId {
            get {
                return this.masterIdField;
            }
            set {
                this.masterIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ItemNum {
            get {
                return this.itemNumField;
            }
            set {
                this.itemNumField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int ItemTypId {
            get {
                return this.itemTypIdField;
            }
            set {
                this.itemTypIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Detail {
            get {
                return this.detailField;
            }
            set {
                this.detailField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long VerNum {
            get {
                return this.verNumField;
            }
            set {
                this.verNumField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Comm {
            get {
                return this.commField;
            }
            set {
                this.commField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Units {
            get {
                return this.unitsField;
            }
            set {
                this.unitsField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long LfCycStateId {
            get {
                return this.lfCycStateIdField;
            }
            set {
                this.lfCycStateIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long UnitId {
            get {
                return this.unitIdField;
            }
            set {
                this.unitIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long NumSchmId {
            get {
                return this.numSchmIdField;
            }
            set {
                this.numSchmIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long CadBOMStructId {
            get {
                return this.cadBOMStructIdField;
            }
            set {
                this.cadBOMStructIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public bool ControlledByChangeOrder {
            get {
                return this.controlledByChangeOrderField;
            }
            set {
                this.controlledByChangeOrderField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ItemEffectivity Eff {
            get {
                return this.effField;
            }
            set {
                this.effField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime EffStart {
            get {
                return this.effStartField;
            }
            set {
                this.effStartField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime EffEnd {
            get {
                return this.effEndField;
            }
            set {
                this.effEndField = value;
            }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class PropDefMap {
        
        private long fromPropDefIdField;
        
        private long toPropDefIdField;
        
        private int priorityField;
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long FromPropDefId {
            get {
                return this.fromPropDefIdField;
            }
            set {
                this.fromPropDefIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public long ToPropDefId {
            get {
                return this.toPropDefIdField;
            }
            set {
                this.toPropDefIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int Priority {
            get {
                return this.priorityField;
            }
            set {
                this.priorityField = value;
            }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.42")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class AutogenField : NumSchmField {
        
        private int lenField;
        
        private int fromField;
        
        private int toField;
        
        private int stepSizeField;
        
        private bool zeroPaddingField;
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int Len {
            get {
                return this.lenField;
            }
            set {
                this.lenField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int From {
            get {
                return this.fromField;
            }
            set {
                this.fromField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int To {
            get {
                return this.toField;
            }
            set {
                this.toField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public int StepSize {
            get {
                return this.stepSizeField;
            }
            set {
                this.stepSizeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public bool ZeroPadding {
            get {
                return this.zeroPaddingField;
            }
            set {
                this.zeroPaddingField = value;
            }
        }
    }
}
