namespace ProductstreamItemEditor.ItemSvc {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private SecurityHeader securityHeaderValueField;
        
        private System.Threading.SendOrPostCallback UpdateAndCommitItemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateAndCommitItemBOMOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateAndCommitItemOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateItemOperationCompleted;
        
        private System.Threading.SendOrPostCallback ReassignComponentsToDifferentItemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemDuplicateCandidatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteItemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetNextRevisionNumbersByItemRevisionIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateAndCommitItemRevisionNumberOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLatestItemByItemMasterIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLastestItemInRevisionByItemIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLatestItemsByItemMasterIdsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllLatestItemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemsByItemMasterIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllBOMStructuresOperationCompleted;
        
        private System.Threading.SendOrPostCallback CompareItemBOMsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetReleasedItemsByItemMasterIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemBOMByDateOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddItemBOMAssociationsOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateItemBOMAssociationsOperationCompleted;
        
        private System.Threading.SendOrPostCallback ReorderItemBOMOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteItemBOMAssociationsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllItemPropertyDefinitionsExtendedOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemPropertiesOperationCompleted;
        
        private System.Threading.SendOrPostCallback FindItemRevisionsBySearchConditionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllReferenceDesignatorPropertyDefinitionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetReferenceDesignatorPropertiesOperationCompleted;
        
        private System.Threading.SendOrPostCallback PromoteFilesOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateItemsFromFilesOperationCompleted;
        
        private System.Threading.SendOrPostCallback UndoEditItemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddItemRevisionOperationCompleted;
        
        private System.Threading.SendOrPostCallback EditItemOperationCompleted;
        
        private System.Threading.SendOrPostCallback EditItemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllLifeCycleDefinitionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLifeCycleDefinitionByIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateLifeCycleDefinitionOperationCompleted;
        
        private System.Threading.SendOrPostCallback SetLifeCycleTransitionActionOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLifeCycleTransitionActionOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAttachmentsByItemIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemFileAssociationsByItemIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemsByFileMasterIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemsByIdsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllItemPropertyDefinitionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateItemPropertyDefinitionOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddItemPropertyDefinitionOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteUnitOfMeasureOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddUnitOfMeasureOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateUnitOfMeasureOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetUnitOfMeasureByIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetUnitOfMeasureFamilyByUnitOfMeasureIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllBaseUnitsOfMeasureOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllUnitsOfMeasureOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetNumberingSchemesBySchemeCategoryOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddItemNumberOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddItemNumbersOperationCompleted;
        
        private System.Threading.SendOrPostCallback ActivateNumberingSchemesOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeactivateNumberingSchemesOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteUnusedItemNumbersOperationCompleted;
        
        private System.Threading.SendOrPostCallback SetDefaultNumberingSchemeOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddNumberingSchemeOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateNumberingSchemeOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteNumberingSchemeOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLatestItemByItemNumberOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteItemPropertyDefinitionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllPropertyDefinitionMappingsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetMappablePropertyDefinitionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateAllPropertyDefinitionMappingsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllItemTypesOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemTypeByIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddItemTypeOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateItemTypeOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateAllItemTypesOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteItemTypeOperationCompleted;
        
        private System.Threading.SendOrPostCallback SetItemRevisionFormatOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetDefaultRevisionFormatIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllRevisionFormatsOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddRevisionFormatOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllRevisionSequenceSchemesOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddRevisionSequenceSchemeOperationCompleted;
        
        private System.Threading.SendOrPostCallback EditItemLifeCycleStatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateLifeCycleStatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateLifeCycleStatesAndEffectivityOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateAndCommitItemEffectivitiesOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateAndCommitItemEffectivityOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetRestorableItemsByItemMasterIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback RestoreItemOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemsByFileIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAutoFileLockingOperationCompleted;
        
        private System.Threading.SendOrPostCallback SetAutoFileLockingOperationCompleted;
        
        private System.Threading.SendOrPostCallback RollbackItemLifeCycleStatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback CommitRollbackItemLifeCycleStatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback UndoRollbackItemLifeCycleStatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetWatermarkByItemIdAndFileIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemBOMFileAssociationsByDateOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateWatermarkDefinitionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllWatermarksOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetEnableWatermarkingOperationCompleted;
        
        private System.Threading.SendOrPostCallback SetEnableWatermarkingOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllPropertyConstraintsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllDefaultPropertyConstraintsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetPropertyConstraintsByItemTypeIdOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddPropertyConstraintOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdatePropertyConstraintOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeletePropertyConstraintOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetPropertyConstraintFailuresByItemMasterIdsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetRestrictLifeCycleStateChangeToChangeOrderOperationCompleted;
        
        private System.Threading.SendOrPostCallback SetRestrictLifeCycleStateChangeToChangeOrderOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;

        /// <remarks/>
        public ItemService() {
            this.Url = "http://localhost/AutodeskDM/Services/ItemService.asmx";
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
        public SecurityHeader SecurityHeaderValue {
            get {
                return this.securityHeaderValueField;
            }
            set {
                this.securityHeaderValueField = value;
            }
        }
        
        /// <remarks/>
        public new string Url {
            get {
                return base.Url;
            }
            set {
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        /// <remarks/>
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
        public event UpdateAndCommitItemsCompletedEventHandler UpdateAndCommitItemsCompleted;
        
        /// <remarks/>
        public event UpdateAndCommitItemBOMCompletedEventHandler UpdateAndCommitItemBOMCompleted;
        
        /// <remarks/>
        public event UpdateAndCommitItemCompletedEventHandler UpdateAndCommitItemCompleted;
        
        /// <remarks/>
        public event UpdateItemCompletedEventHandler UpdateItemCompleted;
        
        /// <remarks/>
        public event ReassignComponentsToDifferentItemsCompletedEventHandler ReassignComponentsToDifferentItemsCompleted;
        
        /// <remarks/>
        public event GetItemDuplicateCandidatesCompletedEventHandler GetItemDuplicateCandidatesCompleted;
        
        /// <remarks/>
        public event DeleteItemsCompletedEventHandler DeleteItemsCompleted;
        
        /// <remarks/>
        public event GetNextRevisionNumbersByItemRevisionIdCompletedEventHandler GetNextRevisionNumbersByItemRevisionIdCompleted;
        
        /// <remarks/>
        public event UpdateAndCommitItemRevisionNumberCompletedEventHandler UpdateAndCommitItemRevisionNumberCompleted;
        
        /// <remarks/>
        public event GetLatestItemByItemMasterIdCompletedEventHandler GetLatestItemByItemMasterIdCompleted;
        
        /// <remarks/>
        public event GetLastestItemInRevisionByItemIdCompletedEventHandler GetLastestItemInRevisionByItemIdCompleted;
        
        /// <remarks/>
        public event GetLatestItemsByItemMasterIdsCompletedEventHandler GetLatestItemsByItemMasterIdsCompleted;
        
        /// <remarks/>
        public event GetAllLatestItemsCompletedEventHandler GetAllLatestItemsCompleted;
        
        /// <remarks/>
        public event GetItemsByItemMasterIdCompletedEventHandler GetItemsByItemMasterIdCompleted;
        
        /// <remarks/>
        public event GetAllBOMStructuresCompletedEventHandler GetAllBOMStructuresCompleted;
        
        /// <remarks/>
        public event CompareItemBOMsCompletedEventHandler CompareItemBOMsCompleted;
        
        /// <remarks/>
        public event GetReleasedItemsByItemMasterIdCompletedEventHandler GetReleasedItemsByItemMasterIdCompleted;
        
        /// <remarks/>
        public event GetItemBOMByDateCompletedEventHandler GetItemBOMByDateCompleted;
        
        /// <remarks/>
        public event AddItemBOMAssociationsCompletedEventHandler AddItemBOMAssociationsCompleted;
        
        /// <remarks/>
        public event UpdateItemBOMAssociationsCompletedEventHandler UpdateItemBOMAssociationsCompleted;
        
        /// <remarks/>
        public event ReorderItemBOMCompletedEventHandler ReorderItemBOMCompleted;
        
        /// <remarks/>
        public event DeleteItemBOMAssociationsCompletedEventHandler DeleteItemBOMAssociationsCompleted;
        
        /// <remarks/>
        public event GetAllItemPropertyDefinitionsExtendedCompletedEventHandler GetAllItemPropertyDefinitionsExtendedCompleted;
        
        /// <remarks/>
        public event GetItemPropertiesCompletedEventHandler GetItemPropertiesCompleted;
        
        /// <remarks/>
        public event FindItemRevisionsBySearchConditionsCompletedEventHandler FindItemRevisionsBySearchConditionsCompleted;
        
        /// <remarks/>
        public event GetAllReferenceDesignatorPropertyDefinitionsCompletedEventHandler GetAllReferenceDesignatorPropertyDefinitionsCompleted;
        
        /// <remarks/>
        public event GetReferenceDesignatorPropertiesCompletedEventHandler GetReferenceDesignatorPropertiesCompleted;
        
        /// <remarks/>
        public event PromoteFilesCompletedEventHandler PromoteFilesCompleted;
    }
}
