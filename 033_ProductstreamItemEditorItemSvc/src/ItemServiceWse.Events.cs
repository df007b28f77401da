namespace ProductstreamItemEditor.ItemSvc {
    using System.Web.Services;
    using System.Xml.Serialization;
    using Microsoft.Web.Services3;
    using System.Web.Services.Protocols;


    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {
        /// <remarks/>
        public event UndoEditItemsCompletedEventHandler UndoEditItemsCompleted;
        
        /// <remarks/>
        public event AddItemRevisionCompletedEventHandler AddItemRevisionCompleted;
        
        /// <remarks/>
        public event EditItemCompletedEventHandler EditItemCompleted;
        
        /// <remarks/>
        public event EditItemsCompletedEventHandler EditItemsCompleted;
        
        /// <remarks/>
        public event GetAllLifeCycleDefinitionsCompletedEventHandler GetAllLifeCycleDefinitionsCompleted;
        
        /// <remarks/>
        public event GetLifeCycleDefinitionByIdCompletedEventHandler GetLifeCycleDefinitionByIdCompleted;
        
        /// <remarks/>
        public event UpdateLifeCycleDefinitionCompletedEventHandler UpdateLifeCycleDefinitionCompleted;
        
        /// <remarks/>
        public event SetLifeCycleTransitionActionCompletedEventHandler SetLifeCycleTransitionActionCompleted;
        
        /// <remarks/>
        public event GetLifeCycleTransitionActionCompletedEventHandler GetLifeCycleTransitionActionCompleted;
        
        /// <remarks/>
        public event GetAttachmentsByItemIdCompletedEventHandler GetAttachmentsByItemIdCompleted;
        
        /// <remarks/>
        public event GetItemFileAssociationsByItemIdCompletedEventHandler GetItemFileAssociationsByItemIdCompleted;
        
        /// <remarks/>
        public event GetItemsByFileMasterIdCompletedEventHandler GetItemsByFileMasterIdCompleted;
        
        /// <remarks/>
        public event GetItemsByIdsCompletedEventHandler GetItemsByIdsCompleted;
        
        /// <remarks/>
        public event GetAllItemPropertyDefinitionsCompletedEventHandler GetAllItemPropertyDefinitionsCompleted;
        
        /// <remarks/>
        public event UpdateItemPropertyDefinitionCompletedEventHandler UpdateItemPropertyDefinitionCompleted;
        
        /// <remarks/>
        public event AddItemPropertyDefinitionCompletedEventHandler AddItemPropertyDefinitionCompleted;
        
        /// <remarks/>
        public event DeleteUnitOfMeasureCompletedEventHandler DeleteUnitOfMeasureCompleted;
        
        /// <remarks/>
        public event AddUnitOfMeasureCompletedEventHandler AddUnitOfMeasureCompleted;
        
        /// <remarks/>
        public event UpdateUnitOfMeasureCompletedEventHandler UpdateUnitOfMeasureCompleted;
        
        /// <remarks/>
        public event GetUnitOfMeasureByIdCompletedEventHandler GetUnitOfMeasureByIdCompleted;
        
        /// <remarks/>
        public event GetUnitOfMeasureFamilyByUnitOfMeasureIdCompletedEventHandler GetUnitOfMeasureFamilyByUnitOfMeasureIdCompleted;
        
        /// <remarks/>
        public event GetAllBaseUnitsOfMeasureCompletedEventHandler GetAllBaseUnitsOfMeasureCompleted;
        
        /// <remarks/>
        public event GetAllUnitsOfMeasureCompletedEventHandler GetAllUnitsOfMeasureCompleted;
        
        /// <remarks/>
        public event GetNumberingSchemesBySchemeCategoryCompletedEventHandler GetNumberingSchemesBySchemeCategoryCompleted;
        
        /// <remarks/>
        public event AddItemNumberCompletedEventHandler AddItemNumberCompleted;
        
        /// <remarks/>
        public event AddItemNumbersCompletedEventHandler AddItemNumbersCompleted;
        
        /// <remarks/>
        public event ActivateNumberingSchemesCompletedEventHandler ActivateNumberingSchemesCompleted;
        
        /// <remarks/>
        public event DeactivateNumberingSchemesCompletedEventHandler DeactivateNumberingSchemesCompleted;
        
        /// <remarks/>
        public event DeleteUnusedItemNumbersCompletedEventHandler DeleteUnusedItemNumbersCompleted;
        
        /// <remarks/>
        public event SetDefaultNumberingSchemeCompletedEventHandler SetDefaultNumberingSchemeCompleted;
        
        /// <remarks/>
        public event AddNumberingSchemeCompletedEventHandler AddNumberingSchemeCompleted;
        
        /// <remarks/>
        public event UpdateNumberingSchemeCompletedEventHandler UpdateNumberingSchemeCompleted;
        
        /// <remarks/>
        public event DeleteNumberingSchemeCompletedEventHandler DeleteNumberingSchemeCompleted;
        
        /// <remarks/>
        public event GetLatestItemByItemNumberCompletedEventHandler GetLatestItemByItemNumberCompleted;
        
        /// <remarks/>
        public event DeleteItemPropertyDefinitionsCompletedEventHandler DeleteItemPropertyDefinitionsCompleted;
        
        /// <remarks/>
        public event GetAllPropertyDefinitionMappingsCompletedEventHandler GetAllPropertyDefinitionMappingsCompleted;
        
        /// <remarks/>
        public event GetMappablePropertyDefinitionsCompletedEventHandler GetMappablePropertyDefinitionsCompleted;
        
        /// <remarks/>
        public event UpdateAllPropertyDefinitionMappingsCompletedEventHandler UpdateAllPropertyDefinitionMappingsCompleted;
        
        /// <remarks/>
        public event GetAllItemTypesCompletedEventHandler GetAllItemTypesCompleted;
        
        /// <remarks/>
        public event GetItemTypeByIdCompletedEventHandler GetItemTypeByIdCompleted;
        
        /// <remarks/>
        public event AddItemTypeCompletedEventHandler AddItemTypeCompleted;
        
        /// <remarks/>
        public event UpdateItemTypeCompletedEventHandler UpdateItemTypeCompleted;
        
        /// <remarks/>
        public event UpdateAllItemTypesCompletedEventHandler UpdateAllItemTypesCompleted;
        
        /// <remarks/>
        public event DeleteItemTypeCompletedEventHandler DeleteItemTypeCompleted;
        
        /// <remarks/>
        public event SetItemRevisionFormatCompletedEventHandler SetItemRevisionFormatCompleted;
        
        /// <remarks/>
        public event GetDefaultRevisionFormatIdCompletedEventHandler GetDefaultRevisionFormatIdCompleted;
        
        /// <remarks/>
        public event GetAllRevisionFormatsCompletedEventHandler GetAllRevisionFormatsCompleted;
        
        /// <remarks/>
        public event AddRevisionFormatCompletedEventHandler AddRevisionFormatCompleted;
        
        /// <remarks/>
        public event GetAllRevisionSequenceSchemesCompletedEventHandler GetAllRevisionSequenceSchemesCompleted;
        
        /// <remarks/>
        public event AddRevisionSequenceSchemeCompletedEventHandler AddRevisionSequenceSchemeCompleted;
        
        /// <remarks/>
        public event EditItemLifeCycleStatesCompletedEventHandler EditItemLifeCycleStatesCompleted;
        
        /// <remarks/>
        public event UpdateLifeCycleStatesCompletedEventHandler UpdateLifeCycleStatesCompleted;
        
        /// <remarks/>
        public event UpdateLifeCycleStatesAndEffectivityCompletedEventHandler UpdateLifeCycleStatesAndEffectivityCompleted;
        
        /// <remarks/>
        public event UpdateAndCommitItemEffectivitiesCompletedEventHandler UpdateAndCommitItemEffectivitiesCompleted;
        
        /// <remarks/>
        public event UpdateAndCommitItemEffectivityCompletedEventHandler UpdateAndCommitItemEffectivityCompleted;
        
        /// <remarks/>
        public event GetRestorableItemsByItemMasterIdCompletedEventHandler GetRestorableItemsByItemMasterIdCompleted;
        
        /// <remarks/>
        public event RestoreItemCompletedEventHandler RestoreItemCompleted;
        
        /// <remarks/>
        public event GetItemsByFileIdCompletedEventHandler GetItemsByFileIdCompleted;
        
        /// <remarks/>
        public event GetAutoFileLockingCompletedEventHandler GetAutoFileLockingCompleted;
        
        /// <remarks/>
        public event SetAutoFileLockingCompletedEventHandler SetAutoFileLockingCompleted;
        
        /// <remarks/>
        public event RollbackItemLifeCycleStatesCompletedEventHandler RollbackItemLifeCycleStatesCompleted;
        
        /// <remarks/>
        public event CommitRollbackItemLifeCycleStatesCompletedEventHandler CommitRollbackItemLifeCycleStatesCompleted;
        
        /// <remarks/>
        public event UndoRollbackItemLifeCycleStatesCompletedEventHandler UndoRollbackItemLifeCycleStatesCompleted;
        
        /// <remarks/>
        public event GetWatermarkByItemIdAndFileIdCompletedEventHandler GetWatermarkByItemIdAndFileIdCompleted;
        
        /// <remarks/>
        public event GetItemBOMFileAssociationsByDateCompletedEventHandler GetItemBOMFileAssociationsByDateCompleted;
        
        /// <remarks/>
        public event UpdateWatermarkDefinitionsCompletedEventHandler UpdateWatermarkDefinitionsCompleted;
        
        /// <remarks/>
        public event GetAllWatermarksCompletedEventHandler GetAllWatermarksCompleted;
        
        /// <remarks/>
        public event GetEnableWatermarkingCompletedEventHandler GetEnableWatermarkingCompleted;
        
        /// <remarks/>
        public event SetEnableWatermarkingCompletedEventHandler SetEnableWatermarkingCompleted;
        
        /// <remarks/>
        public event GetAllPropertyConstraintsCompletedEventHandler GetAllPropertyConstraintsCompleted;
    }
}


#pragma warning restore 1591
