/*
 * Client-side SOAP calls for revision formats and sequence schemes, lifecycle state changes,
 * effectivity dates, item restore, lookups by file, automatic file locking and lifecycle rollback.
 * Each operation comes as a blocking call plus an event-based asynchronous pair. A blocking call
 * packs its arguments into an object array in parameter order, passes it with the operation name
 * to Invoke, and unpacks the returned array, where slot 0 holds the return value and later slots
 * hold out parameters. An asynchronous call creates one SendOrPostCallback per operation on first
 * use and passes it with a userState to InvokeAsync; that callback later turns the raw
 * InvokeCompletedEventArgs into the operation's typed completion event. Every blocking call here
 * sends the SecurityHeaderValue member as a SOAP header, so whatever that member holds when a call
 * starts travels with the request.
 */
namespace ProductstreamItemEditor.ItemSvc {
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    using Microsoft.Web.Services3;

    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {
        
        /// <summary>
        /// Runs when an asynchronous GetAllRevisionFormats call finishes, with arg being the
        /// completion data from the protocol base. If nobody has subscribed to
        /// GetAllRevisionFormatsCompleted, the result is dropped without any notice. Otherwise the
        /// results, error, cancel flag and user state are copied into typed event args, so handlers
        /// can read the formats without casting the raw result array themselves.
        /// </summary>
        private void OnGetAllRevisionFormatsOperationCompleted(object arg) {
            if ((this.GetAllRevisionFormatsCompleted != null)) {
                // The protocol base hands its completion callback an InvokeCompletedEventArgs, so
                // this cast matches what InvokeAsync delivers to the delegate registered for this
                // operation.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllRevisionFormatsCompleted(this, new GetAllRevisionFormatsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddRevisionFormat", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevFormat AddRevisionFormat(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride) {
            // Invoke looks up the method named by this string on the proxy class to read its SOAP
            // attributes, so the string must match the method name. The array entries must follow
            // the signature order: name, sequenceSchemeId, separator array,
            // initialRevisionOverride. Swapping two entries would write values under the wrong
            // request elements or fail when they are serialized.
            object[] results = this.Invoke("AddRevisionFormat", new object[] {
                        name,
                        sequenceSchemeId,
                        sequenceSchemeSeparatorArray,
                        initialRevisionOverride});
            // A wrapped response with one return value comes back as a one-element array. If the
            // result element is absent, slot 0 is null, and casting null to this class type yields
            // a null RevFormat rather than throwing.
            return ((RevFormat)(results[0]));
        }
        
        /// <remarks/>
        public void AddRevisionFormatAsync(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride) {
            // Passing null as userState gives completion handlers no token to match the event to
            // this call. That is enough only while one AddRevisionFormat call is outstanding at a
            // time.
            this.AddRevisionFormatAsync(name, sequenceSchemeId, sequenceSchemeSeparatorArray, initialRevisionOverride, null);
        }
        
        /// <remarks/>
        public void AddRevisionFormatAsync(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride, object userState) {
            // The callback delegate is built on the first asynchronous call and stored in the
            // field, so later calls reuse that one delegate instead of allocating a new one each
            // time.
            if ((this.AddRevisionFormatOperationCompleted == null)) {
                this.AddRevisionFormatOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddRevisionFormatOperationCompleted);
            }
            // InvokeAsync returns at once. The outcome, including server faults and transport
            // errors, arrives later through OnAddRevisionFormatOperationCompleted in the Error
            // property rather than as an exception thrown here.
            this.InvokeAsync("AddRevisionFormat", new object[] {
                        name,
                        sequenceSchemeId,
                        sequenceSchemeSeparatorArray,
                        initialRevisionOverride}, this.AddRevisionFormatOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion side of AddRevisionFormatAsync. When handlers are attached, it wraps the raw
        /// results so AddRevisionFormatCompleted receives the created revision format in typed
        /// form, along with the error, the cancel flag and the caller's userState.
        /// </summary>
        private void OnAddRevisionFormatOperationCompleted(object arg) {
            if ((this.AddRevisionFormatCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddRevisionFormatCompleted(this, new AddRevisionFormatCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllRevisionSequenceSchemes" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevSeqSchm[] GetAllRevisionSequenceSchemes() {
            // The empty array stands for an operation with no input parameters, so the request
            // wrapper element is sent without children.
            object[] results = this.Invoke("GetAllRevisionSequenceSchemes", new object[0]);
            // The result is an array of sequence schemes. If the response omits the list, slot 0
            // is null, and the cast passes that null on to the caller.
            return ((RevSeqSchm[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllRevisionSequenceSchemesAsync() {
            // Delegates to the userState overload with null, so completions of overlapping calls
            // cannot be told apart.
            this.GetAllRevisionSequenceSchemesAsync(null);
        }
        
        /// <remarks/>
        public void GetAllRevisionSequenceSchemesAsync(object userState) {
            // Each operation keeps its own callback field. Because of this, a completion is routed
            // only to the event belonging to the operation that was started.
            if ((this.GetAllRevisionSequenceSchemesOperationCompleted == null)) {
                this.GetAllRevisionSequenceSchemesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllRevisionSequenceSchemesOperationCompleted);
            }
            // All outstanding GetAllRevisionSequenceSchemes calls share this single callback, and
            // only the userState passed here tells their completion events apart.
            this.InvokeAsync("GetAllRevisionSequenceSchemes", new object[0], this.GetAllRevisionSequenceSchemesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetAllRevisionSequenceSchemesCompleted with the raw results wrapped in typed
        /// args. With no subscribers, the outcome, including any error, is silently discarded.
        /// </summary>
        private void OnGetAllRevisionSequenceSchemesOperationCompleted(object arg) {
            if ((this.GetAllRevisionSequenceSchemesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllRevisionSequenceSchemesCompleted(this, new GetAllRevisionSequenceSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddRevisionSequenceScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public RevSeqSchm AddRevisionSequenceScheme(string name, string[] labelArray) {
            // The name and the label array are written as two children of the wrapped request in
            // this order. labelArray is passed as one argument, so its entries are serialized as a
            // nested list rather than as separate parameters.
            object[] results = this.Invoke("AddRevisionSequenceScheme", new object[] {
                        name,
                        labelArray});
            // Slot 0 carries the scheme the server returns for this request. A null slot becomes a
            // null reference after the cast.
            return ((RevSeqSchm)(results[0]));
        }
        
        /// <remarks/>
        public void AddRevisionSequenceSchemeAsync(string name, string[] labelArray) {
            // Convenience overload that forwards with a null userState.
            this.AddRevisionSequenceSchemeAsync(name, labelArray, null);
        }
        
        /// <remarks/>
        public void AddRevisionSequenceSchemeAsync(string name, string[] labelArray, object userState) {
            // Creates the AddRevisionSequenceScheme callback once and keeps it in the field for
            // every later asynchronous call of this operation.
            if ((this.AddRevisionSequenceSchemeOperationCompleted == null)) {
                this.AddRevisionSequenceSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddRevisionSequenceSchemeOperationCompleted);
            }
            // The argument order here must match the blocking call, because both are serialized
            // against the same AddRevisionSequenceScheme method description.
            this.InvokeAsync("AddRevisionSequenceScheme", new object[] {
                        name,
                        labelArray}, this.AddRevisionSequenceSchemeOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards the finished AddRevisionSequenceScheme call to its typed event, but only when
        /// at least one handler is attached.
        /// </summary>
        private void OnAddRevisionSequenceSchemeOperationCompleted(object arg) {
            if ((this.AddRevisionSequenceSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddRevisionSequenceSchemeCompleted(this, new AddRevisionSequenceSchemeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/EditItemLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] EditItemLifeCycleStates(long[] itemRevisionIds) {
            // The single-element object array holds the whole id array as one argument, not its
            // individual entries. So every listed item revision goes out in one request and one
            // round trip.
            object[] results = this.Invoke("EditItemLifeCycleStates", new object[] {
                        itemRevisionIds});
            // The returned items come back as one array in slot 0; an absent list yields null
            // after the cast.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void EditItemLifeCycleStatesAsync(long[] itemRevisionIds) {
            // Forwards with a null userState.
            this.EditItemLifeCycleStatesAsync(itemRevisionIds, null);
        }
        
        /// <remarks/>
        public void EditItemLifeCycleStatesAsync(long[] itemRevisionIds, object userState) {
            // The callback field is filled only when still null, so the delegate is created once
            // per proxy instance for this operation.
            if ((this.EditItemLifeCycleStatesOperationCompleted == null)) {
                this.EditItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEditItemLifeCycleStatesOperationCompleted);
            }
            // The id array is wrapped in a one-element object array, exactly as in the blocking
            // call. Passing itemRevisionIds directly would spread its entries as separate
            // arguments.
            this.InvokeAsync("EditItemLifeCycleStates", new object[] {
                        itemRevisionIds}, this.EditItemLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the raw completion in EditItemLifeCycleStatesCompletedEventArgs and raises the
        /// event when handlers exist.
        /// </summary>
        private void OnEditItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.EditItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EditItemLifeCycleStatesCompleted(this, new EditItemLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateLifeCycleStates(long[] itemIds, long lifeCycleState, bool applyToChildren, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] primaryRestrictions, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] warnings, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] optionalRestrictions, out Item[] optionalItems) {
            // Only the three input parameters are packed. The out parameters are not part of the
            // request; they are read back from the response array after Invoke returns.
            object[] results = this.Invoke("UpdateLifeCycleStates", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren});
            // The response array lists the return value first, then the out parameters in
            // declaration order. So for this call it has five slots: 0 holds the updated items, 1
            // the primary restrictions, 2 the warnings, 3 the optional restrictions and 4 the
            // optional items. Each restriction list is read from repeated Restrics elements.
            // Reordering the out parameters without changing these indexes would put lists into
            // the wrong variables.
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            optionalItems = ((Item[])(results[4]));
            // Every out parameter is assigned before the method returns, as C# requires, and the
            // main result is taken last from slot 0.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAsync(long[] itemIds, long lifeCycleState, bool applyToChildren) {
            // Forwards with a null userState; the out values of the blocking call are reachable
            // only through the completion args' results.
            this.UpdateLifeCycleStatesAsync(itemIds, lifeCycleState, applyToChildren, null);
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, object userState) {
            // Lazily creates the completion callback for UpdateLifeCycleStates on the first
            // asynchronous call.
            if ((this.UpdateLifeCycleStatesOperationCompleted == null)) {
                this.UpdateLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleStatesOperationCompleted);
            }
            // Sends the same three inputs as the blocking call. The four out values and the items
            // all come back together inside the raw results array passed to the completion
            // callback.
            this.InvokeAsync("UpdateLifeCycleStates", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren}, this.UpdateLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the raw five-slot results array in UpdateLifeCycleStatesCompletedEventArgs.
        /// Handlers can then reach the restriction lists and items without indexing the array
        /// themselves.
        /// </summary>
        private void OnUpdateLifeCycleStatesOperationCompleted(object arg) {
            if ((this.UpdateLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateLifeCycleStatesCompleted(this, new UpdateLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateLifeCycleStatesAndEffecti" +
            "vity", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] UpdateLifeCycleStatesAndEffectivity(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] primaryRestrictions, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] warnings, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] optionalRestrictions, out Item[] optionalItems) {
            // Same request as UpdateLifeCycleStates, with the two effectivity dates added as the
            // fourth and fifth arguments. The serializer writes each DateTime according to its
            // Kind, so local, UTC and unspecified values can differ on the wire.
            object[] results = this.Invoke("UpdateLifeCycleStatesAndEffectivity", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren,
                        effectiveStart,
                        effectiveEnd});
            // The same five-slot layout as UpdateLifeCycleStates: restriction lists in slots 1 to
            // 3, optional items in slot 4, and the changed items in slot 0.
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            optionalItems = ((Item[])(results[4]));
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAndEffectivityAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd) {
            // Forwards with a null userState.
            this.UpdateLifeCycleStatesAndEffectivityAsync(itemIds, lifeCycleState, applyToChildren, effectiveStart, effectiveEnd, null);
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAndEffectivityAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd, object userState) {
            // Creates and stores the callback for this operation on first use.
            if ((this.UpdateLifeCycleStatesAndEffectivityOperationCompleted == null)) {
                this.UpdateLifeCycleStatesAndEffectivityOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleStatesAndEffectivityOperationCompleted);
            }
            // The five inputs keep the blocking call's order, since both paths are matched to the
            // same method description.
            this.InvokeAsync("UpdateLifeCycleStatesAndEffectivity", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren,
                        effectiveStart,
                        effectiveEnd}, this.UpdateLifeCycleStatesAndEffectivityOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises UpdateLifeCycleStatesAndEffectivityCompleted with typed args built from the raw
        /// results, error, cancel flag and user state.
        /// </summary>
        private void OnUpdateLifeCycleStatesAndEffectivityOperationCompleted(object arg) {
            if ((this.UpdateLifeCycleStatesAndEffectivityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateLifeCycleStatesAndEffectivityCompleted(this, new UpdateLifeCycleStatesAndEffectivityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemEffectivities" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateAndCommitItemEffectivities(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges) {
            // The three arrays are sent exactly as given, and their lengths are not compared here.
            // Whatever relation the service expects between entries at the same position is not
            // checked before the request leaves. commitChanges travels as a plain boolean after
            // them.
            object[] results = this.Invoke("UpdateAndCommitItemEffectivities", new object[] {
                        itemRevisionIds,
                        effectiveStarts,
                        effectiveEnds,
                        commitChanges});
            // The items returned by the service arrive in slot 0 as one array.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivitiesAsync(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges) {
            // Forwards with a null userState.
            this.UpdateAndCommitItemEffectivitiesAsync(itemRevisionIds, effectiveStarts, effectiveEnds, commitChanges, null);
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivitiesAsync(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges, object userState) {
            // Builds the completion delegate only once and keeps it in the field for reuse.
            if ((this.UpdateAndCommitItemEffectivitiesOperationCompleted == null)) {
                this.UpdateAndCommitItemEffectivitiesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemEffectivitiesOperationCompleted);
            }
            // Sends the three arrays and the flag in the same order as the blocking call.
            this.InvokeAsync("UpdateAndCommitItemEffectivities", new object[] {
                        itemRevisionIds,
                        effectiveStarts,
                        effectiveEnds,
                        commitChanges}, this.UpdateAndCommitItemEffectivitiesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts the raw completion into UpdateAndCommitItemEffectivitiesCompletedEventArgs when
        /// any handler is attached.
        /// </summary>
        private void OnUpdateAndCommitItemEffectivitiesOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemEffectivitiesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemEffectivitiesCompleted(this, new UpdateAndCommitItemEffectivitiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemEffectivity" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item UpdateAndCommitItemEffectivity(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges) {
            // Single-revision form of the effectivity update: one id, one start, one end and the
            // commit flag instead of three arrays.
            object[] results = this.Invoke("UpdateAndCommitItemEffectivity", new object[] {
                        itemRevisionId,
                        effectiveStart,
                        effectiveEnd,
                        commitChanges});
            // A single Item is returned rather than an array, taken from slot 0.
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivityAsync(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges) {
            // Forwards with a null userState.
            this.UpdateAndCommitItemEffectivityAsync(itemRevisionId, effectiveStart, effectiveEnd, commitChanges, null);
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivityAsync(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges, object userState) {
            // Lazily creates the callback used by every asynchronous call of this operation.
            if ((this.UpdateAndCommitItemEffectivityOperationCompleted == null)) {
                this.UpdateAndCommitItemEffectivityOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemEffectivityOperationCompleted);
            }
            // Argument order mirrors the blocking call so serialization matches the same method
            // description.
            this.InvokeAsync("UpdateAndCommitItemEffectivity", new object[] {
                        itemRevisionId,
                        effectiveStart,
                        effectiveEnd,
                        commitChanges}, this.UpdateAndCommitItemEffectivityOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises UpdateAndCommitItemEffectivityCompleted with the typed wrapper around the raw
        /// result.
        /// </summary>
        private void OnUpdateAndCommitItemEffectivityOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemEffectivityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemEffectivityCompleted(this, new UpdateAndCommitItemEffectivityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetRestorableItemsByItemMasterId" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] GetRestorableItemsByItemMasterId(long itemMasterId) {
            // Sends one master id. The reply is the list of items for that master that the service
            // reports as restorable.
            object[] results = this.Invoke("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId});
            // An absent list in the response yields null after this cast, so callers may see null
            // instead of an empty array.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId) {
            // Forwards with a null userState.
            this.GetRestorableItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            // Creates the completion delegate only when the field is still empty.
            if ((this.GetRestorableItemsByItemMasterIdOperationCompleted == null)) {
                this.GetRestorableItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetRestorableItemsByItemMasterIdOperationCompleted);
            }
            // Packs the single master id exactly as the blocking call does.
            this.InvokeAsync("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetRestorableItemsByItemMasterIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetRestorableItemsByItemMasterIdCompleted with typed args when handlers are
        /// present.
        /// </summary>
        private void OnGetRestorableItemsByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetRestorableItemsByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetRestorableItemsByItemMasterIdCompleted(this, new GetRestorableItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/RestoreItem", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item RestoreItem(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly) {
            // Six arguments in signature order: two item ids, one file link id, two arrays of link
            // ids and a flag. The arrays are each a single argument, so an empty array still sends
            // its element, while the scalar ids are always written.
            object[] results = this.Invoke("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly});
            // The restored Item comes back alone in slot 0.
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly) {
            // Forwards with a null userState.
            this.RestoreItemAsync(newItemId, restoreToItemId, primaryFileLink, secondaryFileLinks, standardComponentFileLinks, restoreFilesOnly, null);
        }
        
        /// <remarks/>
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly, object userState) {
            // Creates the RestoreItem callback once per proxy instance.
            if ((this.RestoreItemOperationCompleted == null)) {
                this.RestoreItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRestoreItemOperationCompleted);
            }
            // Argument order must stay identical to the blocking RestoreItem call.
            this.InvokeAsync("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly}, this.RestoreItemOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises RestoreItemCompleted with the restored item wrapped in typed args, along with
        /// error, cancel flag and user state.
        /// </summary>
        private void OnRestoreItemOperationCompleted(object arg) {
            if ((this.RestoreItemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RestoreItemCompleted(this, new RestoreItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemsByFileId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] GetItemsByFileId(long fileId) {
            // Sends one file id and receives the items linked to that file.
            object[] results = this.Invoke("GetItemsByFileId", new object[] {
                        fileId});
            // An absent item list in the response becomes null after the cast.
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetItemsByFileIdAsync(long fileId) {
            // Forwards with a null userState.
            this.GetItemsByFileIdAsync(fileId, null);
        }
        
        /// <remarks/>
        public void GetItemsByFileIdAsync(long fileId, object userState) {
            // Creates and stores the completion delegate on the first asynchronous call.
            if ((this.GetItemsByFileIdOperationCompleted == null)) {
                this.GetItemsByFileIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByFileIdOperationCompleted);
            }
            // Packs the file id as the single argument.
            this.InvokeAsync("GetItemsByFileId", new object[] {
                        fileId}, this.GetItemsByFileIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetItemsByFileIdCompleted with typed args when handlers exist.
        /// </summary>
        private void OnGetItemsByFileIdOperationCompleted(object arg) {
            if ((this.GetItemsByFileIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsByFileIdCompleted(this, new GetItemsByFileIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAutoFileLocking", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool GetAutoFileLocking() {
            // No inputs, so an empty argument array is sent.
            object[] results = this.Invoke("GetAutoFileLocking", new object[0]);
            // Unboxing to bool requires slot 0 to hold a boxed boolean. A null slot would throw
            // here instead of returning false.
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public void GetAutoFileLockingAsync() {
            // Forwards with a null userState.
            this.GetAutoFileLockingAsync(null);
        }
        
        /// <remarks/>
        public void GetAutoFileLockingAsync(object userState) {
            // Lazily creates the completion callback for GetAutoFileLocking.
            if ((this.GetAutoFileLockingOperationCompleted == null)) {
                this.GetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAutoFileLockingOperationCompleted);
            }
            // Starts the call with no arguments; the boolean later arrives inside the raw results.
            this.InvokeAsync("GetAutoFileLocking", new object[0], this.GetAutoFileLockingOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetAutoFileLockingCompleted with typed args carrying the boolean result.
        /// </summary>
        private void OnGetAutoFileLockingOperationCompleted(object arg) {
            if ((this.GetAutoFileLockingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAutoFileLockingCompleted(this, new GetAutoFileLockingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/SetAutoFileLocking", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SetAutoFileLocking(bool enabled) {
            // The operation returns nothing, so the results array from Invoke is ignored and there
            // are no slots to unpack. Failures still surface as exceptions from Invoke.
            this.Invoke("SetAutoFileLocking", new object[] {
                        enabled});
        }
        
        /// <remarks/>
        public void SetAutoFileLockingAsync(bool enabled) {
            // Forwards with a null userState.
            this.SetAutoFileLockingAsync(enabled, null);
        }
        
        /// <remarks/>
        public void SetAutoFileLockingAsync(bool enabled, object userState) {
            // Creates the SetAutoFileLocking callback once and reuses it.
            if ((this.SetAutoFileLockingOperationCompleted == null)) {
                this.SetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetAutoFileLockingOperationCompleted);
            }
            // Sends the single flag in the same form as the blocking call.
            this.InvokeAsync("SetAutoFileLocking", new object[] {
                        enabled}, this.SetAutoFileLockingOperationCompleted, userState);
        }
        
        /// <summary>
        /// With no return value, the plain AsyncCompletedEventArgs is enough: handlers learn only
        /// whether the call failed or was cancelled, and which userState it carried.
        /// </summary>
        private void OnSetAutoFileLockingOperationCompleted(object arg) {
            if ((this.SetAutoFileLockingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SetAutoFileLockingCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/RollbackItemLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RollbackLfCycInfo RollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            // The master id array is a single argument, followed by the flag that widens the
            // rollback to items sharing a file.
            object[] results = this.Invoke("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
            // The rollback outcome comes back as one object in slot 0; a missing element yields
            // null after the cast.
            return ((RollbackLfCycInfo)(results[0]));
        }
        
        /// <remarks/>
        public void RollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Forwards to the userState overload with null, so overlapping rollback calls cannot
            // be told apart in their completion events.
            this.RollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
    }
}
