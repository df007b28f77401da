using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace Connectivity.Proxies.Item.ItemServiceProxy
{
    [GeneratedCodeAttribute("System.Xml", "2.0.50727.42")]
    [XmlType(Namespace = "http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategoryAttribute("code")]
    public class SrchCond
    {
        private long propDefIdField;
        private string propSetIdField;
        private string propIdField;
        private string valTypField;
        private long srchOperField;
        private string srchTxtField;
        private PropertySearchType propTypField;

        [XmlAttribute]
        public long PropDefId
        {
            get
            {
                return this.propDefIdField;
            }
            set
            {
                this.propDefIdField = value;
            }
        }

        [XmlAttribute]
        public string PropSetId
        {
            get
            {
                return this.propSetIdField;
            }
            set
            {
                this.propSetIdField = value;
            }
        }

        [XmlAttribute]
        public string PropId
        {
            get
            {
                return this.propIdField;
            }
            set
            {
                this.propIdField = value;
            }
        }

        [XmlAttribute]
        public string ValTyp
        {
            get
            {
                return this.valTypField;
            }
            set
            {
                this.valTypField = value;
            }
        }

        [XmlAttribute]
        public long SrchOper
        {
            get
            {
                return this.srchOperField;
            }
            set
            {
                this.srchOperField = value;
            }
        }

        [XmlAttribute]
        public string SrchTxt
        {
            get
            {
                return this.srchTxtField;
            }
            set
            {
                this.srchTxtField = value;
            }
        }

        [XmlAttribute]
        public PropertySearchType PropTyp
        {
            get
            {
                return this.propTypField;
            }
            set
            {
                this.propTypField = value;
            }
        }
    }

    [GeneratedCodeAttribute("System.Xml", "2.0.50727.42")]
    [XmlType(Namespace = "http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [DebuggerStepThrough]
    [Serializable]
    [DesignerCategoryAttribute("code")]
    public class BOMCompareOccDiff
    {
        private object val1Field;
        private object val2Field;
        private long rootItemIterIdField;
        private long occIdField;
        private long diffTypeField;

        public object Val1
        {
            get
            {
                return this.val1Field;
            }
            set
            {
                this.val1Field = value;
            }
        }

        public object Val2
        {
            get
            {
                return this.val2Field;
            }
            set
            {
                this.val2Field = value;
            }
        }

        [XmlAttribute]
        public long RootItemIterId
        {
            get
            {
                return this.rootItemIterIdField;
            }
            set
            {
                this.rootItemIterIdField = value;
            }
        }

        [XmlAttribute]
        public long OccId
        {
            get
            {
                return this.occIdField;
            }
            set
            {
                this.occIdField = value;
            }
        }

        [XmlAttribute]
        public long DiffType
        {
            get
            {
                return this.diffTypeField;
            }
            set
            {
                this.diffTypeField = value;
            }
        }
    }

    [GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [DebuggerStepThrough()]
    [DesignerCategoryAttribute("code")]
    public class UpdateAndCommitItemBOMCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private object[] results;

        internal UpdateAndCommitItemBOMCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ItemBOM Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((ItemBOM)(this.results[0]));
            }
        }
    }

    [GeneratedCodeAttribute("System.Xml", "2.0.50727.42")]
    [XmlType(Namespace = "http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [DebuggerStepThrough()]
    [Serializable()]
    [DesignerCategoryAttribute("code")]
    public class BOMStruct
    {
        private long idField;
        private string nameField;

        [XmlAttribute()]
        public long Id
        {
            get
            {
                return this.idField;
            }
            set
            {
                this.idField = value;
            }
        }

        [XmlAttribute()]
        public string Name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }
    }

    [GeneratedCodeAttribute("System.Xml", "2.0.50727.42")]
    [XmlType(Namespace = "http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [DebuggerStepThrough()]
    [Serializable()]
    [DesignerCategoryAttribute("code")]
    public class Attmt
    {
        private long fileIdField;
        private bool pinField;

        [XmlAttribute()]
        public long FileId
        {
            get
            {
                return this.fileIdField;
            }
            set
            {
                this.fileIdField = value;
            }
        }

        [XmlAttribute()]
        public bool Pin
        {
            get
            {
                return this.pinField;
            }
            set
            {
                this.pinField = value;
            }
        }
    }
}
