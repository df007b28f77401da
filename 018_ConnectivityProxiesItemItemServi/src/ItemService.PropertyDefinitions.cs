/*
 * Exposes the operations of an item SOAP web service as client methods: lifecycle definitions and
 * transition actions, attachments, item–file associations, item lookups, item property definitions
 * and units of measure. An operation can come in several forms, and each form goes through
 * SoapHttpClientProtocol: a blocking call through Invoke, a Begin/End pair through BeginInvoke and
 * EndInvoke, and event-style Async overloads through InvokeAsync that finish in a private
 * completion method. Every form passes the operation name and its arguments as an object array.
 * The base class matches that name to the attributed synchronous method to build the wrapped
 * literal request, including the SecurityHeaderValue header. Results come back as an object array
 * whose first element is the return value, and each Async operation creates its SendOrPostCallback
 * once and reuses it for later calls.
 */
namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// Convenience overload that passes a null user state, so the completion carries no caller
        /// token; it only forwards to the overload below.
        /// </summary>
        public void GetLifeCycleDefinitionByIdAsync(long id) {
            this.GetLifeCycleDefinitionByIdAsync(id, null);
        }
        
        /// <summary>
        /// Starts the call without blocking: the id is boxed into a one-element argument array, and
        /// the result arrives later through OnGetLifeCycleDefinitionByIdOperationCompleted instead
        /// of as a return value.
        /// </summary>
        public void GetLifeCycleDefinitionByIdAsync(long id, object userState) {
            // The callback delegate is built on the first asynchronous call and kept in the field,
            // so later calls on the same proxy reuse it rather than allocating a new one each
            // time.
            if ((this.GetLifeCycleDefinitionByIdOperationCompleted == null)) {
                this.GetLifeCycleDefinitionByIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLifeCycleDefinitionByIdOperationCompleted);
            }
            // InvokeAsync captures the synchronization context current at this call and posts the
            // completion back to it, so in a UI application the handler runs on the calling UI
            // thread; userState is returned in the completed arguments so callers can match
            // overlapping calls to their results.
            this.InvokeAsync("GetLifeCycleDefinitionById", new object[] {
                        id}, this.GetLifeCycleDefinitionByIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Runs when the asynchronous call finishes; arg is always the InvokeCompletedEventArgs
        /// built by the base class, which is why the unchecked cast below holds. When the field
        /// tested here is null, the outcome is silently dropped.
        /// </summary>
        private void OnGetLifeCycleDefinitionByIdOperationCompleted(object arg) {
            if ((this.ep != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Repackages the raw results, the error, the cancel flag and the user state into
                // the operation-specific args type and calls the handler with this proxy as
                // sender; a failure reaches the handler inside the args rather than being thrown
                // here.
                this.ep(this, new GetLifeCycleDefinitionByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <summary>
        /// The SoapHeader attribute makes the base class send the value of the SecurityHeaderValue
        /// member as a SOAP header with the request. The method attribute fixes the SOAPAction,
        /// both namespaces and the wrapped literal body. The Begin and Async variants reuse this
        /// metadata because they look the operation up by the same name string.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateLifeCycleDefinition", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UpdateLifeCycleDefinition(LfCycDef def) {
            // Blocks until the service replies, and a SOAP fault surfaces as an exception from
            // Invoke; the returned array is ignored because the operation has no return value.
            this.Invoke("UpdateLifeCycleDefinition", new object[] {
                        def});
        }
        
        /// <summary>
        /// Returns at once with an IAsyncResult; callback fires when the response arrives, and that
        /// IAsyncResult must then be handed to EndUpdateLifeCycleDefinition to complete the call.
        /// </summary>
        public System.IAsyncResult BeginUpdateLifeCycleDefinition(LfCycDef def, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateLifeCycleDefinition", new object[] {
                        def}, callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke waits if the call has not finished and rethrows any error from the request, so
        /// a Begin caller learns of a failure only by calling this.
        /// </summary>
        public void EndUpdateLifeCycleDefinition(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <summary>
        /// Same forwarding as the other single-argument overloads: a null user state means the
        /// completed args carry no token.
        /// </summary>
        public void UpdateLifeCycleDefinitionAsync(LfCycDef def) {
            this.UpdateLifeCycleDefinitionAsync(def, null);
        }

        /// <summary>
        /// Event-style start for the update; def is sent as the single argument and the outcome is
        /// reported through OnUpdateLifeCycleDefinitionOperationCompleted.
        /// </summary>
        public void UpdateLifeCycleDefinitionAsync(LfCycDef def, object userState) {
            if ((this.UpdateLifeCycleDefinitionOperationCompleted == null)) {
                this.UpdateLifeCycleDefinitionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleDefinitionOperationCompleted);
            }
            this.InvokeAsync("UpdateLifeCycleDefinition", new object[] {
                        def}, this.UpdateLifeCycleDefinitionOperationCompleted, userState);
        }
        
        /// <summary>
        /// Void operations complete with a plain AsyncCompletedEventArgs, because there is no
        /// result to carry; only the error, the cancel flag and the user state are forwarded.
        /// </summary>
        private void OnUpdateLifeCycleDefinitionOperationCompleted(object arg) {
            if ((this.eq != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.eq(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The same SOAP metadata pattern as the other operations; the order in which the two
        /// attributes are listed has no effect.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/SetLifeCycleTransitionAction", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void SetLifeCycleTransitionAction(long fromState, long toState, long action) {
            // The three ids are sent in the listed order, and that order must match the method's
            // parameter order because the base class maps array elements to parameters by
            // position; listing toState first would send its value under the fromState element.
            this.Invoke("SetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState,
                        action});
        }
        
        /// <summary>
        /// Takes the same three ids as the blocking call plus the callback and an opaque
        /// asyncState, which comes back on the returned IAsyncResult.
        /// </summary>
        public System.IAsyncResult BeginSetLifeCycleTransitionAction(long fromState, long toState, long action, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState,
                        action}, callback, asyncState);
        }
        
        /// <summary>
        /// No result is read, but the call is still needed to observe errors and to finish the
        /// asynchronous operation started by BeginSetLifeCycleTransitionAction.
        /// </summary>
        public void EndSetLifeCycleTransitionAction(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void SetLifeCycleTransitionActionAsync(long fromState, long toState, long action) {
            this.SetLifeCycleTransitionActionAsync(fromState, toState, action, null);
        }

        /// <summary>
        /// The three ids are packed in the same positional order as the blocking call; a null
        /// userState is allowed and simply comes back as null.
        /// </summary>
        public void SetLifeCycleTransitionActionAsync(long fromState, long toState, long action, object userState) {
            if ((this.SetLifeCycleTransitionActionOperationCompleted == null)) {
                this.SetLifeCycleTransitionActionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetLifeCycleTransitionActionOperationCompleted);
            }
            this.InvokeAsync("SetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState,
                        action}, this.SetLifeCycleTransitionActionOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises nothing when the field is null; otherwise forwards only the error, the cancel
        /// flag and the user state, since the operation returns nothing.
        /// </summary>
        private void OnSetLifeCycleTransitionActionOperationCompleted(object arg) {
            if ((this.er != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.er(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Read counterpart of SetLifeCycleTransitionAction: it takes the same pair of state ids
        /// and carries the same header and SOAP metadata.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetLifeCycleTransitionAction", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public long GetLifeCycleTransitionAction(long fromState, long toState) {
            // Example: GetLifeCycleTransitionAction(3, 7) sends fromState 3 and toState 7, and
            // Invoke returns an array whose first element is the boxed long from the response.
            object[] results = this.Invoke("GetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState});
            // Element 0 holds the operation's return value, and the cast unboxes it to long.
            return ((long)(results[0]));
        }
        
        /// <summary>
        /// Begins the call without blocking; the long result is read later by passing the returned
        /// IAsyncResult to EndGetLifeCycleTransitionAction.
        /// </summary>
        public System.IAsyncResult BeginGetLifeCycleTransitionAction(long fromState, long toState, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState}, callback, asyncState);
        }
        
        /// <summary>
        /// Waits for completion if needed, rethrows any error, and then unboxes the first result
        /// element exactly as the blocking form does.
        /// </summary>
        public long EndGetLifeCycleTransitionAction(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((long)(results[0]));
        }
        
        public void GetLifeCycleTransitionActionAsync(long fromState, long toState) {
            this.GetLifeCycleTransitionActionAsync(fromState, toState, null);
        }

        /// <summary>
        /// The callback field is created on first use; the two ids go in the same order as in the
        /// blocking call.
        /// </summary>
        public void GetLifeCycleTransitionActionAsync(long fromState, long toState, object userState) {
            if ((this.GetLifeCycleTransitionActionOperationCompleted == null)) {
                this.GetLifeCycleTransitionActionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLifeCycleTransitionActionOperationCompleted);
            }
            this.InvokeAsync("GetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState}, this.GetLifeCycleTransitionActionOperationCompleted, userState);
        }
        
        /// <summary>
        /// Here the raw results array is handed to GetLifeCycleTransitionActionCompletedEventArgs,
        /// so the handler gets the long result together with the error and cancel state.
        /// </summary>
        private void OnGetLifeCycleTransitionActionOperationCompleted(object arg) {
            if ((this.es != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.es(this, new GetLifeCycleTransitionActionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Item ids are passed as long; the reply is deserialized into an Attmt array.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAttachmentsByItemId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Attmt[] GetAttachmentsByItemId(long itemId) {
            // The single id is boxed into a one-element argument array that matches the method's
            // one parameter.
            object[] results = this.Invoke("GetAttachmentsByItemId", new object[] {
                        itemId});
            // The deserialized array is returned as received; the proxy does no filtering or
            // copying.
            return ((Attmt[])(results[0]));
        }
        
        /// <summary>
        /// Begin half of the pattern for attachments; pair it with EndGetAttachmentsByItemId.
        /// </summary>
        public System.IAsyncResult BeginGetAttachmentsByItemId(long itemId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAttachmentsByItemId", new object[] {
                        itemId}, callback, asyncState);
        }
        
        /// <summary>
        /// The cast to Attmt[] mirrors the blocking method, so both forms return the same shape of
        /// data.
        /// </summary>
        public Attmt[] EndGetAttachmentsByItemId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Attmt[])(results[0]));
        }
        
        public void GetAttachmentsByItemIdAsync(long itemId) {
            this.GetAttachmentsByItemIdAsync(itemId, null);
        }

        /// <summary>
        /// The completion for this call goes to OnGetAttachmentsByItemIdOperationCompleted, posted
        /// on the synchronization context captured at this call.
        /// </summary>
        public void GetAttachmentsByItemIdAsync(long itemId, object userState) {
            if ((this.GetAttachmentsByItemIdOperationCompleted == null)) {
                this.GetAttachmentsByItemIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAttachmentsByItemIdOperationCompleted);
            }
            this.InvokeAsync("GetAttachmentsByItemId", new object[] {
                        itemId}, this.GetAttachmentsByItemIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// The raw results array goes into GetAttachmentsByItemIdCompletedEventArgs, so the
        /// attachments reach the handler through that args object.
        /// </summary>
        private void OnGetAttachmentsByItemIdOperationCompleted(object arg) {
            if ((this.et != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.et(this, new GetAttachmentsByItemIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Association lookups take one item id and return an array of ItemFileAssoc records as
        /// deserialized from the reply.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemFileAssociationsByItemId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemFileAssoc[] GetItemFileAssociationsByItemId(long itemId) {
            // The item id is the only argument; element 0 of the reply is the association array.
            object[] results = this.Invoke("GetItemFileAssociationsByItemId", new object[] {
                        itemId});
            return ((ItemFileAssoc[])(results[0]));
        }
        
        /// <summary>
        /// Begin form; the association array is read later through
        /// EndGetItemFileAssociationsByItemId.
        /// </summary>
        public System.IAsyncResult BeginGetItemFileAssociationsByItemId(long itemId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemFileAssociationsByItemId", new object[] {
                        itemId}, callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke rethrows any failure before the cast, so a failed call never reaches the array
        /// cast.
        /// </summary>
        public ItemFileAssoc[] EndGetItemFileAssociationsByItemId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemFileAssoc[])(results[0]));
        }
        
        public void GetItemFileAssociationsByItemIdAsync(long itemId) {
            this.GetItemFileAssociationsByItemIdAsync(itemId, null);
        }

        /// <summary>
        /// The callback delegate is shared by every later association request on this proxy
        /// instance.
        /// </summary>
        public void GetItemFileAssociationsByItemIdAsync(long itemId, object userState) {
            if ((this.GetItemFileAssociationsByItemIdOperationCompleted == null)) {
                this.GetItemFileAssociationsByItemIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemFileAssociationsByItemIdOperationCompleted);
            }
            this.InvokeAsync("GetItemFileAssociationsByItemId", new object[] {
                        itemId}, this.GetItemFileAssociationsByItemIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the results into GetItemFileAssociationsByItemIdCompletedEventArgs; when the field
        /// is null the results are discarded.
        /// </summary>
        private void OnGetItemFileAssociationsByItemIdOperationCompleted(object arg) {
            if ((this.eu != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.eu(this, new GetItemFileAssociationsByItemIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Looks items up from the other direction, by a file master id rather than an item id.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemsByFileMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetItemsByFileMasterId(long FileMasterID) {
            // FileMasterID keeps its capitalized name; the base class builds the request from the
            // method's own parameter name, so renaming the parameter changes the element name sent
            // to the service.
            object[] results = this.Invoke("GetItemsByFileMasterId", new object[] {
                        FileMasterID});
            return ((Item[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetItemsByFileMasterId(long FileMasterID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemsByFileMasterId", new object[] {
                        FileMasterID}, callback, asyncState);
        }
        
        /// <summary>
        /// Same unwrapping as the blocking call: the first element is cast to an Item array.
        /// </summary>
        public Item[] EndGetItemsByFileMasterId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        public void GetItemsByFileMasterIdAsync(long FileMasterID) {
            this.GetItemsByFileMasterIdAsync(FileMasterID, null);
        }

        /// <summary>
        /// Starts the lookup and routes its completion through
        /// OnGetItemsByFileMasterIdOperationCompleted.
        /// </summary>
        public void GetItemsByFileMasterIdAsync(long FileMasterID, object userState) {
            if ((this.GetItemsByFileMasterIdOperationCompleted == null)) {
                this.GetItemsByFileMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByFileMasterIdOperationCompleted);
            }
            this.InvokeAsync("GetItemsByFileMasterId", new object[] {
                        FileMasterID}, this.GetItemsByFileMasterIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards the Item array with the error and cancel state inside
        /// GetItemsByFileMasterIdCompletedEventArgs.
        /// </summary>
        private void OnGetItemsByFileMasterIdOperationCompleted(object arg) {
            if ((this.ev != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ev(this, new GetItemsByFileMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Batch lookup: one request carries every id, and a single Item array comes back.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemsByIds", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetItemsByIds(long[] itemIds) {
            // The long[] becomes a single element of the argument array, matching the method's
            // single parameter, so the whole id list is serialized as one value rather than spread
            // across several parameters.
            object[] results = this.Invoke("GetItemsByIds", new object[] {
                        itemIds});
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Begin form of the batch lookup; the id array is wrapped as one element exactly as in the
        /// blocking call.
        /// </summary>
        public System.IAsyncResult BeginGetItemsByIds(long[] itemIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemsByIds", new object[] {
                        itemIds}, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the Item array from the first result element after EndInvoke has rethrown any
        /// error.
        /// </summary>
        public Item[] EndGetItemsByIds(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        public void GetItemsByIdsAsync(long[] itemIds) {
            this.GetItemsByIdsAsync(itemIds, null);
        }

        /// <summary>
        /// The id array is sent as a single argument, the same as in the blocking and Begin forms.
        /// </summary>
        public void GetItemsByIdsAsync(long[] itemIds, object userState) {
            if ((this.GetItemsByIdsOperationCompleted == null)) {
                this.GetItemsByIdsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByIdsOperationCompleted);
            }
            this.InvokeAsync("GetItemsByIds", new object[] {
                        itemIds}, this.GetItemsByIdsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Passes the raw results to GetItemsByIdsCompletedEventArgs for the handler.
        /// </summary>
        private void OnGetItemsByIdsOperationCompleted(object arg) {
            if ((this.ew != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ew(this, new GetItemsByIdsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Parameterless operation that returns every item property definition as a PropDef array.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllItemPropertyDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDef[] GetAllItemPropertyDefinitions() {
            // An empty argument array, not null, is passed because the operation takes no
            // parameters and Invoke expects one array element for each parameter.
            object[] results = this.Invoke("GetAllItemPropertyDefinitions", new object[0]);
            return ((PropDef[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllItemPropertyDefinitions(System.AsyncCallback callback, object asyncState) {
            // Uses the same empty argument array as the blocking call.
            return this.BeginInvoke("GetAllItemPropertyDefinitions", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Casts the first result element to PropDef[] after EndInvoke has finished or rethrown.
        /// </summary>
        public PropDef[] EndGetAllItemPropertyDefinitions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropDef[])(results[0]));
        }
        
        /// <summary>
        /// With no arguments, this overload only supplies a null user state.
        /// </summary>
        public void GetAllItemPropertyDefinitionsAsync() {
            this.GetAllItemPropertyDefinitionsAsync(null);
        }

        public void GetAllItemPropertyDefinitionsAsync(object userState) {
            if ((this.GetAllItemPropertyDefinitionsOperationCompleted == null)) {
                this.GetAllItemPropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllItemPropertyDefinitionsOperationCompleted);
            }
            // No arguments go with the request, so only the callback and userState distinguish
            // this call from others.
            this.InvokeAsync("GetAllItemPropertyDefinitions", new object[0], this.GetAllItemPropertyDefinitionsOperationCompleted, userState);
        }
        
        /// <summary>
        /// The PropDef array reaches the handler through
        /// GetAllItemPropertyDefinitionsCompletedEventArgs.
        /// </summary>
        private void OnGetAllItemPropertyDefinitionsOperationCompleted(object arg) {
            if ((this.ex != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ex(this, new GetAllItemPropertyDefinitionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends a whole PropDef object to the service; nothing comes back but success or a fault.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateItemPropertyDefinition", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UpdateItemPropertyDefinition(PropDef pd) {
            // pd is serialized as the single argument and the empty result array is ignored.
            this.Invoke("UpdateItemPropertyDefinition", new object[] {
                        pd});
        }
        
        /// <summary>
        /// Begin form of the property-definition update; it must be completed with
        /// EndUpdateItemPropertyDefinition.
        /// </summary>
        public System.IAsyncResult BeginUpdateItemPropertyDefinition(PropDef pd, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateItemPropertyDefinition", new object[] {
                        pd}, callback, asyncState);
        }
        
        /// <summary>
        /// Needed only to finish the call and surface any error, since the operation returns
        /// nothing.
        /// </summary>
        public void EndUpdateItemPropertyDefinition(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void UpdateItemPropertyDefinitionAsync(PropDef pd) {
            this.UpdateItemPropertyDefinitionAsync(pd, null);
        }

        /// <summary>
        /// Starts the update and routes its outcome through
        /// OnUpdateItemPropertyDefinitionOperationCompleted.
        /// </summary>
        public void UpdateItemPropertyDefinitionAsync(PropDef pd, object userState) {
            if ((this.UpdateItemPropertyDefinitionOperationCompleted == null)) {
                this.UpdateItemPropertyDefinitionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemPropertyDefinitionOperationCompleted);
            }
            this.InvokeAsync("UpdateItemPropertyDefinition", new object[] {
                        pd}, this.UpdateItemPropertyDefinitionOperationCompleted, userState);
        }
        
        /// <summary>
        /// A plain AsyncCompletedEventArgs is enough here because the update returns no value.
        /// </summary>
        private void OnUpdateItemPropertyDefinitionOperationCompleted(object arg) {
            if ((this.ey != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ey(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Creates a property definition from five values and returns the resulting PropDef from
        /// the service.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddItemPropertyDefinition", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropDef AddItemPropertyDefinition(string propertyIdentifier, string dataType, object defaultValue, object[] valueList, bool allowDuplicateNames) {
            // The five arguments are packed in declaration order; defaultValue and the valueList
            // elements are typed object, so the serializer writes each with its runtime type.
            object[] results = this.Invoke("AddItemPropertyDefinition", new object[] {
                        propertyIdentifier,
                        dataType,
                        defaultValue,
                        valueList,
                        allowDuplicateNames});
            // The single PropDef in element 0 is the definition as the service returns it, which
            // may differ from the values that were sent.
            return ((PropDef)(results[0]));
        }
        
        /// <summary>
        /// Takes the same five arguments in the same order, followed by the callback and
        /// asyncState.
        /// </summary>
        public System.IAsyncResult BeginAddItemPropertyDefinition(string propertyIdentifier, string dataType, object defaultValue, object[] valueList, bool allowDuplicateNames, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemPropertyDefinition", new object[] {
                        propertyIdentifier,
                        dataType,
                        defaultValue,
                        valueList,
                        allowDuplicateNames}, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the call begun with BeginAddItemPropertyDefinition and unwraps the returned
        /// PropDef.
        /// </summary>
        public PropDef EndAddItemPropertyDefinition(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropDef)(results[0]));
        }
        
        /// <summary>
        /// Forwards all five arguments unchanged and adds a null user state.
        /// </summary>
        public void AddItemPropertyDefinitionAsync(string propertyIdentifier, string dataType, object defaultValue, object[] valueList, bool allowDuplicateNames) {
            this.AddItemPropertyDefinitionAsync(propertyIdentifier, dataType, defaultValue, valueList, allowDuplicateNames, null);
        }

        public void AddItemPropertyDefinitionAsync(string propertyIdentifier, string dataType, object defaultValue, object[] valueList, bool allowDuplicateNames, object userState) {
            if ((this.AddItemPropertyDefinitionOperationCompleted == null)) {
                this.AddItemPropertyDefinitionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemPropertyDefinitionOperationCompleted);
            }
            // The argument array here must keep the same order as in the blocking and Begin forms,
            // because all three share one parameter mapping.
            this.InvokeAsync("AddItemPropertyDefinition", new object[] {
                        propertyIdentifier,
                        dataType,
                        defaultValue,
                        valueList,
                        allowDuplicateNames}, this.AddItemPropertyDefinitionOperationCompleted, userState);
        }
        
        /// <summary>
        /// Hands the returned PropDef to the handler inside
        /// AddItemPropertyDefinitionCompletedEventArgs.
        /// </summary>
        private void OnAddItemPropertyDefinitionOperationCompleted(object arg) {
            if ((this.ez != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ez(this, new AddItemPropertyDefinitionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Removes a unit of measure by id; the call returns nothing and reports failure only as a
        /// fault.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteUnitOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteUnitOfMeasure(long uomID) {
            // The id is the only argument, and any reply content is discarded.
            this.Invoke("DeleteUnitOfMeasure", new object[] {
                        uomID});
        }
        
        /// <summary>
        /// Begin form of the delete; it is completed with EndDeleteUnitOfMeasure.
        /// </summary>
        public System.IAsyncResult BeginDeleteUnitOfMeasure(long uomID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteUnitOfMeasure", new object[] {
                        uomID}, callback, asyncState);
        }
        
        /// <summary>
        /// Calling this is how a Begin caller finds out whether the delete failed.
        /// </summary>
        public void EndDeleteUnitOfMeasure(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void DeleteUnitOfMeasureAsync(long uomID) {
            this.DeleteUnitOfMeasureAsync(uomID, null);
        }

        /// <summary>
        /// Starts the delete and routes its outcome through
        /// OnDeleteUnitOfMeasureOperationCompleted.
        /// </summary>
        public void DeleteUnitOfMeasureAsync(long uomID, object userState) {
            if ((this.DeleteUnitOfMeasureOperationCompleted == null)) {
                this.DeleteUnitOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteUnitOfMeasureOperationCompleted);
            }
            this.InvokeAsync("DeleteUnitOfMeasure", new object[] {
                        uomID}, this.DeleteUnitOfMeasureOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards only the error, the cancel flag and the user state, since the delete returns no
        /// result.
        /// </summary>
        private void OnDeleteUnitOfMeasureOperationCompleted(object arg) {
            if ((this.fa != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.fa(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Creates a unit of measure from a name, an abbreviation, a float conversion value and
        /// another unit's id, and returns the created UnitOfMeasure.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddUnitOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public UnitOfMeasure AddUnitOfMeasure(string unitName, string abbreviation, float conversion, long baseUofMID) {
            // Example: AddUnitOfMeasure("Millimeter", "mm", 0.001f, 5) packs the two strings, the
            // boxed float and the boxed long in that order; the order must match the parameter
            // list.
            object[] results = this.Invoke("AddUnitOfMeasure", new object[] {
                        unitName,
                        abbreviation,
                        conversion,
                        baseUofMID});
            // Element 0 is the created unit as deserialized from the reply.
            return ((UnitOfMeasure)(results[0]));
        }
        
        /// <summary>
        /// Same four arguments in the same order, followed by the callback and asyncState.
        /// </summary>
        public System.IAsyncResult BeginAddUnitOfMeasure(string unitName, string abbreviation, float conversion, long baseUofMID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddUnitOfMeasure", new object[] {
                        unitName,
                        abbreviation,
                        conversion,
                        baseUofMID}, callback, asyncState);
        }
        
        /// <summary>
        /// Unwraps the created UnitOfMeasure once EndInvoke has completed or rethrown.
        /// </summary>
        public UnitOfMeasure EndAddUnitOfMeasure(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure)(results[0]));
        }
        
        public void AddUnitOfMeasureAsync(string unitName, string abbreviation, float conversion, long baseUofMID) {
            this.AddUnitOfMeasureAsync(unitName, abbreviation, conversion, baseUofMID, null);
        }

        /// <summary>
        /// Creates the callback on first use and starts the request with the four arguments in
        /// parameter order.
        /// </summary>
        public void AddUnitOfMeasureAsync(string unitName, string abbreviation, float conversion, long baseUofMID, object userState) {
            if ((this.AddUnitOfMeasureOperationCompleted == null)) {
                this.AddUnitOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddUnitOfMeasureOperationCompleted);
            }
            this.InvokeAsync("AddUnitOfMeasure", new object[] {
                        unitName,
                        abbreviation,
                        conversion,
                        baseUofMID}, this.AddUnitOfMeasureOperationCompleted, userState);
        }
        
        /// <summary>
        /// Passes the created unit to the handler inside AddUnitOfMeasureCompletedEventArgs; when
        /// the field is null the result is dropped.
        /// </summary>
        private void OnAddUnitOfMeasureOperationCompleted(object arg) {
            if ((this.fb != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.fb(this, new AddUnitOfMeasureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
