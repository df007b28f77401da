/*
 * Declares the completion events of the ItemService SOAP client, one public event per remote
 * operation. Each event has its own handler delegate type, so a subscriber receives results shaped
 * for that single operation. As a partial class, these members join the rest of ItemService, which
 * inherits URL, credential and timeout handling from SoapHttpClientProtocol. Nothing here raises
 * an event, and the code that does reads the field at that moment, so a handler attached after
 * that point is not called for that completion.
 */
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;
using ProductstreamItemEditor.ItemSvc;


namespace ProductstreamItemEditor.ItemSvc {
    using System.Xml.Serialization;

    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <summary>
        /// Each field-like event starts null and stays null until a handler is added with +=. Code
        /// that raises it must test for null first, or the call throws NullReferenceException when
        /// no one has subscribed.
        /// </summary>
        public event UpdateItemsFromFilesCompletedEventHandler UpdateItemsFromFilesCompleted;
        
        /// <summary>
        /// Adding the same handler twice makes it run twice per raise, while -= removes only one of
        /// those copies. Pair every += with exactly one -=.
        /// </summary>
        public event UndoEditItemsCompletedEventHandler UndoEditItemsCompleted;
        
        public event AddItemRevisionCompletedEventHandler AddItemRevisionCompleted;
        
        /// <summary>
        /// EditItem and EditItems have separate events, so a handler on one is not notified when
        /// the other completes.
        /// </summary>
        public event EditItemCompletedEventHandler EditItemCompleted;
        
        public event EditItemsCompletedEventHandler EditItemsCompleted;
        
        /// <summary>
        /// The life-cycle definition events share no handlers and none forwards to another, so
        /// subscribe to each one whose operation is started.
        /// </summary>
        public event GetAllLifeCycleDefinitionsCompletedEventHandler GetAllLifeCycleDefinitionsCompleted;
        
        public event GetLifeCycleDefinitionByIdCompletedEventHandler GetLifeCycleDefinitionByIdCompleted;
        
        public event UpdateLifeCycleDefinitionCompletedEventHandler UpdateLifeCycleDefinitionCompleted;
        
        public event SetLifeCycleTransitionActionCompletedEventHandler SetLifeCycleTransitionActionCompleted;
        
        public event GetLifeCycleTransitionActionCompletedEventHandler GetLifeCycleTransitionActionCompleted;
        
        public event GetAttachmentsByItemIdCompletedEventHandler GetAttachmentsByItemIdCompleted;
        
        public event GetItemFileAssociationsByItemIdCompletedEventHandler GetItemFileAssociationsByItemIdCompleted;
        
        public event GetItemsByFileMasterIdCompletedEventHandler GetItemsByFileMasterIdCompleted;
        
        /// <summary>
        /// The ItemService instance holds these delegates, which keeps every subscriber reachable
        /// for as long as the client object lives. Detach handlers from long-lived clients so their
        /// owners can be collected.
        /// </summary>
        public event GetItemsByIdsCompletedEventHandler GetItemsByIdsCompleted;
        
        public event GetAllItemPropertyDefinitionsCompletedEventHandler GetAllItemPropertyDefinitionsCompleted;
        
        public event UpdateItemPropertyDefinitionCompletedEventHandler UpdateItemPropertyDefinitionCompleted;
        
        public event AddItemPropertyDefinitionCompletedEventHandler AddItemPropertyDefinitionCompleted;
        
        /// <summary>
        /// Outside ItemService, code can only add or remove handlers on these public events. Only
        /// ItemService itself can invoke them or reset them to null.
        /// </summary>
        public event DeleteUnitOfMeasureCompletedEventHandler DeleteUnitOfMeasureCompleted;
        
        public event AddUnitOfMeasureCompletedEventHandler AddUnitOfMeasureCompleted;
        
        public event UpdateUnitOfMeasureCompletedEventHandler UpdateUnitOfMeasureCompleted;
        
        public event GetUnitOfMeasureByIdCompletedEventHandler GetUnitOfMeasureByIdCompleted;
        
        public event GetUnitOfMeasureFamilyByUnitOfMeasureIdCompletedEventHandler GetUnitOfMeasureFamilyByUnitOfMeasureIdCompleted;
        
        public event GetAllBaseUnitsOfMeasureCompletedEventHandler GetAllBaseUnitsOfMeasureCompleted;
        
        public event GetAllUnitsOfMeasureCompletedEventHandler GetAllUnitsOfMeasureCompleted;
        
        /// <summary>
        /// Activating and deactivating numbering schemes report through distinct events, so code
        /// that toggles a scheme must listen on both to see either outcome.
        /// </summary>
        public event GetNumberingSchemesBySchemeCategoryCompletedEventHandler GetNumberingSchemesBySchemeCategoryCompleted;
        
        public event AddItemNumberCompletedEventHandler AddItemNumberCompleted;
        
        public event AddItemNumbersCompletedEventHandler AddItemNumbersCompleted;
        
        public event ActivateNumberingSchemesCompletedEventHandler ActivateNumberingSchemesCompleted;
        
        public event DeactivateNumberingSchemesCompletedEventHandler DeactivateNumberingSchemesCompleted;
        
        public event DeleteUnusedItemNumbersCompletedEventHandler DeleteUnusedItemNumbersCompleted;
        
        public event SetDefaultNumberingSchemeCompletedEventHandler SetDefaultNumberingSchemeCompleted;
        
        public event AddNumberingSchemeCompletedEventHandler AddNumberingSchemeCompleted;
        
        public event UpdateNumberingSchemeCompletedEventHandler UpdateNumberingSchemeCompleted;
        
        public event DeleteNumberingSchemeCompletedEventHandler DeleteNumberingSchemeCompleted;
        
        public event GetLatestItemByItemNumberCompletedEventHandler GetLatestItemByItemNumberCompleted;
        
        public event DeleteItemPropertyDefinitionsCompletedEventHandler DeleteItemPropertyDefinitionsCompleted;
        
        public event GetAllPropertyDefinitionMappingsCompletedEventHandler GetAllPropertyDefinitionMappingsCompleted;
        
        public event GetMappablePropertyDefinitionsCompletedEventHandler GetMappablePropertyDefinitionsCompleted;
        
        public event UpdateAllPropertyDefinitionMappingsCompletedEventHandler UpdateAllPropertyDefinitionMappingsCompleted;
        
        public event GetAllItemTypesCompletedEventHandler GetAllItemTypesCompleted;
        
        public event GetItemTypeByIdCompletedEventHandler GetItemTypeByIdCompleted;
        
        public event AddItemTypeCompletedEventHandler AddItemTypeCompleted;
        
        public event UpdateItemTypeCompletedEventHandler UpdateItemTypeCompleted;
        
        /// <summary>
        /// UpdateItemType and UpdateAllItemTypes likewise complete on different events.
        /// </summary>
        public event UpdateAllItemTypesCompletedEventHandler UpdateAllItemTypesCompleted;
        
        public event DeleteItemTypeCompletedEventHandler DeleteItemTypeCompleted;
        
        public event SetItemRevisionFormatCompletedEventHandler SetItemRevisionFormatCompleted;
        
        public event GetDefaultRevisionFormatIdCompletedEventHandler GetDefaultRevisionFormatIdCompleted;
        
        public event GetAllRevisionFormatsCompletedEventHandler GetAllRevisionFormatsCompleted;
        
        public event AddRevisionFormatCompletedEventHandler AddRevisionFormatCompleted;
        
        public event GetAllRevisionSequenceSchemesCompletedEventHandler GetAllRevisionSequenceSchemesCompleted;
        
        public event AddRevisionSequenceSchemeCompletedEventHandler AddRevisionSequenceSchemeCompleted;
        
        public event EditItemLifeCycleStatesCompletedEventHandler EditItemLifeCycleStatesCompleted;
        
        public event UpdateLifeCycleStatesCompletedEventHandler UpdateLifeCycleStatesCompleted;
        
        public event UpdateLifeCycleStatesAndEffectivityCompletedEventHandler UpdateLifeCycleStatesAndEffectivityCompleted;
        
        /// <summary>
        /// The plural UpdateAndCommitItemEffectivities and the singular
        /// UpdateAndCommitItemEffectivity each have their own event, and a handler for one does not
        /// fire for the other.
        /// </summary>
        public event UpdateAndCommitItemEffectivitiesCompletedEventHandler UpdateAndCommitItemEffectivitiesCompleted;
        
        public event UpdateAndCommitItemEffectivityCompletedEventHandler UpdateAndCommitItemEffectivityCompleted;
        
        public event GetRestorableItemsByItemMasterIdCompletedEventHandler GetRestorableItemsByItemMasterIdCompleted;
        
        public event RestoreItemCompletedEventHandler RestoreItemCompleted;
        
        public event GetItemsByFileIdCompletedEventHandler GetItemsByFileIdCompleted;
        
        public event GetAutoFileLockingCompletedEventHandler GetAutoFileLockingCompleted;
        
        public event SetAutoFileLockingCompletedEventHandler SetAutoFileLockingCompleted;
        
        /// <summary>
        /// The rollback group has three events: rollback, commit of the rollback, and undo of the
        /// rollback. A caller tracking that sequence subscribes to each step it starts.
        /// </summary>
        public event RollbackItemLifeCycleStatesCompletedEventHandler RollbackItemLifeCycleStatesCompleted;
        
        public event CommitRollbackItemLifeCycleStatesCompletedEventHandler CommitRollbackItemLifeCycleStatesCompleted;
        
        public event UndoRollbackItemLifeCycleStatesCompletedEventHandler UndoRollbackItemLifeCycleStatesCompleted;
        
        public event GetWatermarkByItemIdAndFileIdCompletedEventHandler GetWatermarkByItemIdAndFileIdCompleted;
        
        public event GetItemBOMFileAssociationsByDateCompletedEventHandler GetItemBOMFileAssociationsByDateCompleted;
        
        public event UpdateWatermarkDefinitionsCompletedEventHandler UpdateWatermarkDefinitionsCompleted;
        
        public event GetAllWatermarksCompletedEventHandler GetAllWatermarksCompleted;
        
        public event GetEnableWatermarkingCompletedEventHandler GetEnableWatermarkingCompleted;
        
        /// <summary>
        /// Get and Set pairs such as GetEnableWatermarking and SetEnableWatermarking are separate
        /// events too. Reading a setting back after changing it therefore needs a handler on the
        /// Get event as well.
        /// </summary>
        public event SetEnableWatermarkingCompletedEventHandler SetEnableWatermarkingCompleted;
    }
}
