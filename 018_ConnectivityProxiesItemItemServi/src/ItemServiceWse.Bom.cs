/*
 * Exposes the item and bill-of-materials operations of a remote SOAP service as methods on the WSE
 * 3 client proxy ItemServiceWse, with one group of members per operation. In each group, a
 * blocking method hands the operation name and a positional argument array to the base Invoke and
 * casts element 0 of the reply. Two Async overloads start the same request through InvokeAsync.
 * The async path keeps one SendOrPostCallback per operation on the instance, created on first use.
 * That callback turns the base's InvokeCompletedEventArgs into the operation's own Completed event
 * arguments. Because the base looks up the blocking method by name for both paths, its SoapHeader
 * attribute makes the member named SecurityHeaderValue travel as a header on sync and async calls
 * alike.
 */
namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    using Microsoft.Web.Services3;
    using Microsoft.Web.Services3.Design;      
    using Connectivity.Proxies.Security;
    
    
    /// <remarks/>
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol , Connectivity.Proxies.Utils.ISecurityService {
        
        /// <summary>
        /// Runs after InvokeAsync has finished a GetAllLatestItems request. The base delivers its
        /// InvokeCompletedEventArgs boxed as object, which is why the cast below is needed. When no
        /// handler is attached to GetAllLatestItemsCompleted, the reply, the error and the
        /// cancellation flag are all dropped without any notice to the caller.
        /// </summary>
        private void OnGetAllLatestItemsOperationCompleted(object arg) {
            if ((this.GetAllLatestItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results, Error, Cancelled and UserState are copied unchanged into the
                // operation-specific arguments. A SOAP fault or transport failure therefore
                // reaches the handler through Error instead of being thrown on this thread.
                this.GetAllLatestItemsCompleted(this, new GetAllLatestItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemsByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetItemsByItemMasterId(long itemMasterId) {
            // Invoke finds this method by the string name to read its SOAP attributes, serializes
            // the array as the wrapped request body, blocks until the reply arrives, and throws on
            // a SOAP fault. If the method is renamed without updating the string, that lookup
            // fails at run time.
            object[] results = this.Invoke("GetItemsByItemMasterId", new object[] {
                        itemMasterId});
            // Element 0 of the reply holds the deserialized return value. The cast passes null
            // through, so a caller should be ready for a null array as well as an empty one.
            return ((Item[])(results[0]));
        }

        /// <remarks/>
        public void GetItemsByItemMasterIdAsync(long itemMasterId) {
            // Forwards with a null user state, so the handler of GetItemsByItemMasterIdCompleted
            // sees null in UserState and cannot tell this call apart from other pending ones by
            // state.
            this.GetItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
        public void GetItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            // The delegate is built only on the first async call made on this instance and is
            // reused afterward. Every later completion of this operation goes through the same
            // callback.
            if ((this.GetItemsByItemMasterIdOperationCompleted == null)) {
                this.GetItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByItemMasterIdOperationCompleted);
            }
            // InvokeAsync returns at once. The reply is delivered by posting the callback through
            // the synchronization context that is current at this call, so a caller on a UI thread
            // receives the event on that thread. A non-null userState must differ from the state
            // of any call still pending on this instance.
            this.InvokeAsync("GetItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetItemsByItemMasterIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Mirrors the other completion callbacks. The typed
        /// GetItemsByItemMasterIdCompletedEventArgs is created only when a handler is attached, so
        /// an unsubscribed call costs nothing beyond the request itself.
        /// </summary>
        private void OnGetItemsByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetItemsByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsByItemMasterIdCompleted(this, new GetItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllBOMStructures", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public BOMStruct[] GetAllBOMStructures() {
            // Even with no parameters, the wrapped literal style still sends an empty request
            // element named after the operation. The empty array tells Invoke there are no child
            // elements to write.
            object[] results = this.Invoke("GetAllBOMStructures", new object[0]);
            // The cast to BOMStruct[] assumes the first result is that array type, matching the
            // return type the base read from this method's signature when it built the reply
            // serializer.
            return ((BOMStruct[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllBOMStructuresAsync() {
            // Starts GetAllBOMStructures with no user state, so completions can only be told apart
            // by the order in which the events are raised.
            this.GetAllBOMStructuresAsync(null);
        }
        
        /// <remarks/>
        public void GetAllBOMStructuresAsync(object userState) {
            // This is the same lazy-creation step as in every async method here. The callback
            // field for this operation stays null until the first GetAllBOMStructuresAsync call.
            if ((this.GetAllBOMStructuresOperationCompleted == null)) {
                this.GetAllBOMStructuresOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllBOMStructuresOperationCompleted);
            }
            // The empty argument array matches the blocking method. The string passed must name
            // that method exactly, because InvokeAsync uses it to find the SOAP attributes and the
            // header member.
            this.InvokeAsync("GetAllBOMStructures", new object[0], this.GetAllBOMStructuresOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetAllBOMStructuresCompleted on the posted context. A handler attached after the
        /// request started still receives the event, because the handler check happens only when
        /// the reply arrives.
        /// </summary>
        private void OnGetAllBOMStructuresOperationCompleted(object arg) {
            if ((this.GetAllBOMStructuresCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllBOMStructuresCompleted(this, new GetAllBOMStructuresCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/CompareItemBOMs", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOMAndDiff CompareItemBOMs(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs) {
            // The eight values must stay in the order of the method's parameters, because the base
            // maps them by position onto the request elements. The two DateTime values are written
            // as XML date-times, so their Kind decides whether a UTC marker, a local offset or no
            // offset is sent.
            object[] results = this.Invoke("CompareItemBOMs", new object[] {
                        primaryItemID,
                        secondaryItemID,
                        primaryDate,
                        secondaryDate,
                        primaryType,
                        secondaryType,
                        options,
                        propertyDefIDs});
            // The reply is a single ItemBOMAndDiff object rather than an array, taken from element
            // 0 like every other operation in this proxy.
            return ((ItemBOMAndDiff)(results[0]));
        }
        
        /// <remarks/>
        public void CompareItemBOMsAsync(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs) {
            // Passes all eight comparison arguments through unchanged, adding only a null user
            // state.
            this.CompareItemBOMsAsync(primaryItemID, secondaryItemID, primaryDate, secondaryDate, primaryType, secondaryType, options, propertyDefIDs, null);
        }
        
        /// <remarks/>
        public void CompareItemBOMsAsync(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs, object userState) {
            // The completion delegate is created lazily and cached, so repeated comparisons share
            // one callback instance.
            if ((this.CompareItemBOMsOperationCompleted == null)) {
                this.CompareItemBOMsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCompareItemBOMsOperationCompleted);
            }
            // userState is the ninth argument to the overload, but it is not part of the SOAP
            // body. It only returns to the caller inside the completed event arguments.
            this.InvokeAsync("CompareItemBOMs", new object[] {
                        primaryItemID,
                        secondaryItemID,
                        primaryDate,
                        secondaryDate,
                        primaryType,
                        secondaryType,
                        options,
                        propertyDefIDs}, this.CompareItemBOMsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the finished comparison in CompareItemBOMsCompletedEventArgs. The results array,
        /// the error and the cancellation flag from the base are passed on as they arrive.
        /// </summary>
        private void OnCompareItemBOMsOperationCompleted(object arg) {
            if ((this.CompareItemBOMsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CompareItemBOMsCompleted(this, new CompareItemBOMsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetReleasedItemsByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ReleasedItems GetReleasedItemsByItemMasterId(long itemMasterId) {
            // Sends a single long inside the wrapped request, with the same shape as
            // GetItemsByItemMasterId, but under its own SOAP action.
            object[] results = this.Invoke("GetReleasedItemsByItemMasterId", new object[] {
                        itemMasterId});
            // The result is one ReleasedItems object rather than an Item[] array, so a null here
            // means the reply carried no value.
            return ((ReleasedItems)(results[0]));
        }
        
        /// <remarks/>
        public void GetReleasedItemsByItemMasterIdAsync(long itemMasterId) {
            // Convenience overload that supplies a null user state.
            this.GetReleasedItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
        public void GetReleasedItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            // This operation has its own cached callback field, separate from the other
            // operations, so completions of different operations never share a handler path.
            if ((this.GetReleasedItemsByItemMasterIdOperationCompleted == null)) {
                this.GetReleasedItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetReleasedItemsByItemMasterIdOperationCompleted);
            }
            // Queues the request and returns at once. The result arrives only through
            // GetReleasedItemsByItemMasterIdCompleted.
            this.InvokeAsync("GetReleasedItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetReleasedItemsByItemMasterIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts the base completion data into GetReleasedItemsByItemMasterIdCompletedEventArgs
        /// and raises the event only if it has subscribers.
        /// </summary>
        private void OnGetReleasedItemsByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetReleasedItemsByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetReleasedItemsByItemMasterIdCompleted(this, new GetReleasedItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemBOMByDate", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM GetItemBOMByDate(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options) {
            // The four values are sent in parameter order: master id, the date, the BOM type and
            // the view options. As with CompareItemBOMs, the Kind of dateOfInterest shapes the
            // serialized time.
            object[] results = this.Invoke("GetItemBOMByDate", new object[] {
                        itemMasterId,
                        dateOfInterest,
                        type,
                        options});
            // Returns the ItemBOM found in element 0 of the reply.
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void GetItemBOMByDateAsync(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options) {
            // Forwards to the five-argument overload with a null user state.
            this.GetItemBOMByDateAsync(itemMasterId, dateOfInterest, type, options, null);
        }
        
        /// <remarks/>
        public void GetItemBOMByDateAsync(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options, object userState) {
            // The callback is built once per proxy instance, on the first call to
            // GetItemBOMByDateAsync.
            if ((this.GetItemBOMByDateOperationCompleted == null)) {
                this.GetItemBOMByDateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemBOMByDateOperationCompleted);
            }
            // The argument array must match the one in the blocking GetItemBOMByDate, because both
            // paths share the same method metadata.
            this.InvokeAsync("GetItemBOMByDate", new object[] {
                        itemMasterId,
                        dateOfInterest,
                        type,
                        options}, this.GetItemBOMByDateOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetItemBOMByDateCompleted with the base's results, error, cancel flag and user
        /// state.
        /// </summary>
        private void OnGetItemBOMByDateOperationCompleted(object arg) {
            if ((this.GetItemBOMByDateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemBOMByDateCompleted(this, new GetItemBOMByDateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM AddItemBOMAssociations(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            // childItemIDs, quantities and isStatic are written as three separate array elements.
            // The proxy does not compare their lengths, so any pairing between them is left to the
            // service.
            object[] results = this.Invoke("AddItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        quantities,
                        isStatic,
                        options});
            // The operation answers with an ItemBOM, which the cast takes from element 0.
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void AddItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            // Null user state overload for AddItemBOMAssociationsAsync.
            this.AddItemBOMAssociationsAsync(parentItemID, childItemIDs, quantities, isStatic, options, null);
        }
        
        /// <remarks/>
        public void AddItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options, object userState) {
            // Lazily creates and caches the completion delegate for AddItemBOMAssociations.
            if ((this.AddItemBOMAssociationsOperationCompleted == null)) {
                this.AddItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemBOMAssociationsOperationCompleted);
            }
            // Sends the same five values in the same order as the blocking call. The arrays are
            // handed to the serializer as the caller holds them, without being copied by this
            // method.
            this.InvokeAsync("AddItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        quantities,
                        isStatic,
                        options}, this.AddItemBOMAssociationsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Delivers the outcome of AddItemBOMAssociations to its Completed event, if any handler is
        /// attached.
        /// </summary>
        private void OnAddItemBOMAssociationsOperationCompleted(object arg) {
            if ((this.AddItemBOMAssociationsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemBOMAssociationsCompleted(this, new AddItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM UpdateItemBOMAssociations(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            // Same argument shape as AddItemBOMAssociations, but the parameters are spelled
            // parentItemId and childItemIds. In the wrapped literal style, parameter names become
            // request element names, so renaming them changes the XML that is sent.
            object[] results = this.Invoke("UpdateItemBOMAssociations", new object[] {
                        parentItemId,
                        childItemIds,
                        quantities,
                        isStatic,
                        options});
            // Returns the ItemBOM from the first result slot.
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void UpdateItemBOMAssociationsAsync(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            // Supplies a null user state to the full overload.
            this.UpdateItemBOMAssociationsAsync(parentItemId, childItemIds, quantities, isStatic, options, null);
        }
        
        /// <remarks/>
        public void UpdateItemBOMAssociationsAsync(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options, object userState) {
            // The cached callback is created on first use, as for every other operation.
            if ((this.UpdateItemBOMAssociationsOperationCompleted == null)) {
                this.UpdateItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemBOMAssociationsOperationCompleted);
            }
            // The array order here must match the parameter order of UpdateItemBOMAssociations, or
            // values would land in the wrong elements.
            this.InvokeAsync("UpdateItemBOMAssociations", new object[] {
                        parentItemId,
                        childItemIds,
                        quantities,
                        isStatic,
                        options}, this.UpdateItemBOMAssociationsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises UpdateItemBOMAssociationsCompleted with the typed event arguments.
        /// </summary>
        private void OnUpdateItemBOMAssociationsOperationCompleted(object arg) {
            if ((this.UpdateItemBOMAssociationsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateItemBOMAssociationsCompleted(this, new UpdateItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/ReorderItemBOM", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM ReorderItemBOM(long parentItemId, long[] childItemIds, BOMViewEditOptions options) {
            // Only the parent id, the child id list and the options are sent. The order of
            // childItemIds reaches the service exactly as the caller arranged it.
            object[] results = this.Invoke("ReorderItemBOM", new object[] {
                        parentItemId,
                        childItemIds,
                        options});
            // Returns the ItemBOM from element 0.
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void ReorderItemBOMAsync(long parentItemId, long[] childItemIds, BOMViewEditOptions options) {
            // Forwards with a null user state.
            this.ReorderItemBOMAsync(parentItemId, childItemIds, options, null);
        }
        
        /// <remarks/>
        public void ReorderItemBOMAsync(long parentItemId, long[] childItemIds, BOMViewEditOptions options, object userState) {
            // Lazily creates the ReorderItemBOM completion callback.
            if ((this.ReorderItemBOMOperationCompleted == null)) {
                this.ReorderItemBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnReorderItemBOMOperationCompleted);
            }
            // Starts the reorder without blocking. A fault is reported later through the event's
            // Error, not thrown here.
            this.InvokeAsync("ReorderItemBOM", new object[] {
                        parentItemId,
                        childItemIds,
                        options}, this.ReorderItemBOMOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the finished reorder in ReorderItemBOMCompletedEventArgs and raises the event when
        /// it has handlers.
        /// </summary>
        private void OnReorderItemBOMOperationCompleted(object arg) {
            if ((this.ReorderItemBOMCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ReorderItemBOMCompleted(this, new ReorderItemBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM DeleteItemBOMAssociations(long parentItemID, long[] childItemIDs, BOMViewEditOptions options) {
            // Sends the parent id, the array of child ids and the options. Nothing in this method
            // checks the array for null or emptiness before sending.
            object[] results = this.Invoke("DeleteItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        options});
            // Returns the ItemBOM taken from the reply.
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void DeleteItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, BOMViewEditOptions options) {
            // Null user state overload for DeleteItemBOMAssociationsAsync.
            this.DeleteItemBOMAssociationsAsync(parentItemID, childItemIDs, options, null);
        }
        
        /// <remarks/>
        public void DeleteItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, BOMViewEditOptions options, object userState) {
            // The callback is created once and then reused for every later delete.
            if ((this.DeleteItemBOMAssociationsOperationCompleted == null)) {
                this.DeleteItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemBOMAssociationsOperationCompleted);
            }
            // The call is queued and returns at once. Its completion is posted back through the
            // captured synchronization context.
            this.InvokeAsync("DeleteItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        options}, this.DeleteItemBOMAssociationsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises DeleteItemBOMAssociationsCompleted with the base's completion data.
        /// </summary>
        private void OnDeleteItemBOMAssociationsOperationCompleted(object arg) {
            if ((this.DeleteItemBOMAssociationsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteItemBOMAssociationsCompleted(this, new DeleteItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllItemPropertyDefinitionsExtended", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDef[] GetAllItemPropertyDefinitionsExtended() {
            // A parameterless request; the reply is read as an array of PropDef.
            object[] results = this.Invoke("GetAllItemPropertyDefinitionsExtended", new object[0]);
            return ((PropDef[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllItemPropertyDefinitionsExtendedAsync() {
            // Starts GetAllItemPropertyDefinitionsExtended with a null user state.
            this.GetAllItemPropertyDefinitionsExtendedAsync(null);
        }
        
        /// <remarks/>
        public void GetAllItemPropertyDefinitionsExtendedAsync(object userState) {
            // Lazily creates the completion callback for this operation.
            if ((this.GetAllItemPropertyDefinitionsExtendedOperationCompleted == null)) {
                this.GetAllItemPropertyDefinitionsExtendedOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllItemPropertyDefinitionsExtendedOperationCompleted);
            }
            // Sends an empty argument array, matching the blocking method, under the same
            // operation name string.
            this.InvokeAsync("GetAllItemPropertyDefinitionsExtended", new object[0], this.GetAllItemPropertyDefinitionsExtendedOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards the outcome to GetAllItemPropertyDefinitionsExtendedCompleted when it has
        /// subscribers.
        /// </summary>
        private void OnGetAllItemPropertyDefinitionsExtendedOperationCompleted(object arg) {
            if ((this.GetAllItemPropertyDefinitionsExtendedCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllItemPropertyDefinitionsExtendedCompleted(this, new GetAllItemPropertyDefinitionsExtendedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemProperties", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropInst[] GetItemProperties(long[] itemIds, long[] propertyDefIDs) {
            // Two id arrays are sent as separate elements in this order: itemIds, then
            // propertyDefIDs. The reply is one flat PropInst array, not one array per item.
            object[] results = this.Invoke("GetItemProperties", new object[] {
                        itemIds,
                        propertyDefIDs});
            // Casts element 0 to PropInst[]. Any link between each instance and its item or
            // definition has to come from the returned objects themselves.
            return ((PropInst[])(results[0]));
        }
        
        /// <remarks/>
        public void GetItemPropertiesAsync(long[] itemIds, long[] propertyDefIDs) {
            // Overload with a null user state.
            this.GetItemPropertiesAsync(itemIds, propertyDefIDs, null);
        }
        
        /// <remarks/>
        public void GetItemPropertiesAsync(long[] itemIds, long[] propertyDefIDs, object userState) {
            // The completion delegate is cached per instance.
            if ((this.GetItemPropertiesOperationCompleted == null)) {
                this.GetItemPropertiesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemPropertiesOperationCompleted);
            }
            // Sends both arrays in the same order as the blocking call.
            this.InvokeAsync("GetItemProperties", new object[] {
                        itemIds,
                        propertyDefIDs}, this.GetItemPropertiesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetItemPropertiesCompleted with the typed arguments built from the base
        /// completion data.
        /// </summary>
        private void OnGetItemPropertiesOperationCompleted(object arg) {
            if ((this.GetItemPropertiesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemPropertiesCompleted(this, new GetItemPropertiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/FindItemRevisionsBySearchConditions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] FindItemRevisionsBySearchConditions(SrchCond[] searchConditions, bool bRequestLatestOnly) {
            // searchConditions and the boolean flag are serialized in parameter order. The flag
            // travels as an XML boolean element named bRequestLatestOnly.
            object[] results = this.Invoke("FindItemRevisionsBySearchConditions", new object[] {
                        searchConditions,
                        bRequestLatestOnly});
            // Returns the matching Item array from element 0.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void FindItemRevisionsBySearchConditionsAsync(SrchCond[] searchConditions, bool bRequestLatestOnly) {
            // Forwards with a null user state.
            this.FindItemRevisionsBySearchConditionsAsync(searchConditions, bRequestLatestOnly, null);
        }
        
        /// <remarks/>
        public void FindItemRevisionsBySearchConditionsAsync(SrchCond[] searchConditions, bool bRequestLatestOnly, object userState) {
            // Lazily creates the callback for FindItemRevisionsBySearchConditions.
            if ((this.FindItemRevisionsBySearchConditionsOperationCompleted == null)) {
                this.FindItemRevisionsBySearchConditionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnFindItemRevisionsBySearchConditionsOperationCompleted);
            }
            // Starts the search asynchronously with the same two arguments as the blocking method.
            this.InvokeAsync("FindItemRevisionsBySearchConditions", new object[] {
                        searchConditions,
                        bRequestLatestOnly}, this.FindItemRevisionsBySearchConditionsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Delivers the search outcome to FindItemRevisionsBySearchConditionsCompleted.
        /// </summary>
        private void OnFindItemRevisionsBySearchConditionsOperationCompleted(object arg) {
            if ((this.FindItemRevisionsBySearchConditionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.FindItemRevisionsBySearchConditionsCompleted(this, new FindItemRevisionsBySearchConditionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllReferenceDesignatorPropertyD" +
            "efinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDef[] GetAllReferenceDesignatorPropertyDefinitions() {
            // The SOAP action in the attribute above is split into two string literals, but they
            // join at compile time into a single action string. The operation name here is written
            // in one piece and must match the method name.
            object[] results = this.Invoke("GetAllReferenceDesignatorPropertyDefinitions", new object[0]);
            // Returns the PropDef array from element 0.
            return ((PropDef[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllReferenceDesignatorPropertyDefinitionsAsync() {
            // Null user state overload.
            this.GetAllReferenceDesignatorPropertyDefinitionsAsync(null);
        }
        
        /// <remarks/>
        public void GetAllReferenceDesignatorPropertyDefinitionsAsync(object userState) {
            // Lazily creates the completion callback.
            if ((this.GetAllReferenceDesignatorPropertyDefinitionsOperationCompleted == null)) {
                this.GetAllReferenceDesignatorPropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllReferenceDesignatorPropertyDefinitionsOperationCompleted);
            }
            // Sends an empty argument array under the reference designator definitions operation
            // name.
            this.InvokeAsync("GetAllReferenceDesignatorPropertyDefinitions", new object[0], this.GetAllReferenceDesignatorPropertyDefinitionsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetAllReferenceDesignatorPropertyDefinitionsCompleted with the typed arguments.
        /// </summary>
        private void OnGetAllReferenceDesignatorPropertyDefinitionsOperationCompleted(object arg) {
            if ((this.GetAllReferenceDesignatorPropertyDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllReferenceDesignatorPropertyDefinitionsCompleted(this, new GetAllReferenceDesignatorPropertyDefinitionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetReferenceDesignatorProperties", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropInst[] GetReferenceDesignatorProperties(long[] itemRefDesIds, long[] propertyDefIDs) {
            // Same two-array shape as GetItemProperties, but the first array holds reference
            // designator ids and the call goes to a different SOAP action.
            object[] results = this.Invoke("GetReferenceDesignatorProperties", new object[] {
                        itemRefDesIds,
                        propertyDefIDs});
            // Returns a flat PropInst array from the first result slot.
            return ((PropInst[])(results[0]));
        }
        
        /// <remarks/>
        public void GetReferenceDesignatorPropertiesAsync(long[] itemRefDesIds, long[] propertyDefIDs) {
            // Forwards with a null user state.
            this.GetReferenceDesignatorPropertiesAsync(itemRefDesIds, propertyDefIDs, null);
        }
        
        /// <remarks/>
        public void GetReferenceDesignatorPropertiesAsync(long[] itemRefDesIds, long[] propertyDefIDs, object userState) {
            // The completion callback is created once for this operation and reused afterward.
            if ((this.GetReferenceDesignatorPropertiesOperationCompleted == null)) {
                this.GetReferenceDesignatorPropertiesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetReferenceDesignatorPropertiesOperationCompleted);
            }
            // Sends both arrays in order without blocking; the result comes only through the
            // Completed event.
            this.InvokeAsync("GetReferenceDesignatorProperties", new object[] {
                        itemRefDesIds,
                        propertyDefIDs}, this.GetReferenceDesignatorPropertiesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts the base completion data for GetReferenceDesignatorProperties and raises its
        /// event if it has handlers.
        /// </summary>
        private void OnGetReferenceDesignatorPropertiesOperationCompleted(object arg) {
            if ((this.GetReferenceDesignatorPropertiesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetReferenceDesignatorPropertiesCompleted(this, new GetReferenceDesignatorPropertiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
