/*
 * Exposes item, bill-of-materials, lifecycle, numbering, unit-of-measure, property-definition and
 * watermark operations of a remote item service as static methods that each take a
 * SecurityContext. Each method that contacts the service, except Discover, first builds a fresh
 * ItemServiceWse through GetService, which points the proxy at the context's RemoteHost, sets its
 * timeout and attaches a new security header; no proxy or other state is kept between calls. Most
 * methods then wrap that proxy in a SyncWebService and invoke a remote operation by its string
 * name with an object array of arguments, casting the untyped result to the expected type. A
 * smaller group calls typed proxy methods directly, which is the path used wherever results come
 * back as out parameters. Because operation names and argument arrays are plain data on the
 * by-name path, the compiler checks neither the name nor the count, order or types of the
 * arguments.
 */
using System;
using System.Web.Services;
using Connectivity.Proxies.Item.ItemServiceProxy;
using Connectivity.Proxies.Utils;

namespace Connectivity.Proxies.Item
{
    using Item = Connectivity.Proxies.Item.ItemServiceProxy.Item;

    /// <summary>
    /// Has only static methods and no fields, so the wrappers share no client-side state and
    /// callers never need an instance; two calls made one after the other are independent on this
    /// side.
    /// </summary>
    public class ItemServiceMethods
    {
        /// <summary>
        /// Builds a configured proxy for a single operation. The steps run in order: construct with
        /// the context, replace Url using the context's RemoteHost, replace Timeout, then attach a
        /// new SecurityHeader and call UpdateSecurityHeaderValue. A null secCtxt reaches
        /// secCtxt.RemoteHost and throws NullReferenceException there, unless the constructor has
        /// already failed on it.
        /// </summary>
        public static Connectivity.Proxies.Item.ItemServiceProxy.ItemServiceWse GetService(Connectivity.Proxies.Utils.SecurityContext secCtxt) 
        {
            // The same context is handed to the constructor here and read again below for
            // RemoteHost, so both the proxy's setup and its target address come from one context.
            Connectivity.Proxies.Item.ItemServiceProxy.ItemServiceWse wse = new Connectivity.Proxies.Item.ItemServiceProxy.ItemServiceWse( secCtxt );
            // The Url read here is whatever the proxy starts with; the value
            // AdjustWebMethodUrlHostName returns replaces it, so every request sent through this
            // proxy goes to the address derived from RemoteHost.
            wse.Url = Connectivity.Proxies.Utils.SecurityUtilities.AdjustWebMethodUrlHostName(wse.Url, secCtxt.RemoteHost);
            // The proxy's starting Timeout is fed in and the result is written back, so
            // GetWebMethodTimeout decides the final timeout from that starting value.
            wse.Timeout = SecurityUtilities.GetWebMethodTimeout(wse.Timeout);           
            // A new header object is created on every call and assigned before
            // UpdateSecurityHeaderValue runs, so that method works on a header that belongs to
            // this proxy alone rather than one reused from an earlier call.
            wse.SecurityHeaderValue = new SecurityHeader();
            wse.UpdateSecurityHeaderValue();

            // The caller owns the returned proxy; the wrappers below use it for exactly one
            // operation and then let it go.
            return wse;
        }

        /// <summary>
        /// Takes a proxy that GetService has already configured and wraps it so remote operations
        /// can be invoked by name. A new wrapper is made on every call and nothing is cached, so
        /// the wrapper lives only as long as the calling method uses it.
        /// </summary>
        public static Connectivity.Proxies.Utils.SyncWebService GetSyncService (Connectivity.Proxies.Item.ItemServiceProxy.ItemServiceWse wse)
        {
            Connectivity.Proxies.Utils.SyncWebService webService = new SyncWebService(wse);
            return webService;
        }

        /// <summary>
        /// Unlike GetService, builds the proxy with the parameterless constructor and takes a bare
        /// host string instead of a SecurityContext, so no timeout is adjusted and no security
        /// header is attached before Discover runs.
        /// </summary>
        public static void Discover(string host) 
        { 
            Connectivity.Proxies.Item.ItemServiceProxy.ItemServiceWse wse = new Connectivity.Proxies.Item.ItemServiceProxy.ItemServiceWse();
            // Same URL rewriting as GetService, but driven by the host argument rather than a
            // context's RemoteHost.
            wse.Url = Connectivity.Proxies.Utils.SecurityUtilities.AdjustWebMethodUrlHostName(wse.Url, host);
            wse.Discover();
        }

        /// <summary>
        /// Sends the whole revs array as a single argument in one UpdateAndCommitItems call and
        /// discards whatever the call returns, so callers get no updated items back from this
        /// wrapper.
        /// </summary>
        public static void UpdateItemRevisions(SecurityContext secCtxt, Item[] revs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("UpdateAndCommitItems", new object[]{revs});
        }

        /// <summary>
        /// Calls the typed proxy method directly rather than by name and overwrites the caller's
        /// revision with the Item the service returns; if that result is null, the caller's
        /// variable becomes null. Arguments go in signature order and activeInputs is passed
        /// through unchanged.
        /// </summary>
        public static void UpdateItemRevision(SecurityContext secCtxt, ref Item revision, long primary, long[] secondary, long[] stdComps, Attmt[] attachments, PropInst[] userDefinedProperties, int activeInputs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            revision = wse.UpdateAndCommitItem(revision, primary, secondary, stdComps, attachments, userDefinedProperties, activeInputs);
        }

        /// <summary>
        /// Same as the overload above, for callers that have no stdComps array.
        /// </summary>
        public static void UpdateItemRevision(SecurityContext secCtxt, ref Item revision, long primary, long[] secondary, Attmt[] attachments, PropInst[] userDefinedProperties, int activeInputs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            // Sends no standard-component links to UpdateAndCommitItem.
            revision = wse.UpdateAndCommitItem(revision, primary, secondary, null, attachments, userDefinedProperties, activeInputs);
        }

        /// <summary>
        /// Shares the UpdateItemRevision name with the overloads above but updates the first-level
        /// BOM links of one item iteration through UpdateAndCommitItemBOM and returns the resulting
        /// ItemBOM. The cast throws InvalidCastException if the result is of another type and
        /// yields null if the result is null.
        /// </summary>
        public static Connectivity.Proxies.Item.ItemServiceProxy.ItemBOM UpdateItemRevision(Connectivity.Proxies.Utils.SecurityContext secCtxt, 
                                                             long itemIterationId, 
                                                             Connectivity.Proxies.Item.ItemServiceProxy.ItemAssoc[] firstLevelBOMLinks)
        {
            Connectivity.Proxies.Item.ItemServiceProxy.ItemServiceWse wse = GetService(secCtxt);
            Connectivity.Proxies.Utils.SyncWebService webService = GetSyncService(wse);
            return (Connectivity.Proxies.Item.ItemServiceProxy.ItemBOM)webService.CallMethod("UpdateAndCommitItemBOM", new object[] { itemIterationId, firstLevelBOMLinks });
        }

        public static object[] GetCopyItemRevisionRestrictions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] itemRevisionIDs)
        {
            return null;
        }

        public static Item CopyItemRevision(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemRevisionID)
        {
            return null;
        }

        /// <summary>
        /// Sends the item master ids as one array in a single DeleteItems call; nothing is returned
        /// to the caller.
        /// </summary>
        public static void DeleteItems(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] itemMasterIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("DeleteItems", new object[]{itemMasterIds});
        }

        /// <summary>
        /// Only rev.RevId is sent, so a null rev throws NullReferenceException while the argument
        /// array is built, after the proxy is set up but before any remote call. The remote
        /// operation is GetNextRevisionNumbersByItemRevisionId, not a name matching this wrapper.
        /// </summary>
        public static string[] GetNextRevisionOptionsByRevisionId(Connectivity.Proxies.Utils.SecurityContext secCtxt, Item rev)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (string[]) sync.CallMethod("GetNextRevisionNumbersByItemRevisionId", new object[] { rev.RevId });
        }

        /// <summary>
        /// Sends the revision's RevId and RevNum, then stores the returned Item in the caller's
        /// variable and also returns it, so both refer to the same object afterwards. A null
        /// itemRevision throws before the remote call is made.
        /// </summary>
        public static Item UpdateRevisionNumber(Connectivity.Proxies.Utils.SecurityContext secCtxt, ref Item itemRevision)
        {
            ItemServiceWse wse = GetService(secCtxt);
            itemRevision = (Item)GetSyncService(wse).CallMethod("UpdateAndCommitItemRevisionNumber", new object[] { itemRevision.RevId, itemRevision.RevNum });
            return itemRevision;
        }

        /// <summary>
        /// Maps to the remote UndoEditItems rather than to an operation named for deletion; iterIds
        /// are sent as one array and nothing is returned.
        /// </summary>
        public static void DeleteItemIterations(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] iterIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("UndoEditItems", new object[] { iterIds });
        }

        /// <summary>
        /// Tip in this wrapper's name corresponds to Latest in the remote operation name; the same
        /// mapping holds for GetTipItemRevisionsByItemMasterIds and GetAllTipItemRevisions below.
        /// </summary>
        public static Item GetTipItemRevisionByItemMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item)sync.CallMethod("GetLatestItemByItemMasterId", new object[] { itemId });
        }

        public static Item[] GetTipItemRevisionsByItemMasterIds(SecurityContext secCtxt, long[] itemIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[])sync.CallMethod("GetLatestItemsByItemMasterIds", new object[]{itemIds});
        }

        /// <summary>
        /// Uses the CallMethod form that takes only an operation name, as the other parameterless
        /// queries in this class do, apart from GetAllBOMStructureTypes.
        /// </summary>
        public static Item[] GetAllTipItemRevisions(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        { 
            ItemServiceWse wse = GetService(secCtxt);
            return (Item[]) GetSyncService(wse).CallMethod("GetAllLatestItems");
        }

        /// <summary>
        /// History here means the Item array the remote GetItemsByItemMasterId returns for one
        /// master id; no sorting or filtering happens on the client.
        /// </summary>
        public static Item[] GetItemRevisionHistoryByItemMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[]) sync.CallMethod("GetItemsByItemMasterId", new object[] { itemId });
        }

        /// <summary>
        /// Passes an explicit empty argument array instead of the name-only CallMethod form that
        /// the other parameterless queries use.
        /// </summary>
        public static BOMStruct[] GetAllBOMStructureTypes(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (BOMStruct[])GetSyncService(wse).CallMethod("GetAllBOMStructures", new object[0]); 
        }

        /// <summary>
        /// The eight arguments are packed in signature order: the two iteration ids, the two dates,
        /// the two BOM types, the options and the property list ids. Since the array is untyped,
        /// swapping a primary value with its secondary counterpart of the same type would still
        /// compile and change what the service receives.
        /// </summary>
        public static ItemBOMAndDiff BOMCompare(Connectivity.Proxies.Utils.SecurityContext secCtxt, long primItemIterId, long secItemIterId, DateTime primaryDate, DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] properytListIDs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemBOMAndDiff)sync.CallMethod("CompareItemBOMs", new object[] { primItemIterId, secItemIterId, primaryDate, secondaryDate, primaryType, secondaryType, options, properytListIDs });
        }

        /// <summary>
        /// Returns a single ReleasedItems object for one master id rather than an array.
        /// </summary>
        public static ReleasedItems GetReleasedRevisionsByItemMasterId(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemMasterId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ReleasedItems)sync.CallMethod("GetReleasedItemsByItemMasterId", new object[] { itemMasterId });
        }

        /// <summary>
        /// Arguments are sent in signature order: master id, date, BOM type, options. Reordering
        /// the array would still compile, because CallMethod takes them as plain objects.
        /// </summary>
        public static ItemBOM GetAllBOMLinksAndRevisionsByDate(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemMasterId, DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemBOM)sync.CallMethod("GetItemBOMByDate", new object[] { itemMasterId, dateOfInterest, type, options });
        }

        /// <summary>
        /// childItemIterationIDs, quantities and isStatic go over as three separate arrays,
        /// unchanged and in this order; no length or null check happens on the client, so the
        /// arrays reach the service exactly as given.
        /// </summary>
        public static ItemBOM AddItemIterationBOMLinks(Connectivity.Proxies.Utils.SecurityContext secCtxt, long parentItemIterationID, long[] childItemIterationIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemBOM)sync.CallMethod("AddItemBOMAssociations", new object[] { parentItemIterationID, childItemIterationIDs, quantities, isStatic, options });
        }

        /// <summary>
        /// Same argument shape as AddItemIterationBOMLinks; only the remote operation name,
        /// UpdateItemBOMAssociations, differs.
        /// </summary>
        public static ItemBOM UpdateItemIterationBOMLinks(Connectivity.Proxies.Utils.SecurityContext secCtxt, long parentItemIterationID, long[] childItemIterationIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemBOM)sync.CallMethod("UpdateItemBOMAssociations", new object[] { parentItemIterationID, childItemIterationIDs, quantities, isStatic, options });
        }

        /// <summary>
        /// Sends the parent iteration id, one array of child iteration ids and the options; the
        /// array's order is passed through as the caller built it.
        /// </summary>
        public static ItemBOM ReorderItemIterationBOMLinks(Connectivity.Proxies.Utils.SecurityContext secCtxt, long parentItemIterationID, long[] allImmediateChildrenItemIterationIDs, BOMViewEditOptions options)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemBOM)sync.CallMethod("ReorderItemBOM", new object[] { parentItemIterationID, allImmediateChildrenItemIterationIDs, options });
        }

        /// <summary>
        /// Takes an id array named for dependencies rather than for children, unlike the add and
        /// update wrappers above; it is passed unchanged to DeleteItemBOMAssociations.
        /// </summary>
        public static ItemBOM DeleteItemIterationBOMLinks(Connectivity.Proxies.Utils.SecurityContext secCtxt, long parentItemIterationID, long[] itemIterationDependancyIDs, BOMViewEditOptions options)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemBOM)sync.CallMethod("DeleteItemBOMAssociations", new object[] { parentItemIterationID, itemIterationDependancyIDs, options });
        }

        /// <summary>
        /// Calls the remote GetAllItemPropertyDefinitionsExtended;
        /// GetAllUserDefinedPropertyDefinitions further down calls GetAllItemPropertyDefinitions,
        /// so these two wrappers reach different operations despite their similar names.
        /// </summary>
        public static PropDef[] GetAllItemPropertyDefinitions(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (PropDef[])GetSyncService(wse).CallMethod("GetAllItemPropertyDefinitionsExtended");
        }

        /// <summary>
        /// Both id arrays are sent unchanged in one call; the result is cast to PropInst[] and is
        /// null if the service returns null.
        /// </summary>
        public static PropInst[] GetItemProperties(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] itemIterationIds, long[] properytListIDs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropInst[])sync.CallMethod("GetItemProperties", new object[] { itemIterationIds, properytListIDs });
        }

        /// <summary>
        /// bRequestLatestOnly is forwarded as the second argument; this wrapper does no filtering
        /// of its own on the returned Item array.
        /// </summary>
        public static Item[] FindItemRevisionsBySearchConditions(Connectivity.Proxies.Utils.SecurityContext secCtxt, SrchCond[] searchConditions, bool bRequestLatestOnly)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[])sync.CallMethod("FindItemRevisionsBySearchConditions", new object[] { searchConditions, bRequestLatestOnly });
        }

        /// <summary>
        /// Reference designator definitions come from GetAllReferenceDesignatorPropertyDefinitions;
        /// the companion wrapper below reads their values through GetReferenceDesignatorProperties.
        /// </summary>
        public static PropDef[] GetAllItemRefDesPropertyDefinitions(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (PropDef[])GetSyncService(wse).CallMethod("GetAllReferenceDesignatorPropertyDefinitions");
        }

        public static PropInst[] GetItemRefDesProperties(Connectivity.Proxies.Utils.SecurityContext secCtxt,long[] itemRefDesIterationIDs, long[] properytListIDs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropInst[])sync.CallMethod("GetReferenceDesignatorProperties", new object[] { itemRefDesIterationIDs, properytListIDs });
        }

        /// <summary>
        /// Sends the file iteration ids in one call and returns the combined items-and-files object
        /// the service produces.
        /// </summary>
        public static Connectivity.Proxies.Item.ItemServiceProxy.ItemsAndFiles PromoteFiles(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] fileIterationIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemsAndFiles)sync.CallMethod("PromoteFiles", new object[] { fileIterationIds });
        }

        /// <summary>
        /// Takes only an item type id; every value on the new Item comes from the service's
        /// response.
        /// </summary>
        public static Item AddItemRevision(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemTypeID)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item)sync.CallMethod("AddItemRevision", new object[] { itemTypeID });
        }

        /// <summary>
        /// Single-revision form that calls EditItem; EditItemRevisions below is the array form and
        /// calls EditItems.
        /// </summary>
        public static Item EditItemRevision(Connectivity.Proxies.Utils.SecurityContext secCtxt, long revId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item)sync.CallMethod("EditItem", new object[]{ revId });
        }

        public static Item[] EditItemRevisions(SecurityContext secCtxt, long[] revIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[]) sync.CallMethod("EditItems", new object[]{revIds});
        }

        /// <summary>
        /// Sends item revision ids to UpdateItemsFromFiles and returns the combined items-and-files
        /// result, as PromoteFiles does.
        /// </summary>
        public static ItemsAndFiles UpdateItemsFromFiles(SecurityContext secCtxt, long[] itemRevisionIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemsAndFiles) sync.CallMethod("UpdateItemsFromFiles",new object[]{itemRevisionIds});
        }

        public static LfCycDef[] GetAllLifeCycleDefs(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (LfCycDef[])GetSyncService(wse).CallMethod("GetAllLifeCycleDefinitions");
        }

        /// <summary>
        /// Looks up one lifecycle definition by id; the cast gives null if the service returns
        /// null.
        /// </summary>
        public static LfCycDef GetLifeCycleDefById(Connectivity.Proxies.Utils.SecurityContext secCtxt, long id)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (LfCycDef)sync.CallMethod("GetLifeCycleDefinitionById", new object[] { id });
        }

        /// <summary>
        /// The result is unboxed with a (long) cast, so a null result throws NullReferenceException
        /// and a boxed value of another numeric type, such as an int, throws InvalidCastException
        /// instead of being converted.
        /// </summary>
        public static long GetLifeCycleTransitionAction(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fromState, long toState)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (long)sync.CallMethod("GetLifeCycleTransitionAction", new object[]{fromState, toState});
        }

        /// <summary>
        /// fromState, toState and action are sent in that order; nothing is returned.
        /// </summary>
        public static void SetLifeCycleTransitionAction(Connectivity.Proxies.Utils.SecurityContext secCtxt, long fromState, long toState, long action)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("SetLifeCycleTransitionAction", new object[]{fromState, toState, action});
        }

        /// <summary>
        /// The whole definition object is sent to UpdateLifeCycleDefinition and nothing is
        /// returned, so the caller's def is not refreshed with any values the service may set.
        /// </summary>
        public static void SetLifeCycleDef(SecurityContext secCtxt, Connectivity.Proxies.Item.ItemServiceProxy.LfCycDef def)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("UpdateLifeCycleDefinition", new object[]{def});
        }

        /// <summary>
        /// Looks up items by file master id through GetItemsByFileMasterId;
        /// GetItemRevisionsByFileId further down is the form that takes a file id.
        /// </summary>
        public static Item[] GetItemRevisionsByFileMasterId(SecurityContext secCtxt, long fileMasterID)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[]) sync.CallMethod("GetItemsByFileMasterId", new object[]{fileMasterID});
        }

        public static Item[] GetItemRevisionsByItemIds(SecurityContext secCtxt, long[] itemIDs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[]) sync.CallMethod("GetItemsByIds", new object[]{itemIDs});
        }

        /// <summary>
        /// Calls the remote GetAllItemPropertyDefinitions, the operation name that
        /// GetAllItemPropertyDefinitions in this class does not use.
        /// </summary>
        public static PropDef[] GetAllUserDefinedPropertyDefinitions(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (PropDef[]) GetSyncService(wse).CallMethod("GetAllItemPropertyDefinitions");
        }

        public static long[] GetUserDefinedPropertyDefinitionIdsByItemTypeId(SecurityContext secCtxt, long itemTypeID)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (long[]) sync.CallMethod("GetItemPropertyDefinitionIdsByItemTypeId", new object[]{itemTypeID});
        }

        /// <summary>
        /// The five arguments are packed in signature order. defaultValue and the entries of
        /// valueList are typed as object, so they are sent with whatever runtime types the caller
        /// supplied and are not checked against dataType here.
        /// </summary>
        public static PropDef AddUserDefinedPropertyDefinition(SecurityContext secCtxt, string propertyIdentifier,
            string dataType, 
            object defaultValue,
            object[] valueList, 
            bool allowDuplicateNames)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropDef) sync.CallMethod("AddItemPropertyDefinition", new object[] {
																						 propertyIdentifier, 
																						 dataType, 
																						 defaultValue,
																						 valueList,
																						 allowDuplicateNames
																					  });                                                
        }

        /// <summary>
        /// Takes an item iteration id although the remote operation name ends in ItemId; the same
        /// holds for GetItemFileLinksByItemIterationId below.
        /// </summary>
        public static Attmt[] GetAttachmentsByItemIterationId(SecurityContext secCtxt, long iterId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Attmt[])  sync.CallMethod("GetAttachmentsByItemId", new object[] {iterId});
        }

        public static ItemFileAssoc[] GetItemFileLinksByItemIterationId(SecurityContext secCtxt, long iterId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemFileAssoc[])sync.CallMethod("GetItemFileAssociationsByItemId", new object[] {iterId});
        }

        /// <summary>
        /// Deletes by unit id only; nothing is returned.
        /// </summary>
        public static void DeleteUnitOfMeasure(SecurityContext secCtxt, long uomID)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("DeleteUnitOfMeasure", new object[]{uomID});
        }

        /// <summary>
        /// Rather than sending the object, unpacks UnitName, Abbr, Conversion and BaseUofMID and
        /// sends those four values; any other member UofM carries is not sent, and the created unit
        /// comes back from the service. A null UofM throws while the array is built, before the
        /// remote call.
        /// </summary>
        public static UnitOfMeasure AddUnitOfMeasure(SecurityContext secCtxt, UnitOfMeasure UofM)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (UnitOfMeasure) sync.CallMethod("AddUnitOfMeasure", new object[]{ UofM.UnitName, UofM.Abbr, UofM.Conversion, UofM.BaseUofMID});
        }

        /// <summary>
        /// Unlike AddUnitOfMeasure, sends the whole UofM object and returns nothing.
        /// </summary>
        public static void UpdateUnitOfMeasure(SecurityContext secCtxt, UnitOfMeasure UofM)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("UpdateUnitOfMeasure", new object[] {UofM});
        }

        public static UnitOfMeasure GetUnitOfMeasureById(SecurityContext secCtxt, long uomId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (UnitOfMeasure) sync.CallMethod("GetUnitOfMeasureById", new object[]{uomId});
        }

        /// <summary>
        /// Given one unit id, returns the array GetUnitOfMeasureFamilyByUnitOfMeasureId produces;
        /// no grouping is done on the client.
        /// </summary>
        public static UnitOfMeasure[] GetUnitOfMeasureFamilyByUnitOfMeasureId(SecurityContext secCtxt, long uomId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (UnitOfMeasure[]) sync.CallMethod("GetUnitOfMeasureFamilyByUnitOfMeasureId", new object[] {uomId});
        }

        public static UnitOfMeasure[] GetAllUnitsOfMeasure(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (UnitOfMeasure[]) GetSyncService(wse).CallMethod("GetAllUnitsOfMeasure");
        }

        /// <summary>
        /// Name-only call like GetAllUnitsOfMeasure, reaching GetAllBaseUnitsOfMeasure instead.
        /// </summary>
        public static UnitOfMeasure[] GetAllBaseUnitsOfMeasure(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (UnitOfMeasure[]) GetSyncService(wse).CallMethod("GetAllBaseUnitsOfMeasure");
        }

        /// <summary>
        /// The NumSchmType value is sent as the only argument and the matching schemes come back as
        /// an array.
        /// </summary>
        public static NumSchm[] GetNumberingSchemesBySchemeCategory(SecurityContext secCtxt, NumSchmType sc)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (NumSchm[]) sync.CallMethod("GetNumberingSchemesBySchemeCategory", new object[]{sc});
        }

        /// <summary>
        /// Single form of number creation: one master id, one scheme id and one string array of
        /// field inputs, sent in that order.
        /// </summary>
        public static ItemNum AddItemNumber(SecurityContext secCtxt, 
            long itemMasterId, 
            long numberingSchemeId, 
            string[] fieldInputs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemNum) sync.CallMethod("AddItemNumber", new object[]{
						   itemMasterId,
						   numberingSchemeId,
						   fieldInputs
					   });
        }

        /// <summary>
        /// Batch form of AddItemNumber with a jagged fieldInputs array; the three arrays are sent
        /// unchanged with no length check on the client.
        /// </summary>
        public static ItemNum[] AddItemNumbers(SecurityContext secCtxt, 
            long[] itemMasterIds, 
            long[] numberingSchemeIds, 
            string[][] fieldInputs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemNum[]) sync.CallMethod("AddItemNumbers", new object[]{
						  itemMasterIds,
						  numberingSchemeIds,
						  fieldInputs
					  });
        }

        /// <summary>
        /// Add returns the NumSchm the service produces, while UpdateNumberingScheme below sends
        /// the object and returns nothing.
        /// </summary>
        public static NumSchm AddNumberingScheme(SecurityContext secCtxt, NumSchm nsd)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (NumSchm) sync.CallMethod("AddNumberingScheme", new object[] { nsd });
        }

        public static void UpdateNumberingScheme(SecurityContext secCtxt, NumSchm nsd)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("UpdateNumberingScheme", new object[] { nsd });
        }

        public static void DeleteNumberingScheme(SecurityContext secCtxt, long schemeId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("DeleteNumberingScheme", new object[] {schemeId});
        }

        /// <summary>
        /// Activation and deactivation both take an id array and return the affected schemes as an
        /// array.
        /// </summary>
        public static NumSchm[] ActivateNumberingSchemes(SecurityContext secCtxt, long[] schemeIds)
        {        
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (NumSchm[]) sync.CallMethod("ActivateNumberingSchemes", new object[] { schemeIds });
        }

        public static NumSchm[] DeactivateNumberingSchemes(SecurityContext secCtxt, long[] schemeIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (NumSchm[]) sync.CallMethod("DeactivateNumberingSchemes", new object[] { schemeIds });
        }

        /// <summary>
        /// Sends item master ids to DeleteUnusedItemNumbers; nothing is returned.
        /// </summary>
        public static void DeleteUnusedItemNumbers(SecurityContext secCtxt, long[] itemMasterIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("DeleteUnusedItemNumbers", new object[] {itemMasterIds});
        }

        public static void SetDefaultNumberingScheme(SecurityContext secCtxt, long schemeId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("SetDefaultNumberingScheme", new object[] {schemeId});
        }

        /// <summary>
        /// Looks up by the item number string; the string is sent as given, including null.
        /// </summary>
        public static Item GetLatestItemRevisionByItemNumber(SecurityContext secCtxt, string itemNumber)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item) sync.CallMethod("GetLatestItemByItemNumber", new object[] {itemNumber});
        }

        /// <summary>
        /// Deletes by definition ids through the remote DeleteItemPropertyDefinitions; nothing is
        /// returned.
        /// </summary>
        public static void DeleteUserDefinedPropertyDefinitions(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] propertyDefIDs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("DeleteItemPropertyDefinitions", new object[]{propertyDefIDs});
        }

        public static PropDefMap[] GetAllPropertyDefMappings(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (PropDefMap[])GetSyncService(wse).CallMethod("GetAllPropertyDefinitionMappings");
        }

        /// <summary>
        /// The mapping kind and the entity class are sent in that order to
        /// GetMappablePropertyDefinitions.
        /// </summary>
        public static PropDef[] GetMappablePropertyDefs(SecurityContext secCtxt, SupportedMap supportedMapping, PropDefType entityClass)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropDef[])sync.CallMethod("GetMappablePropertyDefinitions", new object[] { supportedMapping, entityClass });
        }

        /// <summary>
        /// Sends the full mapping array in one call and returns the array the service sends back.
        /// </summary>
        public static PropDefMap[] UpdateAllPropertyDefMappings(SecurityContext secCtxt, PropDefMap[] pdms)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropDefMap[])sync.CallMethod("UpdateAllPropertyDefinitionMappings", new object[]{pdms});
        }

        public static ItemTyp[] GetAllItemTypes(Connectivity.Proxies.Utils.SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (ItemTyp[]) GetSyncService(wse).CallMethod("GetAllItemTypes");
        }

        public static ItemTyp GetItemTypeById(SecurityContext secCtxt, long itemTypeId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemTyp) sync.CallMethod("GetItemTypeById", new object[]{ itemTypeId});
        }

        /// <summary>
        /// Sends the type name and an array of property definition ids; the new ItemTyp comes from
        /// the service.
        /// </summary>
        public static ItemTyp AddItemType(SecurityContext secCtxt, string name, long[] propertyDefIdArray)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemTyp) sync.CallMethod("AddItemType", new object[]{name, propertyDefIdArray});
        }

        /// <summary>
        /// Single update returns nothing, while UpdateAllItemTypes below returns the updated array.
        /// </summary>
        public static void UpdateItemType(SecurityContext secCtxt, ItemTyp itemType)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("UpdateItemType", new object[] {itemType});
        }

        public static ItemTyp[] UpdateAllItemTypes(SecurityContext secCtxt, ItemTyp[] itemTypeArray)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemTyp[]) sync.CallMethod("UpdateAllItemTypes", new object[] {itemTypeArray});
        }

        public static void DeleteItemType(SecurityContext secCtxt, long itemTypeId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("DeleteItemType", new object[] {itemTypeId});
        }

        /// <summary>
        /// Setter and getter use different remote names: SetItemRevisionFormat here,
        /// GetDefaultRevisionFormatId below.
        /// </summary>
        public static void SetItemRevisionFormat(SecurityContext secCtxt, long revisionFormatID)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("SetItemRevisionFormat", new object[]{revisionFormatID});
        }

        /// <summary>
        /// Unboxes with a (long) cast, so a null or non-long result throws, as in
        /// GetLifeCycleTransitionAction.
        /// </summary>
        public static long GetDefaultRevisionFormat(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (long)GetSyncService(wse).CallMethod("GetDefaultRevisionFormatId");
        }

        /// <summary>
        /// Sends the whole PropDef object to UpdateItemPropertyDefinition; nothing is returned.
        /// </summary>
        public static void UpdateUserDefinedPropertyDefinition(SecurityContext secCtxt, PropDef pd)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("UpdateItemPropertyDefinition", new object[] {pd});
        }

        public static RevFormat[] GetAllRevisionFormats(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (RevFormat[]) GetSyncService(wse).CallMethod("GetAllRevisionFormats");
        }

        /// <summary>
        /// Sends name, sequenceSchemeId, the separator char array and initialRevisionOverride in
        /// signature order; the new RevFormat comes from the service.
        /// </summary>
        public static RevFormat AddRevisionFormat (SecurityContext secCtxt, string name, long sequenceSchemeId,
                                        char[] sequenceSchemeSeparatorArray, string initialRevisionOverride)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (RevFormat) sync.CallMethod("AddRevisionFormat", new object[]{name, 
                                                              sequenceSchemeId, 
                                                              sequenceSchemeSeparatorArray, 
                                                              initialRevisionOverride});
        }

        public static RevSeqSchm[] GetAllRevisionSequenceSchemes(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (RevSeqSchm[]) GetSyncService(wse).CallMethod("GetAllRevisionSequenceSchemes");
        }

        /// <summary>
        /// Sends the scheme name and its label array in that order; the array's order is passed
        /// through unchanged.
        /// </summary>
        public static RevSeqSchm AddRevisionSequenceScheme (SecurityContext secCtxt, 
                                                string name, 
                                                string[] labelArray)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (RevSeqSchm)sync.CallMethod("AddRevisionSequenceScheme", new object[]{name, labelArray});
        }

        /// <summary>
        /// Sends item revision ids to EditItemLifeCycleStates and returns the Item array the
        /// service sends back.
        /// </summary>
        public static Item[] EditItemLifeCycleStates(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] itemRevisionIds)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[])sync.CallMethod("EditItemLifeCycleStates", new object[] { itemRevisionIds });
        }

        /// <summary>
        /// Calls the typed proxy method directly because four of its results come back as out
        /// parameters, while the by-name calls in this class return a single object.
        /// </summary>
        public static Item[] SetItemLifeCycleStates(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] itemIterationIds, long lifeCycleState, bool applyToChildren, out ProductRestric[] primaryRestrictions,
                                            out ProductRestric[] warnings, out ProductRestric[] optionalRestrictions, out Item[] optionalItems)
        {
            // The four out parameters are set to null first; the proxy call's own out arguments
            // assign them again, so after a successful call they hold what the service returned.
            primaryRestrictions = null;
            warnings = null;
            optionalRestrictions = null;
            optionalItems = null;

            ItemServiceWse wse = GetService(secCtxt);
            return wse.UpdateLifeCycleStates(itemIterationIds, lifeCycleState, applyToChildren, out primaryRestrictions, out warnings, out optionalRestrictions, out optionalItems);
        }

        /// <summary>
        /// Same flow as SetItemLifeCycleStates, with effectivityStart and effectivityEnd inserted
        /// after applyToChildren in the direct proxy call.
        /// </summary>
        public static Item[] SetItemLifeCycleStatesAndEffectivity(Connectivity.Proxies.Utils.SecurityContext secCtxt, 
            long[] itemIterationIds, 
            long lifeCycleState, 
            bool applyToChildren, 
            DateTime effectivityStart,
            DateTime effectivityEnd,
            out ProductRestric[] primaryRestrictions,
            out ProductRestric[] warnings,
            out ProductRestric[] optionalRestrictions,
            out Item[] optionalItems)
        {
            // Set to null first; the proxy call's out arguments then assign them again.
            primaryRestrictions = null;
            warnings = null;
            optionalRestrictions = null;
            optionalItems = null;

            ItemServiceWse wse = GetService(secCtxt);
            return wse.UpdateLifeCycleStatesAndEffectivity(itemIterationIds, lifeCycleState, applyToChildren, effectivityStart, effectivityEnd, out primaryRestrictions, out warnings, out optionalRestrictions, out optionalItems);
        }

        /// <summary>
        /// Forwards to the five-argument overload with commitChanges set to true; the Obsolete
        /// attribute with false makes each use a compiler warning rather than an error.
        /// </summary>
        [Obsolete("include commitChanges flag", false)]
        public static Item[] UpdateItemEffectivities(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] itemRevisionIds, DateTime[] effectivityStarts, DateTime[] effectivityEnds)
        {
            return UpdateItemEffectivities(secCtxt, itemRevisionIds, effectivityStarts, effectivityEnds, true);
        }

        /// <summary>
        /// Forwards to the five-argument UpdateItemEffectivity with commitChanges set to true.
        /// </summary>
        [Obsolete("include commitChanges flag", false)]
        public static Item UpdateItemEffectivity(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemRevisionId, DateTime effectivityStart, DateTime effectivityEnd)
        {
            return UpdateItemEffectivity(secCtxt, itemRevisionId, effectivityStart, effectivityEnd, true);
        }

        /// <summary>
        /// Sends the id array, the two date arrays and commitChanges in that order to
        /// UpdateAndCommitItemEffectivities; the arrays go as given, with no length check on the
        /// client.
        /// </summary>
        public static Item[] UpdateItemEffectivities(Connectivity.Proxies.Utils.SecurityContext secCtxt, long[] itemRevisionIds, DateTime[] effectivityStarts, DateTime[] effectivityEnds, bool commitChanges)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[])sync.CallMethod("UpdateAndCommitItemEffectivities", new object[] { itemRevisionIds, effectivityStarts, effectivityEnds, commitChanges });
        }

        /// <summary>
        /// Single form: one id, two dates and commitChanges, sent in that order to
        /// UpdateAndCommitItemEffectivity.
        /// </summary>
        public static Item UpdateItemEffectivity(Connectivity.Proxies.Utils.SecurityContext secCtxt, long itemRevisionId, DateTime effectivityStart, DateTime effectivityEnd, bool commitChanges)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item)sync.CallMethod("UpdateAndCommitItemEffectivity", new object[] { itemRevisionId, effectivityStart, effectivityEnd, commitChanges });
        }

        /// <summary>
        /// Lists the revisions GetRestorableItemsByItemMasterId returns for one master id;
        /// RestoreItem below takes iteration ids.
        /// </summary>
        public static Item[] GetRestorableItemRevisions(SecurityContext secCtxt, long itemMasterId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[])sync.CallMethod("GetRestorableItemsByItemMasterId", new object[] {itemMasterId});
        }

        /// <summary>
        /// The six arguments are sent in signature order; the file link arguments and
        /// restoreFilesOnly are forwarded unchanged.
        /// </summary>
        public static Item RestoreItem(SecurityContext secCtxt, 
            long newItemIterationId, 
            long restoreToItemIteratiId, 
            long primaryFileLink, 
            long[] secondaryFileLinks, 
            long[] standardComponentFileLinks, 
            bool restoreFilesOnly)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item) sync.CallMethod("RestoreItem", new object[] {newItemIterationId, 
																  restoreToItemIteratiId,
																  primaryFileLink,
																  secondaryFileLinks,
																  standardComponentFileLinks,
																  restoreFilesOnly});
        }

        /// <summary>
        /// Looks up by file id, where GetItemRevisionsByFileMasterId above uses the file master id.
        /// </summary>
        public static Item[] GetItemRevisionsByFileId(SecurityContext secCtxt, long fileId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item[])sync.CallMethod("GetItemsByFileId", new object[] {fileId});
        }

        /// <summary>
        /// The result is unboxed with a (bool) cast, so a null result throws NullReferenceException
        /// rather than reading as false.
        /// </summary>
        public static bool GetAutoFileLocking(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (bool)GetSyncService(wse).CallMethod("GetAutoFileLocking");
        }

        /// <summary>
        /// Sends the flag as the only argument to SetAutoFileLocking; nothing is returned.
        /// </summary>
        public static void SetAutoFileLocking(SecurityContext secCtxt, bool enabled)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("SetAutoFileLocking", new object[]{enabled});
        }

        /// <summary>
        /// Calls the remote operation named GetLastestItemInRevisionByItemId; the string is sent
        /// exactly as written, so changing its spelling changes which operation is requested.
        /// </summary>
        public static Item GetItemRevisionByItemIterationId(SecurityContext secCtxt, long itemIterationId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (Item) sync.CallMethod("GetLastestItemInRevisionByItemId", new object[] {itemIterationId});
        }

        /// <summary>
        /// Rollback, CommitRollback and UndoRollback take the same two arguments and call typed
        /// proxy methods directly. Each builds its own proxy, so nothing from the RollbackLfCycInfo
        /// returned here is passed on to the commit or undo calls by this class.
        /// </summary>
        public static RollbackLfCycInfo RollbackItemLifeCycleStates(SecurityContext secCtxt, long[] itemMasterIds, bool alsoApplyToItemsInSameFile)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return wse.RollbackItemLifeCycleStates(itemMasterIds, alsoApplyToItemsInSameFile);
        }

        /// <summary>
        /// Takes the same ids and flag as RollbackItemLifeCycleStates and returns nothing.
        /// </summary>
        public static void CommitRollbackItemLifeCycleStates(SecurityContext secCtxt, long[] itemMasterIds, bool alsoApplyToItemsInSameFile)
        {
            ItemServiceWse wse = GetService(secCtxt);
            wse.CommitRollbackItemLifeCycleStates(itemMasterIds, alsoApplyToItemsInSameFile);
        }

        /// <summary>
        /// Takes the same ids and flag as RollbackItemLifeCycleStates and returns nothing.
        /// </summary>
        public static void UndoRollbackItemLifeCycleStates(SecurityContext secCtxt, long[] itemMasterIds, bool alsoApplyToItemsInSameFile)
        {
            ItemServiceWse wse = GetService(secCtxt);
            wse.UndoRollbackItemLifeCycleStates(itemMasterIds, alsoApplyToItemsInSameFile);
        }

        /// <summary>
        /// Calls GetItemDuplicateCandidates directly on the proxy; the wrapper and proxy method
        /// names differ.
        /// </summary>
        public static ItemsAndDups GetDuplicatesForItems(SecurityContext secCtxt, long[] itemIterationIDs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return wse.GetItemDuplicateCandidates(itemIterationIDs);
        }

        /// <summary>
        /// sourceIterIDs and destIterIDs go unchanged to ReassignComponentsToDifferentItems in that
        /// order.
        /// </summary>
        public static Item[] ReassignComponentsToItems(SecurityContext secCtxt, long[] sourceIterIDs, long[] destIterIDs)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return wse.ReassignComponentsToDifferentItems(sourceIterIDs, destIterIDs);
        }

        /// <summary>
        /// Sends master id, BOM type, date and includeAttachments in signature order to
        /// GetItemBOMFileAssociationsByDate and returns its file association array.
        /// </summary>
        public static ItemBOMFileAssoc[] GetItemPackAndGoInfo(Connectivity.Proxies.Utils.SecurityContext secCtxt, 
                                                                         long parentItemMasterId, 
                                                                         BOMTyp bomType, 
                                                                         DateTime dateOfInterest, 
                                                                         bool includeAttachments)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (ItemBOMFileAssoc[]) sync.CallMethod("GetItemBOMFileAssociationsByDate", new object[] { parentItemMasterId, bomType, dateOfInterest, includeAttachments });
        }

        public static PropConstr[] GetAllPropertyConstraints(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (PropConstr[])GetSyncService(wse).CallMethod("GetAllPropertyConstraints");
        }

        /// <summary>
        /// Calls the remote GetAllDefaultPropertyConstraints, whose name differs from this
        /// wrapper's.
        /// </summary>
        public static PropConstr[] GetDefaultPropertyConstraints(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (PropConstr[])GetSyncService(wse).CallMethod("GetAllDefaultPropertyConstraints");
        }

        public static PropConstr[] GetPropertyConstraintsByItemTypeId(SecurityContext secCtxt, long itemTypeId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropConstr[])sync.CallMethod("GetPropertyConstraintsByItemTypeId", new object[] { itemTypeId });
        }

        /// <summary>
        /// Sends propertyDefId, itemTypeId, the constraint type and the expression string in that
        /// order; the new constraint comes from the service.
        /// </summary>
        public static PropConstr AddPropertyConstraint(SecurityContext secCtxt, long propertyDefId, long itemTypeId, PropConstrTyp constraintType, string expression)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropConstr)sync.CallMethod("AddPropertyConstraint", new object[] { propertyDefId, itemTypeId, constraintType, expression });
        }

        /// <summary>
        /// Only the expression is sent with the constraint id, so this wrapper cannot change the
        /// constraint's type, definition or item type.
        /// </summary>
        public static PropConstr UpdatePropertyConstraint(SecurityContext secCtxt, long propertyConstraintId, string expression)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropConstr)sync.CallMethod("UpdatePropertyConstraint", new object[] { propertyConstraintId, expression });
        }

        public static void DeletePropertyConstraint(SecurityContext secCtxt, long propertyConstraintId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("DeletePropertyConstraint", new object[] { propertyConstraintId });
        }

        /// <summary>
        /// Takes item master ids and calls GetPropertyConstraintFailuresByItemMasterIds with them
        /// as one array.
        /// </summary>
        public static PropConstrFailure[] GetPropertyConstraintFailuresByMasterIds(SecurityContext secCtxt, long[] masterId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            return (PropConstrFailure[])sync.CallMethod("GetPropertyConstraintFailuresByItemMasterIds", new object[] { masterId });
        }

        /// <summary>
        /// The DWF watermark wrappers call typed proxy methods directly instead of going through
        /// SyncWebService; their names here add DWF and Definitions that the proxy method names
        /// lack.
        /// </summary>
        public static Wmark[] GetAllDWFWatermarkDefinitions(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return wse.GetAllWatermarks();
        }

        /// <summary>
        /// Sends the whole watermark array to UpdateWatermarkDefinitions; nothing is returned.
        /// </summary>
        public static void UpdateDWFWatermarkDefinitions(SecurityContext secCtxt, Wmark[] watermarkDefinitions)
        {
            ItemServiceWse wse = GetService(secCtxt);
            wse.UpdateWatermarkDefinitions(watermarkDefinitions);
        }

        public static bool GetEnableDWFWatermarking(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return wse.GetEnableWatermarking();
        }

        public static void SetEnableDWFWatermarking(SecurityContext secCtxt, bool enabled)
        {
            ItemServiceWse wse = GetService(secCtxt);
            wse.SetEnableWatermarking(enabled);
        }

        /// <summary>
        /// Looks up one watermark for an item iteration and a file iteration, sent in that order.
        /// </summary>
        public static Wmark GetDWFWatermarkByItemAndFileId(SecurityContext secCtxt, long itemIterationId, long fileIterationId)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return wse.GetWatermarkByItemIdAndFileId(itemIterationId, fileIterationId);
        }

        /// <summary>
        /// The result is unboxed with a (bool) cast, so a null result throws
        /// NullReferenceException.
        /// </summary>
        public static bool GetRestrictLifeCycleStateChangeToChangeOrder(SecurityContext secCtxt)
        {
            ItemServiceWse wse = GetService(secCtxt);
            return (bool)GetSyncService(wse).CallMethod("GetRestrictLifeCycleStateChangeToChangeOrder");
        }

        /// <summary>
        /// Sends the flag as the only argument; the matching getter above reads it back through a
        /// separate call with its own proxy.
        /// </summary>
        public static void SetRestrictLifeCycleStateChangeToChangeOrder(SecurityContext secCtxt, bool restrictToChangeOrder)
        {
            ItemServiceWse wse = GetService(secCtxt);
            SyncWebService sync = GetSyncService(wse);
            sync.CallMethod("SetRestrictLifeCycleStateChangeToChangeOrder", new object[] { restrictToChangeOrder });
        }

   }
}
