#pragma warning disable 1591

namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol, Connectivity.Proxies.Utils.ISecurityService {
        /// <summary>
        /// Completion callback for the GetAllRevisionFormats asynchronous call. The framework
        /// invokes it through a SendOrPostCallback, so it runs on the synchronization context that
        /// was current when the call started, or on a pool thread if there was none.
        /// </summary>
        private void OnGetAllRevisionFormatsOperationCompleted(object arg) {
            // With no subscriber the reply, including any error, is dropped without notice,
            // because nothing else observes an asynchronous result.
            if ((this.GetAllRevisionFormatsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The untyped Results, Error, Cancelled and UserState are copied into the typed
                // event args. A server fault arrives here as Error instead of being thrown, so
                // handlers must check Error before reading results.
                this.GetAllRevisionFormatsCompleted(this, new GetAllRevisionFormatsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddRevisionFormat", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevFormat AddRevisionFormat(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride) {
            // Invoke serializes the four arguments in this exact order as the wrapped request
            // elements. Reordering the array would misalign them with the request element names
            // that the method signature produces.
            object[] results = this.Invoke("AddRevisionFormat", new object[] {
                        name,
                        sequenceSchemeId,
                        sequenceSchemeSeparatorArray,
                        initialRevisionOverride});
            // Slot 0 is the deserialized return element. A fault is raised by Invoke itself as an
            // exception, so this line only runs on success.
            return ((RevFormat)(results[0]));
        }
        
        /// <remarks/>
        public void AddRevisionFormatAsync(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride) {
            // Forwards with a null user state. That suits a caller with a single call in flight
            // that doesn't need to tell completions apart.
            this.AddRevisionFormatAsync(name, sequenceSchemeId, sequenceSchemeSeparatorArray, initialRevisionOverride, null);
        }
        
        /// <remarks/>
        public void AddRevisionFormatAsync(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride, object userState) {
            // The callback delegate is created on the first asynchronous call and stored in a
            // field, so later calls on the same instance reuse it instead of allocating a new
            // delegate each time.
            if ((this.AddRevisionFormatOperationCompleted == null)) {
                this.AddRevisionFormatOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddRevisionFormatOperationCompleted);
            }
            // Returns immediately. The result comes back through AddRevisionFormatCompleted, with
            // userState echoed so a caller can match overlapping calls to their completions.
            this.InvokeAsync("AddRevisionFormat", new object[] {
                        name,
                        sequenceSchemeId,
                        sequenceSchemeSeparatorArray,
                        initialRevisionOverride}, this.AddRevisionFormatOperationCompleted, userState);
        }
        
        /// <summary>
        /// Runs when an AddRevisionFormat request finishes, fails or is cancelled. It has the same
        /// shape as every other completion handler in this class, differing only in the event and
        /// event-args type.
        /// </summary>
        private void OnAddRevisionFormatOperationCompleted(object arg) {
            if ((this.AddRevisionFormatCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The typed args receive the raw Results array and expose the RevFormat from it.
                this.AddRevisionFormatCompleted(this, new AddRevisionFormatCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllRevisionSequenceSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevSeqSchm[] GetAllRevisionSequenceSchemes() {
            // Sends an empty argument array because the operation takes no parameters. A
            // zero-length array is still required, since Invoke expects an array.
            object[] results = this.Invoke("GetAllRevisionSequenceSchemes", new object[0]);
            // An array reply is cast directly. If the response carries no element for the return
            // value the slot is null and the cast yields null, so callers should treat null and an
            // empty array as possible outcomes.
            return ((RevSeqSchm[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllRevisionSequenceSchemesAsync() {
            // Parameterless convenience overload, forwarding a null user state.
            this.GetAllRevisionSequenceSchemesAsync(null);
        }
        
        /// <remarks/>
        public void GetAllRevisionSequenceSchemesAsync(object userState) {
            // Lazily caches the completion delegate for this operation, following the same pattern
            // as the other asynchronous starters.
            if ((this.GetAllRevisionSequenceSchemesOperationCompleted == null)) {
                this.GetAllRevisionSequenceSchemesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllRevisionSequenceSchemesOperationCompleted);
            }
            // The empty argument array matches the synchronous call. Completion is reported
            // through GetAllRevisionSequenceSchemesCompleted.
            this.InvokeAsync("GetAllRevisionSequenceSchemes", new object[0], this.GetAllRevisionSequenceSchemesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts the framework's completion args into the scheme-specific event args and raises
        /// the event only when someone is subscribed.
        /// </summary>
        private void OnGetAllRevisionSequenceSchemesOperationCompleted(object arg) {
            if ((this.GetAllRevisionSequenceSchemesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllRevisionSequenceSchemesCompleted(this, new GetAllRevisionSequenceSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddRevisionSequenceScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevSeqSchm AddRevisionSequenceScheme(string name, string[] labelArray) {
            // The name and label array are sent as two wrapped elements in this order. The labels
            // are passed through unchanged, so their order and content are decided entirely by the
            // caller and the service.
            object[] results = this.Invoke("AddRevisionSequenceScheme", new object[] {
                        name,
                        labelArray});
            // Returns the scheme object from slot 0 of the reply.
            return ((RevSeqSchm)(results[0]));
        }
        
        /// <remarks/>
        public void AddRevisionSequenceSchemeAsync(string name, string[] labelArray) {
            // Starts the call without a user state, so all completions of this operation look
            // alike to a handler.
            this.AddRevisionSequenceSchemeAsync(name, labelArray, null);
        }
        
        /// <remarks/>
        public void AddRevisionSequenceSchemeAsync(string name, string[] labelArray, object userState) {
            // Creates the cached delegate on first use, so the first asynchronous call pays the
            // allocation and later calls don't.
            if ((this.AddRevisionSequenceSchemeOperationCompleted == null)) {
                this.AddRevisionSequenceSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddRevisionSequenceSchemeOperationCompleted);
            }
            // The arguments go in the same order as in the synchronous AddRevisionSequenceScheme,
            // so both paths produce the same request body.
            this.InvokeAsync("AddRevisionSequenceScheme", new object[] {
                        name,
                        labelArray}, this.AddRevisionSequenceSchemeOperationCompleted, userState);
        }
        
        /// <summary>
        /// Routes the finished AddRevisionSequenceScheme call to its event. A cancellation shows up
        /// as Cancelled set to true, not as an exception.
        /// </summary>
        private void OnAddRevisionSequenceSchemeOperationCompleted(object arg) {
            if ((this.AddRevisionSequenceSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddRevisionSequenceSchemeCompleted(this, new AddRevisionSequenceSchemeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/EditItemLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] EditItemLifeCycleStates(long[] itemRevisionIds) {
            // The whole id array travels as a single argument, so one round trip covers every
            // listed item revision, whatever the array's length.
            object[] results = this.Invoke("EditItemLifeCycleStates", new object[] {
                        itemRevisionIds});
            // The reply array is returned as is. Whether its entries line up one-to-one with the
            // input ids is decided by the service, not by this cast.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void EditItemLifeCycleStatesAsync(long[] itemRevisionIds) {
            // Short overload that passes a null user state.
            this.EditItemLifeCycleStatesAsync(itemRevisionIds, null);
        }
        
        /// <remarks/>
        public void EditItemLifeCycleStatesAsync(long[] itemRevisionIds, object userState) {
            // Caches the completion delegate the first time this operation is started
            // asynchronously.
            if ((this.EditItemLifeCycleStatesOperationCompleted == null)) {
                this.EditItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEditItemLifeCycleStatesOperationCompleted);
            }
            // Wraps the id array in a one-element argument array. Passing the long[] directly as
            // the whole array would not type-check, because object[] cannot be built from long[].
            this.InvokeAsync("EditItemLifeCycleStates", new object[] {
                        itemRevisionIds}, this.EditItemLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Publishes the result of EditItemLifeCycleStates to subscribers, with errors carried
        /// inside the event args rather than thrown.
        /// </summary>
        private void OnEditItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.EditItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EditItemLifeCycleStatesCompleted(this, new EditItemLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateLifeCycleStates(
                    long[] itemIds, 
                    long lifeCycleState, 
                    bool applyToChildren, 
                    [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] primaryRestrictions, 
                    [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] warnings, 
                    [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] optionalRestrictions, 
                    out Item[] optionalItems) {
            // Only the three input parameters are sent. The four out parameters are not part of
            // the request and are filled from the reply afterwards.
            object[] results = this.Invoke("UpdateLifeCycleStates", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren});
            // Out values start at slot 1, because slot 0 is reserved for the return value. For
            // example, warnings comes from slot 2 and optionalItems from slot 4, following the
            // order of the out parameters in the signature.
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            // All four out parameters must be assigned before the method returns, as C# requires.
            // A null slot simply assigns null.
            optionalItems = ((Item[])(results[4]));
            // The return value is read last, but it still comes from slot 0.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAsync(long[] itemIds, long lifeCycleState, bool applyToChildren) {
            // Convenience overload with a null user state. The asynchronous form has no out
            // parameters, so the restriction lists reach the caller only through the completion
            // event's args.
            this.UpdateLifeCycleStatesAsync(itemIds, lifeCycleState, applyToChildren, null);
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, object userState) {
            // First-use initialisation of the cached completion delegate for
            // UpdateLifeCycleStates.
            if ((this.UpdateLifeCycleStatesOperationCompleted == null)) {
                this.UpdateLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleStatesOperationCompleted);
            }
            // Sends the same three inputs as the synchronous call. The extra reply values come
            // back in the completion Results array instead of out parameters.
            this.InvokeAsync("UpdateLifeCycleStates", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren}, this.UpdateLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Hands the full Results array, return value and out values together, to the typed event
        /// args.
        /// </summary>
        private void OnUpdateLifeCycleStatesOperationCompleted(object arg) {
            if ((this.UpdateLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateLifeCycleStatesCompleted(this, new UpdateLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateLifeCycleStatesAndEffectivity", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateLifeCycleStatesAndEffectivity(
                    long[] itemIds, 
                    long lifeCycleState, 
                    bool applyToChildren, 
                    System.DateTime effectiveStart, 
                    System.DateTime effectiveEnd, 
                    [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] primaryRestrictions, 
                    [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] warnings, 
                    [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] optionalRestrictions, 
                    out Item[] optionalItems) {
            // Extends the lifecycle update with two DateTime values, sent after the three shared
            // inputs. Their order here must match the order of the method parameters.
            object[] results = this.Invoke("UpdateLifeCycleStatesAndEffectivity", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren,
                        effectiveStart,
                        effectiveEnd});
            // The out parameters are unpacked exactly as in UpdateLifeCycleStates: slots 1 to 3
            // hold the restriction lists and slot 4 holds the optional items.
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            optionalItems = ((Item[])(results[4]));
            // Returns the primary Item array from slot 0 after the out values are set.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAndEffectivityAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd) {
            // Forwards all five inputs plus a null user state.
            this.UpdateLifeCycleStatesAndEffectivityAsync(itemIds, lifeCycleState, applyToChildren, effectiveStart, effectiveEnd, null);
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAndEffectivityAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd, object userState) {
            // Caches the delegate on the first asynchronous call for this operation.
            if ((this.UpdateLifeCycleStatesAndEffectivityOperationCompleted == null)) {
                this.UpdateLifeCycleStatesAndEffectivityOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleStatesAndEffectivityOperationCompleted);
            }
            // The five inputs are passed in the same order as the synchronous call, so the request
            // is identical either way.
            this.InvokeAsync("UpdateLifeCycleStatesAndEffectivity", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren,
                        effectiveStart,
                        effectiveEnd}, this.UpdateLifeCycleStatesAndEffectivityOperationCompleted, userState);
        }
        
        /// <summary>
        /// Publishes completion of the combined lifecycle and effectivity update, including the out
        /// values held in Results.
        /// </summary>
        private void OnUpdateLifeCycleStatesAndEffectivityOperationCompleted(object arg) {
            if ((this.UpdateLifeCycleStatesAndEffectivityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateLifeCycleStatesAndEffectivityCompleted(this, new UpdateLifeCycleStatesAndEffectivityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAndCommitItemEffectivities", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateAndCommitItemEffectivities(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges) {
            // Three parallel arrays are sent as given. Pairing each revision id with its start and
            // end dates by index is left to the service, and nothing here checks that the lengths
            // match.
            object[] results = this.Invoke("UpdateAndCommitItemEffectivities", new object[] {
                        itemRevisionIds,
                        effectiveStarts,
                        effectiveEnds,
                        commitChanges});
            // Returns the Item array from slot 0.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivitiesAsync(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges) {
            // Short overload with no user state.
            this.UpdateAndCommitItemEffectivitiesAsync(itemRevisionIds, effectiveStarts, effectiveEnds, commitChanges, null);
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivitiesAsync(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges, object userState) {
            // Lazily creates the completion delegate for the plural effectivity update.
            if ((this.UpdateAndCommitItemEffectivitiesOperationCompleted == null)) {
                this.UpdateAndCommitItemEffectivitiesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemEffectivitiesOperationCompleted);
            }
            // Sends the parallel arrays and the commit flag in the same order as the synchronous
            // form.
            this.InvokeAsync("UpdateAndCommitItemEffectivities", new object[] {
                        itemRevisionIds,
                        effectiveStarts,
                        effectiveEnds,
                        commitChanges}, this.UpdateAndCommitItemEffectivitiesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Turns the framework completion into UpdateAndCommitItemEffectivitiesCompleted for any
        /// subscribers.
        /// </summary>
        private void OnUpdateAndCommitItemEffectivitiesOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemEffectivitiesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemEffectivitiesCompleted(this, new UpdateAndCommitItemEffectivitiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAndCommitItemEffectivity", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item UpdateAndCommitItemEffectivity(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges) {
            // The single-item form of the effectivity update. The id is boxed as a long and the
            // dates as DateTime in the argument array.
            object[] results = this.Invoke("UpdateAndCommitItemEffectivity", new object[] {
                        itemRevisionId,
                        effectiveStart,
                        effectiveEnd,
                        commitChanges});
            // Returns one Item, not an array, from slot 0.
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivityAsync(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges) {
            // Forwards with a null user state.
            this.UpdateAndCommitItemEffectivityAsync(itemRevisionId, effectiveStart, effectiveEnd, commitChanges, null);
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivityAsync(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges, object userState) {
            // Caches the completion delegate for the single-item effectivity update on first use.
            if ((this.UpdateAndCommitItemEffectivityOperationCompleted == null)) {
                this.UpdateAndCommitItemEffectivityOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemEffectivityOperationCompleted);
            }
            // Uses the same argument order as the synchronous UpdateAndCommitItemEffectivity.
            this.InvokeAsync("UpdateAndCommitItemEffectivity", new object[] {
                        itemRevisionId,
                        effectiveStart,
                        effectiveEnd,
                        commitChanges}, this.UpdateAndCommitItemEffectivityOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises UpdateAndCommitItemEffectivityCompleted only if something subscribed. Otherwise
        /// the outcome is discarded.
        /// </summary>
        private void OnUpdateAndCommitItemEffectivityOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemEffectivityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemEffectivityCompleted(this, new UpdateAndCommitItemEffectivityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetRestorableItemsByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetRestorableItemsByItemMasterId(long itemMasterId) {
            // A single id argument produces an Item array reply.
            object[] results = this.Invoke("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId});
            // The array is returned without filtering or copying, so a null reply slot reaches the
            // caller as null.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId) {
            // Convenience overload passing a null user state.
            this.GetRestorableItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            // First-use creation of the cached completion delegate.
            if ((this.GetRestorableItemsByItemMasterIdOperationCompleted == null)) {
                this.GetRestorableItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetRestorableItemsByItemMasterIdOperationCompleted);
            }
            // Sends the master id asynchronously. The Item array is delivered via
            // GetRestorableItemsByItemMasterIdCompleted.
            this.InvokeAsync("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetRestorableItemsByItemMasterIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards completion of the restorable-items query to its typed event.
        /// </summary>
        private void OnGetRestorableItemsByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetRestorableItemsByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetRestorableItemsByItemMasterIdCompleted(this, new GetRestorableItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/RestoreItem", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item RestoreItem(
                    long newItemId, 
                    long restoreToItemId, 
                    long primaryFileLink, 
                    long[] secondaryFileLinks, 
                    long[] standardComponentFileLinks, 
                    bool restoreFilesOnly) {
            // The six arguments are sent in signature order: the three ids, then the two link
            // arrays, then the flag. Swapping the two long arrays would still compile but would
            // send each list under the other's element name.
            object[] results = this.Invoke("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly});
            // Returns the single restored Item from slot 0.
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly) {
            // Short overload forwarding all six arguments with a null user state.
            this.RestoreItemAsync(newItemId, restoreToItemId, primaryFileLink, secondaryFileLinks, standardComponentFileLinks, restoreFilesOnly, null);
        }
        
        /// <remarks/>
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly, object userState) {
            // Lazily caches the RestoreItem completion delegate.
            if ((this.RestoreItemOperationCompleted == null)) {
                this.RestoreItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRestoreItemOperationCompleted);
            }
            // Sends the same six values in the same order as the synchronous RestoreItem.
            this.InvokeAsync("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly}, this.RestoreItemOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises RestoreItemCompleted with the result or the error captured by the framework.
        /// </summary>
        private void OnRestoreItemOperationCompleted(object arg) {
            if ((this.RestoreItemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RestoreItemCompleted(this, new RestoreItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemsByFileId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetItemsByFileId(long fileId) {
            // The file id is the only argument. The reply is the set of items returned for it.
            object[] results = this.Invoke("GetItemsByFileId", new object[] {
                        fileId});
            // Returns the Item array from slot 0, null included if the reply carries none.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetItemsByFileIdAsync(long fileId) {
            // Passes a null user state to the full overload.
            this.GetItemsByFileIdAsync(fileId, null);
        }
        
        /// <remarks/>
        public void GetItemsByFileIdAsync(long fileId, object userState) {
            // Caches the completion delegate on the first asynchronous call.
            if ((this.GetItemsByFileIdOperationCompleted == null)) {
                this.GetItemsByFileIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByFileIdOperationCompleted);
            }
            // Starts the lookup. The result arrives through GetItemsByFileIdCompleted.
            this.InvokeAsync("GetItemsByFileId", new object[] {
                        fileId}, this.GetItemsByFileIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards the finished file lookup to its typed event args.
        /// </summary>
        private void OnGetItemsByFileIdOperationCompleted(object arg) {
            if ((this.GetItemsByFileIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsByFileIdCompleted(this, new GetItemsByFileIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAutoFileLocking", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public bool GetAutoFileLocking() {
            // A parameterless read of a server setting, sent with an empty argument array.
            object[] results = this.Invoke("GetAutoFileLocking", new object[0]);
            // Unboxing to bool differs from the reference-type casts above: if slot 0 were null,
            // this cast would throw NullReferenceException instead of returning a default value.
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public void GetAutoFileLockingAsync() {
            // Forwards with a null user state.
            this.GetAutoFileLockingAsync(null);
        }
        
        /// <remarks/>
        public void GetAutoFileLockingAsync(object userState) {
            // Lazily creates the delegate for GetAutoFileLocking completions.
            if ((this.GetAutoFileLockingOperationCompleted == null)) {
                this.GetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAutoFileLockingOperationCompleted);
            }
            // Starts the read. The bool is delivered inside GetAutoFileLockingCompletedEventArgs.
            this.InvokeAsync("GetAutoFileLocking", new object[0], this.GetAutoFileLockingOperationCompleted, userState);
        }
        
        /// <summary>
        /// Publishes the setting value to subscribers.
        /// </summary>
        private void OnGetAutoFileLockingOperationCompleted(object arg) {
            if ((this.GetAutoFileLockingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAutoFileLockingCompleted(this, new GetAutoFileLockingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/SetAutoFileLocking", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void SetAutoFileLocking(bool enabled) {
            // The result of Invoke is ignored because the operation returns nothing. A failure
            // still surfaces as an exception thrown from Invoke.
            this.Invoke("SetAutoFileLocking", new object[] {
                        enabled});
        }
        
        /// <remarks/>
        public void SetAutoFileLockingAsync(bool enabled) {
            // Short overload with a null user state.
            this.SetAutoFileLockingAsync(enabled, null);
        }
        
        /// <remarks/>
        public void SetAutoFileLockingAsync(bool enabled, object userState) {
            // Caches the completion delegate the first time the setting is changed asynchronously.
            if ((this.SetAutoFileLockingOperationCompleted == null)) {
                this.SetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetAutoFileLockingOperationCompleted);
            }
            // The flag travels as the only element of the argument array.
            this.InvokeAsync("SetAutoFileLocking", new object[] {
                        enabled}, this.SetAutoFileLockingOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion for a void operation, so there is no result for a handler to read.
        /// </summary>
        private void OnSetAutoFileLockingOperationCompleted(object arg) {
            if ((this.SetAutoFileLockingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Uses the plain AsyncCompletedEventArgs instead of a typed subclass, since there
                // is no return value; only Error, Cancelled and UserState are forwarded.
                this.SetAutoFileLockingCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/RollbackItemLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RollbackLfCycInfo RollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Sends the master id array and the flag. The reply is a single RollbackLfCycInfo
            // object, not an array of items.
            object[] results = this.Invoke("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
            // Returns the rollback info object from slot 0.
            return ((RollbackLfCycInfo)(results[0]));
        }
        
        /// <remarks/>
        public void RollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Forwards both arguments with a null user state to the overload that also takes a
            // userState.
            this.RollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
    }
}

#pragma warning restore 1591
