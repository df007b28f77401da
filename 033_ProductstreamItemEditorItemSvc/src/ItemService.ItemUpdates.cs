/*
 * Client-side SOAP proxy operations for a remote item web service: they update and commit items
 * and BOMs, reassign components, find duplicate candidates, delete items, work with revision
 * numbers and fetch the latest item, all through the base SoapHttpClientProtocol. Every operation
 * is exposed four ways: a blocking method that hands its arguments to Invoke and casts slots of
 * the returned object array, a Begin/End pair for the IAsyncResult pattern, and two ...Async
 * overloads whose private completion handler turns the raw InvokeCompletedEventArgs into a
 * completed event. Each form passes the same operation name string, so the serializer takes
 * parameter, header and binding metadata from the attributed blocking method, and renaming that
 * method breaks the other forms. Each operation sends the SecurityHeaderValue member as a SOAP
 * header, so that member needs its intended value before any call is made.
 */
namespace ProductstreamItemEditor.ItemSvc {
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    
    
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <summary>
        /// Completion events are ordinary multicast delegates. A handler attached after an
        /// asynchronous call has already finished never receives that call's outcome, so attach
        /// handlers before starting the calls they should observe.
        /// </summary>
        public event GetAllPropertyConstraintsCompletedEventHandler GetAllPropertyConstraintsCompleted;

        public event GetAllDefaultPropertyConstraintsCompletedEventHandler GetAllDefaultPropertyConstraintsCompleted;

        public event GetPropertyConstraintsByItemTypeIdCompletedEventHandler GetPropertyConstraintsByItemTypeIdCompleted;

        public event AddPropertyConstraintCompletedEventHandler AddPropertyConstraintCompleted;

        public event UpdatePropertyConstraintCompletedEventHandler UpdatePropertyConstraintCompleted;

        public event DeletePropertyConstraintCompletedEventHandler DeletePropertyConstraintCompleted;

        public event GetPropertyConstraintFailuresByItemMasterIdsCompletedEventHandler GetPropertyConstraintFailuresByItemMasterIdsCompleted;

        public event GetRestrictLifeCycleStateChangeToChangeOrderCompletedEventHandler GetRestrictLifeCycleStateChangeToChangeOrderCompleted;

        public event SetRestrictLifeCycleStateChangeToChangeOrderCompletedEventHandler SetRestrictLifeCycleStateChangeToChangeOrderCompleted;

        /// <summary>
        /// The header attribute makes the serializer write whatever the SecurityHeaderValue member
        /// holds at call time into the SOAP header. The document-literal, wrapped binding puts the
        /// arguments inside one request element named after the operation in the given request
        /// namespace, and the action string is sent as the SOAPAction value.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItems", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UpdateAndCommitItems(Item[] itemRevisions) {
            // Invoke serializes the argument array by position against this method's parameter
            // list and blocks until the response arrives. A SOAP fault or transport error surfaces
            // here as an exception. The returned array is ignored because this operation has no
            // return value and no out parameters.
            this.Invoke("UpdateAndCommitItems", new object[] {
                        itemRevisions});
        }
        
        /// <summary>
        /// Starts the same operation without blocking. The returned IAsyncResult must later be
        /// passed to EndUpdateAndCommitItems. The callback may run on a worker thread rather than
        /// the caller's thread, and asyncState comes back as the result's AsyncState.
        /// </summary>
        public System.IAsyncResult BeginUpdateAndCommitItems(Item[] itemRevisions, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItems", new object[] {
                        itemRevisions}, callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke waits for the call started by the Begin method if it is still running, then
        /// rethrows any fault or transport error it produced. Calling it is the only way a failure
        /// of the Begin form becomes visible.
        /// </summary>
        public void EndUpdateAndCommitItems(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <summary>
        /// Passes a null user state, so the completed event reports null as UserState and handlers
        /// cannot tell overlapping calls apart by state.
        /// </summary>
        public void UpdateAndCommitItemsAsync(Item[] itemRevisions) {
            this.UpdateAndCommitItemsAsync(itemRevisions, null);
        }
        
        public void UpdateAndCommitItemsAsync(Item[] itemRevisions, object userState) {
            // The callback delegate is created on the first asynchronous call and then reused, so
            // later calls do not allocate a new delegate.
            if ((this.UpdateAndCommitItemsOperationCompleted == null)) {
                this.UpdateAndCommitItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemsOperationCompleted);
            }
            // InvokeAsync returns at once. When the call ends, the callback is posted through the
            // synchronization context in effect when the call started, so in a UI application the
            // completed event fires on the UI thread. The same userState identifies the call to
            // CancelAsync.
            this.InvokeAsync("UpdateAndCommitItems", new object[] {
                        itemRevisions}, this.UpdateAndCommitItemsOperationCompleted, userState);
        }
        
        private void OnUpdateAndCommitItemsOperationCompleted(object arg) {
            // When no handler is attached, the outcome is dropped, including any error, and
            // nothing reports the failure.
            if ((this.UpdateAndCommitItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The operation returns nothing, so only the error, the cancelled flag and the
                // user state are forwarded, in a plain AsyncCompletedEventArgs with no result.
                this.UpdateAndCommitItemsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Returns the BOM the service sends back after committing the given first-level links for
        /// itemId, so callers can refresh their view from the server's copy rather than from the
        /// links they sent.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemBOM", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM UpdateAndCommitItemBOM(long itemId, ItemAssoc[] firstLevelBOMLinks) {
            // itemId and firstLevelBOMLinks are packed in declaration order. The serializer
            // matches array positions to this method's parameters, so reordering the array would
            // fail with a type mismatch instead of sending a request.
            object[] results = this.Invoke("UpdateAndCommitItemBOM", new object[] {
                        itemId,
                        firstLevelBOMLinks});
            // The first slot of Invoke's result array holds the deserialized return value. A null
            // return passes through the reference cast unchanged, so callers should not assume a
            // non-null BOM.
            return ((ItemBOM)(results[0]));
        }
        
        /// <summary>
        /// The Begin form takes the same two inputs plus the callback and state, and names the
        /// blocking operation so the same metadata is used.
        /// </summary>
        public System.IAsyncResult BeginUpdateAndCommitItemBOM(long itemId, ItemAssoc[] firstLevelBOMLinks, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItemBOM", new object[] {
                        itemId,
                        firstLevelBOMLinks}, callback, asyncState);
        }
        
        public ItemBOM EndUpdateAndCommitItemBOM(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // Reads the same first slot as the blocking form, so both forms yield the same ItemBOM
            // for the same response.
            return ((ItemBOM)(results[0]));
        }
        
        public void UpdateAndCommitItemBOMAsync(long itemId, ItemAssoc[] firstLevelBOMLinks) {
            this.UpdateAndCommitItemBOMAsync(itemId, firstLevelBOMLinks, null);
        }
        
        public void UpdateAndCommitItemBOMAsync(long itemId, ItemAssoc[] firstLevelBOMLinks, object userState) {
            // The delegate field is filled lazily, as in the other async operations, and is reused
            // for every later BOM call on this proxy instance.
            if ((this.UpdateAndCommitItemBOMOperationCompleted == null)) {
                this.UpdateAndCommitItemBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemBOMOperationCompleted);
            }
            this.InvokeAsync("UpdateAndCommitItemBOM", new object[] {
                        itemId,
                        firstLevelBOMLinks}, this.UpdateAndCommitItemBOMOperationCompleted, userState);
        }
        
        private void OnUpdateAndCommitItemBOMOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemBOMCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Unlike the void operations, the whole Results array is passed to
                // UpdateAndCommitItemBOMCompletedEventArgs along with the error, cancelled flag
                // and user state. When the call fails, handlers should check Error and Cancelled
                // before using any result.
                this.UpdateAndCommitItemBOMCompleted(this, new UpdateAndCommitItemBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends a full item revision together with its related ids, attachments, user-defined
        /// properties and activeInputs, and receives the committed item in return.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItem", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item UpdateAndCommitItem(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            // The seven inputs go into the array in exactly the order of the parameter list.
            // primary is one id while secondary and stdComp are id arrays, and each input is
            // serialized as its own element inside the wrapper.
            object[] results = this.Invoke("UpdateAndCommitItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs});
            // The committed item comes back in the first result slot. This operation has no out
            // parameter, so the array holds nothing after the return value.
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// The seven inputs, followed by callback and asyncState, must be listed in the same order
        /// as in the blocking method, because both forms share its parameter metadata.
        /// </summary>
        public System.IAsyncResult BeginUpdateAndCommitItem(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs}, callback, asyncState);
        }
        
        public Item EndUpdateAndCommitItem(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // An exception from EndInvoke propagates before the cast is reached, so a returned
            // Item always comes from a completed response.
            return ((Item)(results[0]));
        }
        
        public void UpdateAndCommitItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            // Delegates to the full overload with a null user state.
            this.UpdateAndCommitItemAsync(rev, primary, secondary, stdComp, Attachments, UserDefinedProperties, activeInputs, null);
        }
        
        public void UpdateAndCommitItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, object userState) {
            if ((this.UpdateAndCommitItemOperationCompleted == null)) {
                this.UpdateAndCommitItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemOperationCompleted);
            }
            // The argument order matches the blocking method. Adding a parameter there means
            // updating this array, the Begin array and both Async overloads together.
            this.InvokeAsync("UpdateAndCommitItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs}, this.UpdateAndCommitItemOperationCompleted, userState);
        }
        
        private void OnUpdateAndCommitItemOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The raw Results array is handed to UpdateAndCommitItemCompletedEventArgs, and
                // the handler receives this proxy as sender.
                this.UpdateAndCommitItemCompleted(this, new UpdateAndCommitItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Differs from UpdateAndCommitItem by the out parameter failures, which reports
        /// property-constraint failures next to the returned item.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateItem", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item UpdateItem(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, out PropConstrFailure[] failures) {
            // The out parameter is not part of the request array. Invoke returns out values after
            // the return value, so the response array has two slots here.
            object[] results = this.Invoke("UpdateItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs});
            // results[1] holds the constraint failures and results[0] the item. failures is
            // assigned before the return, so it is set whenever Invoke returns normally. If Invoke
            // throws, the caller gets neither value.
            failures = ((PropConstrFailure[])(results[1]));
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// The Begin form has no out parameter. The failure list only becomes available through
        /// EndUpdateItem.
        /// </summary>
        public System.IAsyncResult BeginUpdateItem(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs}, callback, asyncState);
        }
        
        public Item EndUpdateItem(System.IAsyncResult asyncResult, out PropConstrFailure[] failures) {
            object[] results = this.EndInvoke(asyncResult);
            // Reads the same two slots as the blocking form, so EndUpdateItem produces the same
            // item and failure list for the same response.
            failures = ((PropConstrFailure[])(results[1]));
            return ((Item)(results[0]));
        }
        
        public void UpdateItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            // Delegates to the full overload with a null user state.
            this.UpdateItemAsync(rev, primary, secondary, stdComp, Attachments, UserDefinedProperties, activeInputs, null);
        }
        
        public void UpdateItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, object userState) {
            if ((this.UpdateItemOperationCompleted == null)) {
                this.UpdateItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemOperationCompleted);
            }
            // The seven inputs are listed in the same order as the blocking method. The out
            // parameter again has no place in the request.
            this.InvokeAsync("UpdateItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs}, this.UpdateItemOperationCompleted, userState);
        }
        
        private void OnUpdateItemOperationCompleted(object arg) {
            if ((this.UpdateItemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The whole Results array, holding both the item and the failure list, goes to
                // UpdateItemCompletedEventArgs, so a handler can reach the failures without an out
                // parameter.
                this.UpdateItemCompleted(this, new UpdateItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The two string literals join into one constant action string, which must match the
        /// SOAPAction the service expects for this operation.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/ReassignComponentsToDifferentItems" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] ReassignComponentsToDifferentItems(long[] sourceItemIds, long[] destIds) {
            // The two id arrays are sent as separate elements in the order sourceItemIds, then
            // destIds.
            object[] results = this.Invoke("ReassignComponentsToDifferentItems", new object[] {
                        sourceItemIds,
                        destIds});
            // The response is one Item array in the first slot. A null array passes through the
            // cast, so callers iterating it should allow for null.
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Begin form of the reassignment. Its result is read by
        /// EndReassignComponentsToDifferentItems.
        /// </summary>
        public System.IAsyncResult BeginReassignComponentsToDifferentItems(long[] sourceItemIds, long[] destIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ReassignComponentsToDifferentItems", new object[] {
                        sourceItemIds,
                        destIds}, callback, asyncState);
        }
        
        public Item[] EndReassignComponentsToDifferentItems(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // Returns the same array slot as the blocking form.
            return ((Item[])(results[0]));
        }
        
        public void ReassignComponentsToDifferentItemsAsync(long[] sourceItemIds, long[] destIds) {
            // Delegates to the full overload with a null user state.
            this.ReassignComponentsToDifferentItemsAsync(sourceItemIds, destIds, null);
        }
        
        public void ReassignComponentsToDifferentItemsAsync(long[] sourceItemIds, long[] destIds, object userState) {
            if ((this.ReassignComponentsToDifferentItemsOperationCompleted == null)) {
                this.ReassignComponentsToDifferentItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnReassignComponentsToDifferentItemsOperationCompleted);
            }
            // Both arrays keep the same order as in the blocking method.
            this.InvokeAsync("ReassignComponentsToDifferentItems", new object[] {
                        sourceItemIds,
                        destIds}, this.ReassignComponentsToDifferentItemsOperationCompleted, userState);
        }
        
        private void OnReassignComponentsToDifferentItemsOperationCompleted(object arg) {
            if ((this.ReassignComponentsToDifferentItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Forwards the raw Results array in
                // ReassignComponentsToDifferentItemsCompletedEventArgs.
                this.ReassignComponentsToDifferentItemsCompleted(this, new ReassignComponentsToDifferentItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends item ids and receives an ItemsAndDups result from the service.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemDuplicateCandidates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemsAndDups GetItemDuplicateCandidates(long[] itemIds) {
            // A single id array is the only input.
            object[] results = this.Invoke("GetItemDuplicateCandidates", new object[] {
                        itemIds});
            // The first result slot is cast to ItemsAndDups. A null response value stays null.
            return ((ItemsAndDups)(results[0]));
        }
        
        public System.IAsyncResult BeginGetItemDuplicateCandidates(long[] itemIds, System.AsyncCallback callback, object asyncState) {
            // Begin form of the duplicate-candidate lookup.
            return this.BeginInvoke("GetItemDuplicateCandidates", new object[] {
                        itemIds}, callback, asyncState);
        }
        
        public ItemsAndDups EndGetItemDuplicateCandidates(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // Returns the same first slot as the blocking form.
            return ((ItemsAndDups)(results[0]));
        }
        
        public void GetItemDuplicateCandidatesAsync(long[] itemIds) {
            // Delegates to the full overload with a null user state.
            this.GetItemDuplicateCandidatesAsync(itemIds, null);
        }
        
        public void GetItemDuplicateCandidatesAsync(long[] itemIds, object userState) {
            if ((this.GetItemDuplicateCandidatesOperationCompleted == null)) {
                this.GetItemDuplicateCandidatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemDuplicateCandidatesOperationCompleted);
            }
            // Uses the lazily created callback field, so the completion handler below runs once
            // for each finished call.
            this.InvokeAsync("GetItemDuplicateCandidates", new object[] {
                        itemIds}, this.GetItemDuplicateCandidatesOperationCompleted, userState);
        }
        
        private void OnGetItemDuplicateCandidatesOperationCompleted(object arg) {
            if ((this.GetItemDuplicateCandidatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Forwards the raw Results array in GetItemDuplicateCandidatesCompletedEventArgs.
                this.GetItemDuplicateCandidatesCompleted(this, new GetItemDuplicateCandidatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Deletes by item master id. Because the operation returns nothing, success is signalled
        /// only by the absence of an exception.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteItems", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeleteItems(long[] itemMasterIds) {
            // The result array is discarded, since the operation declares no return value or out
            // parameters.
            this.Invoke("DeleteItems", new object[] {
                        itemMasterIds});
        }
        
        public System.IAsyncResult BeginDeleteItems(long[] itemMasterIds, System.AsyncCallback callback, object asyncState) {
            // Begin form of the deletion. Any failure appears only when EndDeleteItems is called.
            return this.BeginInvoke("DeleteItems", new object[] {
                        itemMasterIds}, callback, asyncState);
        }
        
        public void EndDeleteItems(System.IAsyncResult asyncResult) {
            // Rethrows any fault from the deletion. Skipping this call hides such failures.
            this.EndInvoke(asyncResult);
        }
        
        public void DeleteItemsAsync(long[] itemMasterIds) {
            // Delegates to the full overload with a null user state.
            this.DeleteItemsAsync(itemMasterIds, null);
        }
        
        public void DeleteItemsAsync(long[] itemMasterIds, object userState) {
            if ((this.DeleteItemsOperationCompleted == null)) {
                this.DeleteItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemsOperationCompleted);
            }
            // Starts the deletion without blocking. Its completion is reported through
            // DeleteItemsCompleted.
            this.InvokeAsync("DeleteItems", new object[] {
                        itemMasterIds}, this.DeleteItemsOperationCompleted, userState);
        }
        
        private void OnDeleteItemsOperationCompleted(object arg) {
            if ((this.DeleteItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // As with the other void operations, only the error, cancelled flag and user state
                // are forwarded, in a plain AsyncCompletedEventArgs.
                this.DeleteItemsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The action string is again split across two literals that form one constant.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetNextRevisionNumbersByItemRevision" +
            "Id", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] GetNextRevisionNumbersByItemRevisionId(long itemRevisionId) {
            // The single revision id is sent and an array of strings comes back.
            object[] results = this.Invoke("GetNextRevisionNumbersByItemRevisionId", new object[] {
                        itemRevisionId});
            // The first slot is cast to a string array. A null value passes through, so callers
            // should check for null before indexing.
            return ((string[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetNextRevisionNumbersByItemRevisionId(long itemRevisionId, System.AsyncCallback callback, object asyncState) {
            // Begin form of the revision-number lookup.
            return this.BeginInvoke("GetNextRevisionNumbersByItemRevisionId", new object[] {
                        itemRevisionId}, callback, asyncState);
        }
        
        public string[] EndGetNextRevisionNumbersByItemRevisionId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // Returns the same first slot as the blocking form.
            return ((string[])(results[0]));
        }
        
        public void GetNextRevisionNumbersByItemRevisionIdAsync(long itemRevisionId) {
            // Delegates to the full overload with a null user state.
            this.GetNextRevisionNumbersByItemRevisionIdAsync(itemRevisionId, null);
        }
        
        public void GetNextRevisionNumbersByItemRevisionIdAsync(long itemRevisionId, object userState) {
            if ((this.GetNextRevisionNumbersByItemRevisionIdOperationCompleted == null)) {
                this.GetNextRevisionNumbersByItemRevisionIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetNextRevisionNumbersByItemRevisionIdOperationCompleted);
            }
            // Starts the lookup without blocking. The lazily created callback raises the completed
            // event.
            this.InvokeAsync("GetNextRevisionNumbersByItemRevisionId", new object[] {
                        itemRevisionId}, this.GetNextRevisionNumbersByItemRevisionIdOperationCompleted, userState);
        }
        
        private void OnGetNextRevisionNumbersByItemRevisionIdOperationCompleted(object arg) {
            if ((this.GetNextRevisionNumbersByItemRevisionIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Forwards the raw Results array in
                // GetNextRevisionNumbersByItemRevisionIdCompletedEventArgs.
                this.GetNextRevisionNumbersByItemRevisionIdCompleted(this, new GetNextRevisionNumbersByItemRevisionIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends a revision id and a revision number string, and returns the item the service sends
        /// back.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemRevisionNumber", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item UpdateAndCommitItemRevisionNumber(long itemRevisionId, string revisionNumber) {
            // itemRevisionId comes first and revisionNumber second, matching the parameter list
            // that the serializer reads.
            object[] results = this.Invoke("UpdateAndCommitItemRevisionNumber", new object[] {
                        itemRevisionId,
                        revisionNumber});
            // The updated item is read from the first result slot.
            return ((Item)(results[0]));
        }
        
        public System.IAsyncResult BeginUpdateAndCommitItemRevisionNumber(long itemRevisionId, string revisionNumber, System.AsyncCallback callback, object asyncState) {
            // Begin form with the same two inputs in the same order.
            return this.BeginInvoke("UpdateAndCommitItemRevisionNumber", new object[] {
                        itemRevisionId,
                        revisionNumber}, callback, asyncState);
        }
        
        public Item EndUpdateAndCommitItemRevisionNumber(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // Returns the same first slot as the blocking form.
            return ((Item)(results[0]));
        }
        
        public void UpdateAndCommitItemRevisionNumberAsync(long itemRevisionId, string revisionNumber) {
            // Delegates to the full overload with a null user state.
            this.UpdateAndCommitItemRevisionNumberAsync(itemRevisionId, revisionNumber, null);
        }
        
        public void UpdateAndCommitItemRevisionNumberAsync(long itemRevisionId, string revisionNumber, object userState) {
            if ((this.UpdateAndCommitItemRevisionNumberOperationCompleted == null)) {
                this.UpdateAndCommitItemRevisionNumberOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemRevisionNumberOperationCompleted);
            }
            // Starts the update without blocking, using the shared callback field for this
            // operation.
            this.InvokeAsync("UpdateAndCommitItemRevisionNumber", new object[] {
                        itemRevisionId,
                        revisionNumber}, this.UpdateAndCommitItemRevisionNumberOperationCompleted, userState);
        }
        
        private void OnUpdateAndCommitItemRevisionNumberOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemRevisionNumberCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Forwards the raw Results array in
                // UpdateAndCommitItemRevisionNumberCompletedEventArgs.
                this.UpdateAndCommitItemRevisionNumberCompleted(this, new UpdateAndCommitItemRevisionNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Fetches one item by its item master id.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetLatestItemByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item GetLatestItemByItemMasterId(long itemMasterId) {
            // The master id is the only request element.
            object[] results = this.Invoke("GetLatestItemByItemMasterId", new object[] {
                        itemMasterId});
            // The first result slot is cast to Item. A null response stays null through the
            // reference cast.
            return ((Item)(results[0]));
        }
        
        public System.IAsyncResult BeginGetLatestItemByItemMasterId(long itemMasterId, System.AsyncCallback callback, object asyncState) {
            // Begin form of the lookup.
            return this.BeginInvoke("GetLatestItemByItemMasterId", new object[] {
                        itemMasterId}, callback, asyncState);
        }
        
        public Item EndGetLatestItemByItemMasterId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            // Returns the same first slot as the blocking form.
            return ((Item)(results[0]));
        }
        
        public void GetLatestItemByItemMasterIdAsync(long itemMasterId) {
            // Delegates to the full overload with a null user state.
            this.GetLatestItemByItemMasterIdAsync(itemMasterId, null);
        }
        
        public void GetLatestItemByItemMasterIdAsync(long itemMasterId, object userState) {
            if ((this.GetLatestItemByItemMasterIdOperationCompleted == null)) {
                this.GetLatestItemByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLatestItemByItemMasterIdOperationCompleted);
            }
            // Starts the lookup without blocking. Its completion is reported through
            // GetLatestItemByItemMasterIdCompleted.
            this.InvokeAsync("GetLatestItemByItemMasterId", new object[] {
                        itemMasterId}, this.GetLatestItemByItemMasterIdOperationCompleted, userState);
        }
        
        private void OnGetLatestItemByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetLatestItemByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Forwards the raw Results array in GetLatestItemByItemMasterIdCompletedEventArgs.
                // As in every handler here, nothing is raised when no subscriber is attached.
                this.GetLatestItemByItemMasterIdCompleted(this, new GetLatestItemByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
