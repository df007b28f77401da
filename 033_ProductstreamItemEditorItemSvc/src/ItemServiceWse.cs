namespace ProductstreamItemEditor.ItemSvc {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {
        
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
        
        public ItemServiceWse() {
            this.Url = "http://localhost/AutodeskDM/Services/ItemService.asmx";
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public SecurityHeader SecurityHeaderValue {
            get {
                return this.securityHeaderValueField;
            }
            set {
                this.securityHeaderValueField = value;
            }
        }
        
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
        
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public event UpdateAndCommitItemsCompletedEventHandler UpdateAndCommitItemsCompleted;
        
        public event UpdateAndCommitItemBOMCompletedEventHandler UpdateAndCommitItemBOMCompleted;
        
        public event UpdateAndCommitItemCompletedEventHandler UpdateAndCommitItemCompleted;
        
        public event UpdateItemCompletedEventHandler UpdateItemCompleted;
        
        public event ReassignComponentsToDifferentItemsCompletedEventHandler ReassignComponentsToDifferentItemsCompleted;
        
        public event GetItemDuplicateCandidatesCompletedEventHandler GetItemDuplicateCandidatesCompleted;
        
        public event DeleteItemsCompletedEventHandler DeleteItemsCompleted;
        
        public event GetNextRevisionNumbersByItemRevisionIdCompletedEventHandler GetNextRevisionNumbersByItemRevisionIdCompleted;
        
        public event UpdateAndCommitItemRevisionNumberCompletedEventHandler UpdateAndCommitItemRevisionNumberCompleted;
        
        public event GetLatestItemByItemMasterIdCompletedEventHandler GetLatestItemByItemMasterIdCompleted;
        
        public event GetLastestItemInRevisionByItemIdCompletedEventHandler GetLastestItemInRevisionByItemIdCompleted;
        
        public event GetLatestItemsByItemMasterIdsCompletedEventHandler GetLatestItemsByItemMasterIdsCompleted;
        
        public event GetAllLatestItemsCompletedEventHandler GetAllLatestItemsCompleted;
        
        public event GetItemsByItemMasterIdCompletedEventHandler GetItemsByItemMasterIdCompleted;
        
        public event GetAllBOMStructuresCompletedEventHandler GetAllBOMStructuresCompleted;
        
        public event CompareItemBOMsCompletedEventHandler CompareItemBOMsCompleted;
        
        public event GetReleasedItemsByItemMasterIdCompletedEventHandler GetReleasedItemsByItemMasterIdCompleted;
        
        public event GetItemBOMByDateCompletedEventHandler GetItemBOMByDateCompleted;
        
        public event AddItemBOMAssociationsCompletedEventHandler AddItemBOMAssociationsCompleted;
        
        public event UpdateItemBOMAssociationsCompletedEventHandler UpdateItemBOMAssociationsCompleted;
        
        public event ReorderItemBOMCompletedEventHandler ReorderItemBOMCompleted;
        
        public event DeleteItemBOMAssociationsCompletedEventHandler DeleteItemBOMAssociationsCompleted;
        
        public event GetAllItemPropertyDefinitionsExtendedCompletedEventHandler GetAllItemPropertyDefinitionsExtendedCompleted;
        
        public event GetItemPropertiesCompletedEventHandler GetItemPropertiesCompleted;
        
        public event FindItemRevisionsBySearchConditionsCompletedEventHandler FindItemRevisionsBySearchConditionsCompleted;
        
        public event GetAllReferenceDesignatorPropertyDefinitionsCompletedEventHandler GetAllReferenceDesignatorPropertyDefinitionsCompleted;
        
        public event GetReferenceDesignatorPropertiesCompletedEventHandler GetReferenceDesignatorPropertiesCompleted;
        
        public event PromoteFilesCompletedEventHandler PromoteFilesCompleted;
        
        public event UpdateItemsFromFilesCompletedEventHandler UpdateItemsFromFilesCompleted;
    }
}
