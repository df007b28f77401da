/*
 * Gathers, as one part of the partial ItemService SOAP client proxy built on
 * SoapHttpClientProtocol, the public completion events that callers can subscribe to. Each event
 * is named for an operation and typed by its own matching ...CompletedEventHandler delegate. No
 * logic lives here. Each field-like event only keeps the list of handlers attached to a single
 * proxy instance, so two proxies never share subscribers.
 */
namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// As a field-like event, this and every event below is backed by a private delegate that
        /// stays null until a handler is attached with +=, so any code raising it must test for
        /// null first; removing the last handler with -= returns it to null.
        /// </summary>
        public event UpdateItemsFromFilesCompletedEventHandler UpdateItemsFromFilesCompleted;
        
        /// <summary>
        /// An attached handler's delegate keeps its target object reachable for as long as this
        /// proxy is, so a short-lived listener should detach with -= before the proxy is kept
        /// around or reused elsewhere.
        /// </summary>
        public event UndoEditItemsCompletedEventHandler UndoEditItemsCompleted;
        
        public event AddItemRevisionCompletedEventHandler AddItemRevisionCompleted;
        
        /// <summary>
        /// EditItem and EditItems are separate events with separate delegate types; a listener
        /// attached only to EditItemCompleted receives nothing through it when the plural operation
        /// completes, and the same holds for the other singular and plural pairs below.
        /// </summary>
        public event EditItemCompletedEventHandler EditItemCompleted;
        
        public event EditItemsCompletedEventHandler EditItemsCompleted;
        
        public event GetAllLifeCycleDefinitionsCompletedEventHandler GetAllLifeCycleDefinitionsCompleted;
        
        public event GetLifeCycleDefinitionByIdCompletedEventHandler GetLifeCycleDefinitionByIdCompleted;
        
        /// <summary>
        /// The Update, Set and Get events for life-cycle definitions and transition actions are
        /// independent, so observing both a write and a later read needs two subscriptions.
        /// </summary>
        public event UpdateLifeCycleDefinitionCompletedEventHandler UpdateLifeCycleDefinitionCompleted;
        
        public event SetLifeCycleTransitionActionCompletedEventHandler SetLifeCycleTransitionActionCompleted;
        
        public event GetLifeCycleTransitionActionCompletedEventHandler GetLifeCycleTransitionActionCompleted;
        
        public event GetAttachmentsByItemIdCompletedEventHandler GetAttachmentsByItemIdCompleted;
        
        public event GetItemFileAssociationsByItemIdCompletedEventHandler GetItemFileAssociationsByItemIdCompleted;
        
        public event GetItemsByFileMasterIdCompletedEventHandler GetItemsByFileMasterIdCompleted;
        
        public event GetItemsByIdsCompletedEventHandler GetItemsByIdsCompleted;
        
        public event GetAllItemPropertyDefinitionsCompletedEventHandler GetAllItemPropertyDefinitionsCompleted;
        
        public event UpdateItemPropertyDefinitionCompletedEventHandler UpdateItemPropertyDefinitionCompleted;
        
        public event AddItemPropertyDefinitionCompletedEventHandler AddItemPropertyDefinitionCompleted;
        
        /// <summary>
        /// Delete, Add and Update for units of measure each keep their own handler list, and the
        /// four Get events after them are kept apart in the same way.
        /// </summary>
        public event DeleteUnitOfMeasureCompletedEventHandler DeleteUnitOfMeasureCompleted;
        
        public event AddUnitOfMeasureCompletedEventHandler AddUnitOfMeasureCompleted;
        
        public event UpdateUnitOfMeasureCompletedEventHandler UpdateUnitOfMeasureCompleted;
        
        public event GetUnitOfMeasureByIdCompletedEventHandler GetUnitOfMeasureByIdCompleted;
        
        public event GetUnitOfMeasureFamilyByUnitOfMeasureIdCompletedEventHandler GetUnitOfMeasureFamilyByUnitOfMeasureIdCompleted;
        
        public event GetAllBaseUnitsOfMeasureCompletedEventHandler GetAllBaseUnitsOfMeasureCompleted;
        
        public event GetAllUnitsOfMeasureCompletedEventHandler GetAllUnitsOfMeasureCompleted;
        
        public event GetNumberingSchemesBySchemeCategoryCompletedEventHandler GetNumberingSchemesBySchemeCategoryCompleted;
        
        public event AddItemNumberCompletedEventHandler AddItemNumberCompleted;
        
        public event AddItemNumbersCompletedEventHandler AddItemNumbersCompleted;
        
        /// <summary>
        /// Activate and Deactivate of numbering schemes are distinct events, so a handler attached
        /// to one is not invoked through the other.
        /// </summary>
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
        /// The plural UpdateAndCommitItemEffectivities and singular UpdateAndCommitItemEffectivity
        /// events likewise need separate handlers.
        /// </summary>
        public event UpdateAndCommitItemEffectivitiesCompletedEventHandler UpdateAndCommitItemEffectivitiesCompleted;
        
        public event UpdateAndCommitItemEffectivityCompletedEventHandler UpdateAndCommitItemEffectivityCompleted;
        
        public event GetRestorableItemsByItemMasterIdCompletedEventHandler GetRestorableItemsByItemMasterIdCompleted;
        
        public event RestoreItemCompletedEventHandler RestoreItemCompleted;
        
        public event GetItemsByFileIdCompletedEventHandler GetItemsByFileIdCompleted;
        
        /// <summary>
        /// Reading and writing the auto file locking setting report through two separate events,
        /// one per direction.
        /// </summary>
        public event GetAutoFileLockingCompletedEventHandler GetAutoFileLockingCompleted;
        
        public event SetAutoFileLockingCompletedEventHandler SetAutoFileLockingCompleted;
        
        /// <summary>
        /// Rollback, CommitRollback and UndoRollback of item life-cycle states each have their own
        /// event, so tracking every stage of a rollback means subscribing to all three.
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
        /// When several handlers are attached to one of these events, invoking the multicast
        /// delegate runs them in the order they were added, and an exception thrown by one handler
        /// stops the ones after it from running.
        /// </summary>
        public event SetEnableWatermarkingCompletedEventHandler SetEnableWatermarkingCompleted;
    }
}
