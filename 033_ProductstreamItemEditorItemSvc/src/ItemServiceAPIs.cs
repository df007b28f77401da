/*
 * Exposes the item-service SOAP operations for numbering schemes, items, property definition
 * mappings and item types, each in up to three calling styles built on the inherited
 * SoapHttpClientProtocol machinery. The blocking form passes the operation name and an argument
 * array to Invoke and casts the first element of the reply. The Begin/End pair splits that same
 * exchange around an IAsyncResult. The ...Async pair starts InvokeAsync and later raises a
 * ...Completed event through a private relay method, whose delegate sits in a per-operation field
 * that is created on first use and then reused by later calls on the same instance. Every
 * operation declared here carries a SoapHeader attribute naming SecurityHeaderValue, so whatever
 * that member holds when a call starts travels with the request.
 */
namespace ProductstreamItemEditor.ItemSvc {
    using System.Xml.Serialization;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System;
    using System.ComponentModel;
    
    
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// This overload passes null as userState. Completions of such calls all look alike in the
        /// Completed handler, and they cannot be singled out for CancelAsync.
        /// </summary>
        public void AddNumberingSchemeAsync(NumSchm nsd) {
            this.AddNumberingSchemeAsync(nsd, null);
        }
        
        /// <summary>
        /// Starts the exchange and returns at once. The outcome reaches
        /// OnAddNumberingSchemeOperationCompleted, which raises AddNumberingSchemeCompleted. The
        /// userState object comes back unchanged in the event args, and CancelAsync uses it as the
        /// key for cancelling this pending call.
        /// </summary>
        public void AddNumberingSchemeAsync(NumSchm nsd, object userState) {
            // The relay delegate is built only on the first asynchronous call and cached in the
            // field. Every later call reuses the same SendOrPostCallback instead of allocating a
            // new one.
            if ((this.AddNumberingSchemeOperationCompleted == null)) {
                this.AddNumberingSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddNumberingSchemeOperationCompleted);
            }
            // InvokeAsync finds the operation's SOAP metadata by this exact name, so the string
            // must match the proxy method that carries the attributes. The argument array must
            // follow that method's parameter order.
            this.InvokeAsync("AddNumberingScheme", new object[] {
                        nsd}, this.AddNumberingSchemeOperationCompleted, userState);
        }
        
        /// <summary>
        /// InvokeAsync calls this through the AsyncOperation it created at start. The callback
        /// therefore runs on the synchronization context that was current when the call began, such
        /// as a UI thread, not on a network thread.
        /// </summary>
        private void OnAddNumberingSchemeOperationCompleted(object arg) {
            // When no handler is subscribed, the outcome is dropped without notice, and that
            // includes any Error the call produced.
            if ((this.AddNumberingSchemeCompleted != null)) {
                // InvokeAsync hands its InvokeCompletedEventArgs to the relay as a plain object,
                // so this cast recovers the results, error, cancel flag and user state.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results is forwarded because this operation produces a value. The typed event
                // args wrap the raw results array so that handlers can read them.
                this.AddNumberingSchemeCompleted(this, new AddNumberingSchemeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The SecurityHeaderValue member is serialized into the SOAP header of this request. The
        /// document-method attribute fixes the SOAPAction, the request and response namespaces and
        /// literal encoding. It also wraps the parameters in an element named after the operation.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UpdateNumberingScheme(NumSchm nsd) {
            // Blocks until the server replies. A SOAP fault surfaces as an exception thrown from
            // Invoke. The operation returns nothing, so the results array Invoke returns is
            // discarded.
            this.Invoke("UpdateNumberingScheme", new object[] {
                        nsd});
        }
        
        /// <summary>
        /// Sends the same request without blocking. The returned IAsyncResult must later go to
        /// EndUpdateNumberingScheme to finish the call and to surface any failure.
        /// </summary>
        public System.IAsyncResult BeginUpdateNumberingScheme(NumSchm nsd, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateNumberingScheme", new object[] {
                        nsd}, callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke waits if the call is still running and rethrows any exception it raised. A
        /// caller that never reaches this line never learns whether the update failed.
        /// </summary>
        public void EndUpdateNumberingScheme(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void UpdateNumberingSchemeAsync(NumSchm nsd) {
            this.UpdateNumberingSchemeAsync(nsd, null);
        }
        
        /// <summary>
        /// Works like the numbering-scheme add above, except that completion raises
        /// UpdateNumberingSchemeCompleted with no result payload.
        /// </summary>
        public void UpdateNumberingSchemeAsync(NumSchm nsd, object userState) {
            if ((this.UpdateNumberingSchemeOperationCompleted == null)) {
                this.UpdateNumberingSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateNumberingSchemeOperationCompleted);
            }
            // Uses the same operation name as the blocking form, so both styles share the header
            // and binding attributes declared on UpdateNumberingScheme.
            this.InvokeAsync("UpdateNumberingScheme", new object[] {
                        nsd}, this.UpdateNumberingSchemeOperationCompleted, userState);
        }
        
        /// <summary>
        /// Relays the finished update to UpdateNumberingSchemeCompleted on the context captured at
        /// start. Nothing happens when no handler is attached.
        /// </summary>
        private void OnUpdateNumberingSchemeOperationCompleted(object arg) {
            if ((this.UpdateNumberingSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The operation returns nothing, so the plain AsyncCompletedEventArgs carries only
                // the error, the cancel flag and the user state, and handlers must check Error
                // themselves.
                this.UpdateNumberingSchemeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Header and binding settings are the same as for the other operations. Only the action
        /// name and the parameter list differ.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeleteNumberingScheme(long schemeId) {
            // The long id is boxed into the argument array. Under the wrapped style the serializer
            // writes it as the only child element of the request wrapper.
            this.Invoke("DeleteNumberingScheme", new object[] {
                        schemeId});
        }
        
        /// <summary>
        /// Starts the delete without blocking. asyncState is stored in the IAsyncResult for the
        /// callback, and the callback should finish the call with EndDeleteNumberingScheme.
        /// </summary>
        public System.IAsyncResult BeginDeleteNumberingScheme(long schemeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteNumberingScheme", new object[] {
                        schemeId}, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the asynchronous delete. This is where any fault from the server is rethrown.
        /// </summary>
        public void EndDeleteNumberingScheme(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <summary>
        /// Same as the two-argument overload with null userState.
        /// </summary>
        public void DeleteNumberingSchemeAsync(long schemeId) {
            this.DeleteNumberingSchemeAsync(schemeId, null);
        }
        
        /// <summary>
        /// Event-based delete: the callback field is filled on first use, and the outcome arrives
        /// through DeleteNumberingSchemeCompleted.
        /// </summary>
        public void DeleteNumberingSchemeAsync(long schemeId, object userState) {
            if ((this.DeleteNumberingSchemeOperationCompleted == null)) {
                this.DeleteNumberingSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteNumberingSchemeOperationCompleted);
            }
            this.InvokeAsync("DeleteNumberingScheme", new object[] {
                        schemeId}, this.DeleteNumberingSchemeOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises DeleteNumberingSchemeCompleted only when a handler is attached. Failures are
        /// reported only through the Error property of the event args.
        /// </summary>
        private void OnDeleteNumberingSchemeOperationCompleted(object arg) {
            if ((this.DeleteNumberingSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteNumberingSchemeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The reply's first element is deserialized as an Item, so this operation, unlike the void
        /// ones, reads the results array Invoke returns.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetLatestItemByItemNumber", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item GetLatestItemByItemNumber(string itemNumber) {
            // The item number is the only argument, carried as a string element inside the
            // wrapper.
            object[] results = this.Invoke("GetLatestItemByItemNumber", new object[] {
                        itemNumber});
            // results[0] holds the deserialized return element. A nil return becomes null, and the
            // cast lets null through, so callers should be ready for a null Item.
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Begins the lookup. The Item becomes available only after EndGetLatestItemByItemNumber.
        /// </summary>
        public System.IAsyncResult BeginGetLatestItemByItemNumber(string itemNumber, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetLatestItemByItemNumber", new object[] {
                        itemNumber}, callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke rethrows any failure first. The result is then cast exactly as in the blocking
        /// form, including the null case.
        /// </summary>
        public Item EndGetLatestItemByItemNumber(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Stateless form of the event-based lookup.
        /// </summary>
        public void GetLatestItemByItemNumberAsync(string itemNumber) {
            this.GetLatestItemByItemNumberAsync(itemNumber, null);
        }
        
        /// <summary>
        /// Starts the lookup. The Item reaches handlers through the event args built in
        /// OnGetLatestItemByItemNumberOperationCompleted.
        /// </summary>
        public void GetLatestItemByItemNumberAsync(string itemNumber, object userState) {
            if ((this.GetLatestItemByItemNumberOperationCompleted == null)) {
                this.GetLatestItemByItemNumberOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLatestItemByItemNumberOperationCompleted);
            }
            this.InvokeAsync("GetLatestItemByItemNumber", new object[] {
                        itemNumber}, this.GetLatestItemByItemNumberOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts the raw completion into typed event args. The raw results array is passed
        /// through, and the Item is read from it later.
        /// </summary>
        private void OnGetLatestItemByItemNumberOperationCompleted(object arg) {
            if ((this.GetLatestItemByItemNumberCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results, Error, Cancelled and UserState are all forwarded. Handlers should check
                // Error and Cancelled before using the result.
                this.GetLatestItemByItemNumberCompleted(this, new GetLatestItemByItemNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Removes several property definitions in one request. The whole id array is the single
        /// parameter.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteItemPropertyDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeleteItemPropertyDefinitions(long[] propertyDefIDs) {
            // All ids go in one array argument, so the server receives them as a single request
            // rather than one call per id.
            this.Invoke("DeleteItemPropertyDefinitions", new object[] {
                        propertyDefIDs});
        }
        
        /// <summary>
        /// Starts the batch delete. Finishing with EndDeleteItemPropertyDefinitions is the only way
        /// to observe a failure in this style.
        /// </summary>
        public System.IAsyncResult BeginDeleteItemPropertyDefinitions(long[] propertyDefIDs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteItemPropertyDefinitions", new object[] {
                        propertyDefIDs}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any error of the batch delete. There is no return value.
        /// </summary>
        public void EndDeleteItemPropertyDefinitions(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void DeleteItemPropertyDefinitionsAsync(long[] propertyDefIDs) {
            this.DeleteItemPropertyDefinitionsAsync(propertyDefIDs, null);
        }
        
        /// <summary>
        /// Event-based batch delete. DeleteItemPropertyDefinitionsCompleted carries only status,
        /// not per-id outcomes.
        /// </summary>
        public void DeleteItemPropertyDefinitionsAsync(long[] propertyDefIDs, object userState) {
            if ((this.DeleteItemPropertyDefinitionsOperationCompleted == null)) {
                this.DeleteItemPropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemPropertyDefinitionsOperationCompleted);
            }
            this.InvokeAsync("DeleteItemPropertyDefinitions", new object[] {
                        propertyDefIDs}, this.DeleteItemPropertyDefinitionsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Relays completion of the batch delete when a handler is attached. Otherwise the outcome
        /// is lost.
        /// </summary>
        private void OnDeleteItemPropertyDefinitionsOperationCompleted(object arg) {
            if ((this.DeleteItemPropertyDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteItemPropertyDefinitionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The action string is split across two literals joined with +. The joined value is the
        /// full SOAPAction, and both halves must be kept together when editing.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllPropertyDefinitionMapping" +
            "s", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDefMap[] GetAllPropertyDefinitionMappings() {
            // The operation has no parameters, but Invoke still needs an argument array, so an
            // empty one is passed.
            object[] results = this.Invoke("GetAllPropertyDefinitionMappings", new object[0]);
            // The first result element is cast to a PropDefMap array. A nil reply yields null
            // rather than an empty array.
            return ((PropDefMap[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllPropertyDefinitionMappings(System.AsyncCallback callback, object asyncState) {
            // The empty argument array matches the parameterless operation. The callback and state
            // go only to the asynchronous machinery.
            return this.BeginInvoke("GetAllPropertyDefinitionMappings", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the fetch and returns the mapping array, or rethrows the call's failure.
        /// </summary>
        public PropDefMap[] EndGetAllPropertyDefinitionMappings(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropDefMap[])(results[0]));
        }
        
        public void GetAllPropertyDefinitionMappingsAsync() {
            this.GetAllPropertyDefinitionMappingsAsync(null);
        }
        
        /// <summary>
        /// The only argument besides the callback is userState, since the operation itself takes
        /// none.
        /// </summary>
        public void GetAllPropertyDefinitionMappingsAsync(object userState) {
            if ((this.GetAllPropertyDefinitionMappingsOperationCompleted == null)) {
                this.GetAllPropertyDefinitionMappingsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllPropertyDefinitionMappingsOperationCompleted);
            }
            // An empty argument array is sent here for the same reason as in the blocking form.
            this.InvokeAsync("GetAllPropertyDefinitionMappings", new object[0], this.GetAllPropertyDefinitionMappingsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetAllPropertyDefinitionMappingsCompleted with the raw results array, from which
        /// the mapping array is read.
        /// </summary>
        private void OnGetAllPropertyDefinitionMappingsOperationCompleted(object arg) {
            if ((this.GetAllPropertyDefinitionMappingsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllPropertyDefinitionMappingsCompleted(this, new GetAllPropertyDefinitionMappingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Queries property definitions filtered by two arguments. Both are serialized as separate
        /// child elements of the request wrapper.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetMappablePropertyDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDef[] GetMappablePropertyDefinitions(SupportedMap supportedMapping, PropDefType propertyClass) {
            // supportedMapping and propertyClass are placed in the same order as the method's
            // parameters. Swapping them would misalign the serialized elements.
            object[] results = this.Invoke("GetMappablePropertyDefinitions", new object[] {
                        supportedMapping,
                        propertyClass});
            // The reply is cast to a PropDef array. A nil reply comes back as null.
            return ((PropDef[])(results[0]));
        }
        
        /// <summary>
        /// Starts the filtered query with the same two arguments in the same order.
        /// </summary>
        public System.IAsyncResult BeginGetMappablePropertyDefinitions(SupportedMap supportedMapping, PropDefType propertyClass, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetMappablePropertyDefinitions", new object[] {
                        supportedMapping,
                        propertyClass}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any failure and returns the PropDef array from the first result element.
        /// </summary>
        public PropDef[] EndGetMappablePropertyDefinitions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropDef[])(results[0]));
        }
        
        /// <summary>
        /// Stateless variant. It forwards both filter arguments and passes null userState.
        /// </summary>
        public void GetMappablePropertyDefinitionsAsync(SupportedMap supportedMapping, PropDefType propertyClass) {
            this.GetMappablePropertyDefinitionsAsync(supportedMapping, propertyClass, null);
        }
        
        /// <summary>
        /// The two filter arguments and userState are all passed through. The delegate field is
        /// shared by every event-based call to this operation.
        /// </summary>
        public void GetMappablePropertyDefinitionsAsync(SupportedMap supportedMapping, PropDefType propertyClass, object userState) {
            if ((this.GetMappablePropertyDefinitionsOperationCompleted == null)) {
                this.GetMappablePropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetMappablePropertyDefinitionsOperationCompleted);
            }
            this.InvokeAsync("GetMappablePropertyDefinitions", new object[] {
                        supportedMapping,
                        propertyClass}, this.GetMappablePropertyDefinitionsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Relays the filtered query's outcome to GetMappablePropertyDefinitionsCompleted,
        /// including the raw results.
        /// </summary>
        private void OnGetMappablePropertyDefinitionsOperationCompleted(object arg) {
            if ((this.GetMappablePropertyDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetMappablePropertyDefinitionsCompleted(this, new GetMappablePropertyDefinitionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Like the fetch above, the SOAPAction here is assembled from two string literals.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAllPropertyDefinitionMapp" +
            "ings", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDefMap[] UpdateAllPropertyDefinitionMappings(PropDefMap[] pdms) {
            // Sends the full mapping array and receives an array back. The returned objects are
            // freshly deserialized and separate from the ones sent, so the caller should keep the
            // returned array when it needs the server's version.
            object[] results = this.Invoke("UpdateAllPropertyDefinitionMappings", new object[] {
                        pdms});
            // Casts the reply to a PropDefMap array. Null comes back if the server returns nil.
            return ((PropDefMap[])(results[0]));
        }
        
        /// <summary>
        /// Starts the bulk update. The returned mappings are available only through
        /// EndUpdateAllPropertyDefinitionMappings.
        /// </summary>
        public System.IAsyncResult BeginUpdateAllPropertyDefinitionMappings(PropDefMap[] pdms, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAllPropertyDefinitionMappings", new object[] {
                        pdms}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the bulk update, rethrowing its failure or returning the server's mapping
        /// array.
        /// </summary>
        public PropDefMap[] EndUpdateAllPropertyDefinitionMappings(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropDefMap[])(results[0]));
        }
        
        public void UpdateAllPropertyDefinitionMappingsAsync(PropDefMap[] pdms) {
            this.UpdateAllPropertyDefinitionMappingsAsync(pdms, null);
        }
        
        /// <summary>
        /// Event-based bulk update. The server's array arrives in the
        /// UpdateAllPropertyDefinitionMappingsCompleted event args.
        /// </summary>
        public void UpdateAllPropertyDefinitionMappingsAsync(PropDefMap[] pdms, object userState) {
            if ((this.UpdateAllPropertyDefinitionMappingsOperationCompleted == null)) {
                this.UpdateAllPropertyDefinitionMappingsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAllPropertyDefinitionMappingsOperationCompleted);
            }
            this.InvokeAsync("UpdateAllPropertyDefinitionMappings", new object[] {
                        pdms}, this.UpdateAllPropertyDefinitionMappingsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Passes Results on so that handlers can read the returned mappings. Nothing is raised
        /// without a subscriber.
        /// </summary>
        private void OnUpdateAllPropertyDefinitionMappingsOperationCompleted(object arg) {
            if ((this.UpdateAllPropertyDefinitionMappingsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAllPropertyDefinitionMappingsCompleted(this, new UpdateAllPropertyDefinitionMappingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Fetches every item type in one call with no parameters.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllItemTypes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemTyp[] GetAllItemTypes() {
            // Uses an empty argument array because the operation takes no input.
            object[] results = this.Invoke("GetAllItemTypes", new object[0]);
            // Casts the first reply element to an ItemTyp array, which is null if the server
            // returns nil.
            return ((ItemTyp[])(results[0]));
        }
        
        /// <summary>
        /// Begins the parameterless fetch. Only the callback and state are supplied.
        /// </summary>
        public System.IAsyncResult BeginGetAllItemTypes(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllItemTypes", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke rethrows any failure before the cast runs.
        /// </summary>
        public ItemTyp[] EndGetAllItemTypes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemTyp[])(results[0]));
        }
        
        public void GetAllItemTypesAsync() {
            this.GetAllItemTypesAsync(null);
        }
        
        /// <summary>
        /// Starts the fetch. The type array arrives via GetAllItemTypesCompleted on the context
        /// captured at call time.
        /// </summary>
        public void GetAllItemTypesAsync(object userState) {
            if ((this.GetAllItemTypesOperationCompleted == null)) {
                this.GetAllItemTypesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllItemTypesOperationCompleted);
            }
            this.InvokeAsync("GetAllItemTypes", new object[0], this.GetAllItemTypesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the completion in GetAllItemTypesCompletedEventArgs when a handler exists.
        /// </summary>
        private void OnGetAllItemTypesOperationCompleted(object arg) {
            if ((this.GetAllItemTypesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllItemTypesCompleted(this, new GetAllItemTypesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Looks up one item type by its numeric id.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemTypeById", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemTyp GetItemTypeById(long itemTypeId) {
            // The id is boxed as the single argument of the wrapped request.
            object[] results = this.Invoke("GetItemTypeById", new object[] {
                        itemTypeId});
            // The reply is cast to a single ItemTyp. A nil reply gives null.
            return ((ItemTyp)(results[0]));
        }
        
        /// <summary>
        /// Starts the lookup by id without blocking.
        /// </summary>
        public System.IAsyncResult BeginGetItemTypeById(long itemTypeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemTypeById", new object[] {
                        itemTypeId}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the lookup, rethrowing any fault or returning the ItemTyp from the first result
        /// element.
        /// </summary>
        public ItemTyp EndGetItemTypeById(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemTyp)(results[0]));
        }
        
        public void GetItemTypeByIdAsync(long itemTypeId) {
            this.GetItemTypeByIdAsync(itemTypeId, null);
        }
        
        /// <summary>
        /// Event-based lookup by id. userState travels with the call and returns in the event args.
        /// </summary>
        public void GetItemTypeByIdAsync(long itemTypeId, object userState) {
            if ((this.GetItemTypeByIdOperationCompleted == null)) {
                this.GetItemTypeByIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemTypeByIdOperationCompleted);
            }
            this.InvokeAsync("GetItemTypeById", new object[] {
                        itemTypeId}, this.GetItemTypeByIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Relays the lookup result to GetItemTypeByIdCompleted, including the raw results.
        /// </summary>
        private void OnGetItemTypeByIdOperationCompleted(object arg) {
            if ((this.GetItemTypeByIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemTypeByIdCompleted(this, new GetItemTypeByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Creates an item type from a name and a list of property definition ids, and returns the
        /// type the server sends back.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemType", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemTyp AddItemType(string name, long[] propertyDefIdArray) {
            // name is sent first and propertyDefIdArray second, matching the parameter order. The
            // reply's first element is deserialized as the new ItemTyp.
            object[] results = this.Invoke("AddItemType", new object[] {
                        name,
                        propertyDefIdArray});
            // Returns that deserialized ItemTyp. It is a new object built from the reply, not one
            // supplied by the caller.
            return ((ItemTyp)(results[0]));
        }
        
        /// <summary>
        /// Starts the creation with both arguments in the same order as the blocking form.
        /// </summary>
        public System.IAsyncResult BeginAddItemType(string name, long[] propertyDefIdArray, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemType", new object[] {
                        name,
                        propertyDefIdArray}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any failure of the creation, otherwise returns the ItemTyp from the reply.
        /// </summary>
        public ItemTyp EndAddItemType(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemTyp)(results[0]));
        }
        
        public void AddItemTypeAsync(string name, long[] propertyDefIdArray) {
            this.AddItemTypeAsync(name, propertyDefIdArray, null);
        }
        
        /// <summary>
        /// Event-based creation. The new type reaches handlers via AddItemTypeCompleted.
        /// </summary>
        public void AddItemTypeAsync(string name, long[] propertyDefIdArray, object userState) {
            if ((this.AddItemTypeOperationCompleted == null)) {
                this.AddItemTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemTypeOperationCompleted);
            }
            this.InvokeAsync("AddItemType", new object[] {
                        name,
                        propertyDefIdArray}, this.AddItemTypeOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards the raw results so that AddItemTypeCompletedEventArgs can expose the created
        /// type.
        /// </summary>
        private void OnAddItemTypeOperationCompleted(object arg) {
            if ((this.AddItemTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemTypeCompleted(this, new AddItemTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The two attributes are listed in the opposite order from most operations. Attribute
        /// order has no effect, so header and binding behave the same.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateItemType", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateItemType(ItemTyp itemType) {
            // Sends the whole ItemTyp object. The operation returns nothing, so the caller's
            // object is not refreshed from the server.
            this.Invoke("UpdateItemType", new object[] {
                        itemType});
        }
        
        /// <summary>
        /// Starts the update. EndUpdateItemType must follow to observe failures.
        /// </summary>
        public System.IAsyncResult BeginUpdateItemType(ItemTyp itemType, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateItemType", new object[] {
                        itemType}, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the update and rethrows any exception it raised.
        /// </summary>
        public void EndUpdateItemType(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void UpdateItemTypeAsync(ItemTyp itemType) {
            this.UpdateItemTypeAsync(itemType, null);
        }
        
        /// <summary>
        /// Event-based update. Completion carries only status in plain AsyncCompletedEventArgs.
        /// </summary>
        public void UpdateItemTypeAsync(ItemTyp itemType, object userState) {
            if ((this.UpdateItemTypeOperationCompleted == null)) {
                this.UpdateItemTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemTypeOperationCompleted);
            }
            this.InvokeAsync("UpdateItemType", new object[] {
                        itemType}, this.UpdateItemTypeOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises UpdateItemTypeCompleted only when subscribed. Errors are visible only through its
        /// Error property.
        /// </summary>
        private void OnUpdateItemTypeOperationCompleted(object arg) {
            if ((this.UpdateItemTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateItemTypeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends a whole array of item types in one request and returns an array.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAllItemTypes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemTyp[] UpdateAllItemTypes(ItemTyp[] its) {
            // The input array is the single argument. The reply array is separate, newly
            // deserialized objects.
            object[] results = this.Invoke("UpdateAllItemTypes", new object[] {
                        its});
            // Casts the reply to an ItemTyp array. A nil reply yields null.
            return ((ItemTyp[])(results[0]));
        }
        
        /// <summary>
        /// Starts the bulk item-type update without blocking.
        /// </summary>
        public System.IAsyncResult BeginUpdateAllItemTypes(ItemTyp[] its, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAllItemTypes", new object[] {
                        its}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the bulk update, rethrowing a fault or returning the server's array.
        /// </summary>
        public ItemTyp[] EndUpdateAllItemTypes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemTyp[])(results[0]));
        }
        
        public void UpdateAllItemTypesAsync(ItemTyp[] its) {
            this.UpdateAllItemTypesAsync(its, null);
        }
        
        /// <summary>
        /// Event-based bulk update. The returned array arrives through UpdateAllItemTypesCompleted.
        /// </summary>
        public void UpdateAllItemTypesAsync(ItemTyp[] its, object userState) {
            if ((this.UpdateAllItemTypesOperationCompleted == null)) {
                this.UpdateAllItemTypesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAllItemTypesOperationCompleted);
            }
            this.InvokeAsync("UpdateAllItemTypes", new object[] {
                        its}, this.UpdateAllItemTypesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Passes the raw results to UpdateAllItemTypesCompletedEventArgs so that handlers can read
        /// the returned types.
        /// </summary>
        private void OnUpdateAllItemTypesOperationCompleted(object arg) {
            if ((this.UpdateAllItemTypesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAllItemTypesCompleted(this, new UpdateAllItemTypesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Same reversed attribute order as the item-type update, with the same effect as the usual
        /// order.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteItemType", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteItemType(long itemTypeId) {
            // Sends only the id. The operation has no return value, so success is known only by
            // the absence of an exception.
            this.Invoke("DeleteItemType", new object[] {
                        itemTypeId});
        }
        
        /// <summary>
        /// Starts the delete. The IAsyncResult identifies it for EndDeleteItemType.
        /// </summary>
        public System.IAsyncResult BeginDeleteItemType(long itemTypeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteItemType", new object[] {
                        itemTypeId}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any error from the delete. Without this call a failure goes unnoticed.
        /// </summary>
        public void EndDeleteItemType(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void DeleteItemTypeAsync(long itemTypeId) {
            this.DeleteItemTypeAsync(itemTypeId, null);
        }
        
        /// <summary>
        /// Event-based delete. The callback field is created on first use, and userState comes back
        /// in the completion event.
        /// </summary>
        public void DeleteItemTypeAsync(long itemTypeId, object userState) {
            if ((this.DeleteItemTypeOperationCompleted == null)) {
                this.DeleteItemTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemTypeOperationCompleted);
            }
            this.InvokeAsync("DeleteItemType", new object[] {
                        itemTypeId}, this.DeleteItemTypeOperationCompleted, userState);
        }
        
        /// <summary>
        /// Runs on the captured context when the delete finishes and raises DeleteItemTypeCompleted
        /// if anyone listens.
        /// </summary>
        private void OnDeleteItemTypeOperationCompleted(object arg) {
            if ((this.DeleteItemTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Only Error, Cancelled and UserState are passed, because the delete returns no
                // data.
                this.DeleteItemTypeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
