/*
 * Client-side SOAP calls for an item service: rolling back item lifecycle states and committing or
 * undoing that rollback, reading and updating watermark definitions and the watermarking switch,
 * reading BOM file associations as of a date, and managing property constraints and their
 * failures. Each blocking method passes the operation name and an argument array to the base class
 * Invoke and casts the first returned element to its declared type. The Async overloads call
 * InvokeAsync instead and report back through a Completed event. For each operation, a lazily
 * created SendOrPostCallback field links InvokeAsync to a private handler that repackages the base
 * class's InvokeCompletedEventArgs. The base class looks up the SOAP action, namespaces and
 * headers from the attributes on the blocking method whose name matches the string it is given, so
 * names and argument order must stay in step with those signatures.
 */
namespace ProductstreamItemEditor.ItemSvc {
    using System;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {
        
        /// <summary>
        /// Starts a rollback without blocking and returns at once; the outcome arrives through
        /// RollbackItemLifeCycleStatesCompleted rather than as a return value. The string passed to
        /// InvokeAsync must name a method of this class that carries the SOAP attributes, because
        /// the base class reads the serialization details from that method.
        /// </summary>
        public void RollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile, object userState) {
            // The callback field is built on the first async call and reused afterwards, so later
            // calls do not allocate a new delegate; it routes completion to the private handler
            // below.
            if ((this.RollbackItemLifeCycleStatesOperationCompleted == null)) {
                this.RollbackItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRollbackItemLifeCycleStatesOperationCompleted);
            }
            // Array order must match the target method's parameter order because the elements are
            // serialized by position: itemMasterIds first, then includeItemsInSameFile. userState
            // comes back untouched in the event args and is also the key the base class uses for
            // CancelAsync, so overlapping calls should pass distinct objects.
            this.InvokeAsync("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, this.RollbackItemLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Runs when the base class posts completion through the synchronization context captured
        /// at the start of the call, which in a UI application is normally the thread that started
        /// it. If no handler is subscribed, the result and any error are dropped without notice.
        /// </summary>
        private void OnRollbackItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.RollbackItemLifeCycleStatesCompleted != null)) {
                // The base class passes InvokeCompletedEventArgs as the callback argument, so this
                // cast gives access to Results, Error, Cancelled and UserState.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results is forwarded whole and the typed args class decides how to read it;
                // Error is set when the server returned a fault or the transport failed.
                this.RollbackItemLifeCycleStatesCompleted(this, new RollbackItemLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// SecurityHeaderValue names the member of this proxy whose value is serialized into this
        /// request's SOAP header. Literal use with Wrapped style makes the parameters child
        /// elements of one element named after the operation, with no SOAP encoding.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/CommitRollbackItemLifeCycleSta" +
            "tes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void CommitRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Blocks until the response arrives and reads nothing back because the operation has
            // no result; a SOAP fault surfaces as an exception thrown from Invoke.
            this.Invoke("CommitRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
        }
        
        /// <summary>
        /// Passes a null userState, so a Completed handler cannot use the state to tell this call
        /// apart from other overlapping calls.
        /// </summary>
        public void CommitRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.CommitRollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <summary>
        /// Follows the same lazy-callback pattern as the rollback start; completion is reported
        /// through CommitRollbackItemLifeCycleStatesCompleted.
        /// </summary>
        public void CommitRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile, object userState) {
            if ((this.CommitRollbackItemLifeCycleStatesOperationCompleted == null)) {
                this.CommitRollbackItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCommitRollbackItemLifeCycleStatesOperationCompleted);
            }
            // includeItemsInSameFile comes after itemMasterIds, matching the parameter list of
            // CommitRollbackItemLifeCycleStates.
            this.InvokeAsync("CommitRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, this.CommitRollbackItemLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises the commit event only when a handler is attached; otherwise the completion is
        /// discarded.
        /// </summary>
        private void OnCommitRollbackItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.CommitRollbackItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The operation returns nothing, so plain AsyncCompletedEventArgs is used and
                // invokeArgs.Results is ignored; a handler must check Error and Cancelled to learn
                // whether the commit went through.
                this.CommitRollbackItemLifeCycleStatesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Uses the same header and binding settings as the commit; only the operation name and the
        /// SOAP action differ.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UndoRollbackItemLifeCycleStat" +
            "es", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UndoRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Takes the same id list and flag as the commit, in the same order, and blocks until
            // the server answers.
            this.Invoke("UndoRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
        }
        
        /// <summary>
        /// Passes a null userState to the full overload below.
        /// </summary>
        public void UndoRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.UndoRollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <summary>
        /// The callback field for undo is separate from the commit field, so the two operations
        /// raise their own events even when both are pending.
        /// </summary>
        public void UndoRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile, object userState) {
            if ((this.UndoRollbackItemLifeCycleStatesOperationCompleted == null)) {
                this.UndoRollbackItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUndoRollbackItemLifeCycleStatesOperationCompleted);
            }
            // The argument array mirrors UndoRollbackItemLifeCycleStates exactly; reordering it
            // would send the values under the wrong element names.
            this.InvokeAsync("UndoRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, this.UndoRollbackItemLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Fires UndoRollbackItemLifeCycleStatesCompleted only when someone subscribed.
        /// </summary>
        private void OnUndoRollbackItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.UndoRollbackItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // As with the commit, the handler receives only the error, cancellation flag and
                // state, with no result payload.
                this.UndoRollbackItemLifeCycleStatesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Reads the watermark for one item id and file id pair. Both values are sent as plain
        /// longs, so zero or negative ids go out as given and any rejection comes from the server.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetWatermarkByItemIdAndFileId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Wmark GetWatermarkByItemIdAndFileId(long itemId, long fileId) {
            // itemId is serialized before fileId; swapping them here would not fail locally
            // because both are long.
            object[] results = this.Invoke("GetWatermarkByItemIdAndFileId", new object[] {
                        itemId,
                        fileId});
            // The wrapped response yields a single element that holds the deserialized Wmark, and
            // the cast exposes it with its declared type.
            return ((Wmark)(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the full overload.
        /// </summary>
        public void GetWatermarkByItemIdAndFileIdAsync(long itemId, long fileId) {
            this.GetWatermarkByItemIdAndFileIdAsync(itemId, fileId, null);
        }
        
        /// <summary>
        /// Creates the completion callback once, then starts the call; the Wmark arrives later in
        /// GetWatermarkByItemIdAndFileIdCompletedEventArgs.
        /// </summary>
        public void GetWatermarkByItemIdAndFileIdAsync(long itemId, long fileId, object userState) {
            if ((this.GetWatermarkByItemIdAndFileIdOperationCompleted == null)) {
                this.GetWatermarkByItemIdAndFileIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetWatermarkByItemIdAndFileIdOperationCompleted);
            }
            this.InvokeAsync("GetWatermarkByItemIdAndFileId", new object[] {
                        itemId,
                        fileId}, this.GetWatermarkByItemIdAndFileIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Turns the raw completion into the typed watermark event when a handler is attached.
        /// </summary>
        private void OnGetWatermarkByItemIdAndFileIdOperationCompleted(object arg) {
            if ((this.GetWatermarkByItemIdAndFileIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results is forwarded so that the typed args can expose the Wmark after the call
                // finished.
                this.GetWatermarkByItemIdAndFileIdCompleted(this, new GetWatermarkByItemIdAndFileIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Lists the attributes in the opposite order from most neighbours, which does not change
        /// behaviour because attribute order carries no meaning here.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemBOMFileAssociationsBy" +
            "Date", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemBOMFileAssoc[] GetItemBOMFileAssociationsByDate(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments) {
            // Sends four arguments in this order. XmlSerializer writes dateOfInterest as an
            // xsd:dateTime, and its DateTimeKind decides whether a UTC marker, a local offset or
            // no zone is written. For example, a local time of 12:00 on a machine at UTC+2 goes
            // out as 12:00+02:00, which is 10:00 UTC.
            object[] results = this.Invoke("GetItemBOMFileAssociationsByDate", new object[] {
                        parentItemMasterId,
                        bomType,
                        dateOfInterest,
                        includeAttachments});
            // The first result element is the association array for the parent item master, cast
            // to ItemBOMFileAssoc[].
            return ((ItemBOMFileAssoc[])(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the five-argument overload.
        /// </summary>
        public void GetItemBOMFileAssociationsByDateAsync(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments) {
            this.GetItemBOMFileAssociationsByDateAsync(parentItemMasterId, bomType, dateOfInterest, includeAttachments, null);
        }
        
        /// <summary>
        /// Lazily builds the callback, then starts the date-based BOM query without blocking.
        /// </summary>
        public void GetItemBOMFileAssociationsByDateAsync(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments, object userState) {
            if ((this.GetItemBOMFileAssociationsByDateOperationCompleted == null)) {
                this.GetItemBOMFileAssociationsByDateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemBOMFileAssociationsByDateOperationCompleted);
            }
            // The argument order is parentItemMasterId, bomType, dateOfInterest,
            // includeAttachments, the same order as the blocking method's signature.
            this.InvokeAsync("GetItemBOMFileAssociationsByDate", new object[] {
                        parentItemMasterId,
                        bomType,
                        dateOfInterest,
                        includeAttachments}, this.GetItemBOMFileAssociationsByDateOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the result array into GetItemBOMFileAssociationsByDateCompletedEventArgs when a
        /// handler is subscribed.
        /// </summary>
        private void OnGetItemBOMFileAssociationsByDateOperationCompleted(object arg) {
            if ((this.GetItemBOMFileAssociationsByDateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemBOMFileAssociationsByDateCompleted(this, new GetItemBOMFileAssociationsByDateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends a whole array of watermark definitions in one request. The array is one argument,
        /// so it becomes one element inside the request wrapper, with one child per Wmark.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateWatermarkDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UpdateWatermarkDefinitions(Wmark[] watermarkDefinitions) {
            // Returns nothing, so success is signalled only by Invoke returning without throwing.
            this.Invoke("UpdateWatermarkDefinitions", new object[] {
                        watermarkDefinitions});
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void UpdateWatermarkDefinitionsAsync(Wmark[] watermarkDefinitions) {
            this.UpdateWatermarkDefinitionsAsync(watermarkDefinitions, null);
        }
        
        /// <summary>
        /// The completion callback is shared by all update calls made on this proxy instance.
        /// </summary>
        public void UpdateWatermarkDefinitionsAsync(Wmark[] watermarkDefinitions, object userState) {
            if ((this.UpdateWatermarkDefinitionsOperationCompleted == null)) {
                this.UpdateWatermarkDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateWatermarkDefinitionsOperationCompleted);
            }
            // The array is wrapped in a one-element object array, so the whole set of definitions
            // maps to the single watermarkDefinitions parameter.
            this.InvokeAsync("UpdateWatermarkDefinitions", new object[] {
                        watermarkDefinitions}, this.UpdateWatermarkDefinitionsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Reports the update through plain AsyncCompletedEventArgs because the server sends back
        /// no data.
        /// </summary>
        private void OnUpdateWatermarkDefinitionsOperationCompleted(object arg) {
            if ((this.UpdateWatermarkDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateWatermarkDefinitionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// A parameterless read; the zero-length argument array gives a request wrapper with no
        /// child elements.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllWatermarks", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Wmark[] GetAllWatermarks() {
            // Still needs an argument array, and the empty one here signals that there are no
            // parameters.
            object[] results = this.Invoke("GetAllWatermarks", new object[0]);
            // The first element holds every watermark the server returned, typed as a Wmark array.
            return ((Wmark[])(results[0]));
        }
        
        public void GetAllWatermarksAsync() {
            // Passes a null userState to the overload below.
            this.GetAllWatermarksAsync(null);
        }
        
        /// <summary>
        /// Follows the same pattern as the other reads: the callback is created once and the empty
        /// argument list matches the blocking method.
        /// </summary>
        public void GetAllWatermarksAsync(object userState) {
            if ((this.GetAllWatermarksOperationCompleted == null)) {
                this.GetAllWatermarksOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllWatermarksOperationCompleted);
            }
            this.InvokeAsync("GetAllWatermarks", new object[0], this.GetAllWatermarksOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards the watermark array in Results to GetAllWatermarksCompletedEventArgs when a
        /// handler is present.
        /// </summary>
        private void OnGetAllWatermarksOperationCompleted(object arg) {
            if ((this.GetAllWatermarksCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllWatermarksCompleted(this, new GetAllWatermarksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Reads the global watermarking switch as a single bool.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetEnableWatermarking", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public bool GetEnableWatermarking() {
            // Blocks until the server answers; the response contains one boxed value.
            object[] results = this.Invoke("GetEnableWatermarking", new object[0]);
            // Unboxes results[0] into a bool.
            return ((bool)(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void GetEnableWatermarkingAsync() {
            this.GetEnableWatermarkingAsync(null);
        }
        
        /// <summary>
        /// Lazily creates the callback and starts the read, which returns at once.
        /// </summary>
        public void GetEnableWatermarkingAsync(object userState) {
            if ((this.GetEnableWatermarkingOperationCompleted == null)) {
                this.GetEnableWatermarkingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetEnableWatermarkingOperationCompleted);
            }
            this.InvokeAsync("GetEnableWatermarking", new object[0], this.GetEnableWatermarkingOperationCompleted, userState);
        }
        
        /// <summary>
        /// Hands the boxed bool in Results to GetEnableWatermarkingCompletedEventArgs.
        /// </summary>
        private void OnGetEnableWatermarkingOperationCompleted(object arg) {
            if ((this.GetEnableWatermarkingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetEnableWatermarkingCompleted(this, new GetEnableWatermarkingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The counterpart of GetEnableWatermarking. Calling the blocking Set and then Get reads
        /// back the new value in that order, but starting both Async versions together gives no
        /// ordering between their completions.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/SetEnableWatermarking", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void SetEnableWatermarking(bool enabled) {
            // The bool is boxed into the argument array and sent as the single enabled element.
            this.Invoke("SetEnableWatermarking", new object[] {
                        enabled});
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void SetEnableWatermarkingAsync(bool enabled) {
            this.SetEnableWatermarkingAsync(enabled, null);
        }
        
        /// <summary>
        /// Completion for the setter carries no data, only the error, cancellation flag and state.
        /// </summary>
        public void SetEnableWatermarkingAsync(bool enabled, object userState) {
            if ((this.SetEnableWatermarkingOperationCompleted == null)) {
                this.SetEnableWatermarkingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetEnableWatermarkingOperationCompleted);
            }
            this.InvokeAsync("SetEnableWatermarking", new object[] {
                        enabled}, this.SetEnableWatermarkingOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises SetEnableWatermarkingCompleted with AsyncCompletedEventArgs when a handler is
        /// attached.
        /// </summary>
        private void OnSetEnableWatermarkingOperationCompleted(object arg) {
            if ((this.SetEnableWatermarkingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SetEnableWatermarkingCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Fetches every property constraint, unlike the default-only and item-type-filtered reads
        /// further down.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllPropertyConstraints", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropConstr[] GetAllPropertyConstraints() {
            // Sends no arguments and casts the first result to a PropConstr array.
            object[] results = this.Invoke("GetAllPropertyConstraints", new object[0]);
            return ((PropConstr[])(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void GetAllPropertyConstraintsAsync() {
            this.GetAllPropertyConstraintsAsync(null);
        }
        
        /// <summary>
        /// Uses its own callback field, so its event is separate from the other constraint reads
        /// even though they return the same element type.
        /// </summary>
        public void GetAllPropertyConstraintsAsync(object userState) {
            if ((this.GetAllPropertyConstraintsOperationCompleted == null)) {
                this.GetAllPropertyConstraintsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllPropertyConstraintsOperationCompleted);
            }
            this.InvokeAsync("GetAllPropertyConstraints", new object[0], this.GetAllPropertyConstraintsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the constraint array into GetAllPropertyConstraintsCompletedEventArgs.
        /// </summary>
        private void OnGetAllPropertyConstraintsOperationCompleted(object arg) {
            if ((this.GetAllPropertyConstraintsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllPropertyConstraintsCompleted(this, new GetAllPropertyConstraintsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Returns the default set of constraints as PropConstr[], with the same shape as the full
        /// list.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllDefaultPropertyConstrain" +
            "ts", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropConstr[] GetAllDefaultPropertyConstraints() {
            // Parameterless, like GetAllPropertyConstraints; only the operation name, and so the
            // SOAP action, differs.
            object[] results = this.Invoke("GetAllDefaultPropertyConstraints", new object[0]);
            return ((PropConstr[])(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void GetAllDefaultPropertyConstraintsAsync() {
            this.GetAllDefaultPropertyConstraintsAsync(null);
        }
        
        /// <summary>
        /// Creates the callback once and then starts the request for the defaults.
        /// </summary>
        public void GetAllDefaultPropertyConstraintsAsync(object userState) {
            if ((this.GetAllDefaultPropertyConstraintsOperationCompleted == null)) {
                this.GetAllDefaultPropertyConstraintsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllDefaultPropertyConstraintsOperationCompleted);
            }
            this.InvokeAsync("GetAllDefaultPropertyConstraints", new object[0], this.GetAllDefaultPropertyConstraintsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetAllDefaultPropertyConstraintsCompleted only if a handler is subscribed.
        /// </summary>
        private void OnGetAllDefaultPropertyConstraintsOperationCompleted(object arg) {
            if ((this.GetAllDefaultPropertyConstraintsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllDefaultPropertyConstraintsCompleted(this, new GetAllDefaultPropertyConstraintsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Filters constraints by a single item type id, which is sent as one long argument.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetPropertyConstraintsByItemT" +
            "ypeId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropConstr[] GetPropertyConstraintsByItemTypeId(long itemTypeId) {
            // The array holds only itemTypeId, matching the one-parameter signature.
            object[] results = this.Invoke("GetPropertyConstraintsByItemTypeId", new object[] {
                        itemTypeId});
            return ((PropConstr[])(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void GetPropertyConstraintsByItemTypeIdAsync(long itemTypeId) {
            this.GetPropertyConstraintsByItemTypeIdAsync(itemTypeId, null);
        }
        
        /// <summary>
        /// Starts the filtered read; the filtered PropConstr array arrives through the event args.
        /// </summary>
        public void GetPropertyConstraintsByItemTypeIdAsync(long itemTypeId, object userState) {
            if ((this.GetPropertyConstraintsByItemTypeIdOperationCompleted == null)) {
                this.GetPropertyConstraintsByItemTypeIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetPropertyConstraintsByItemTypeIdOperationCompleted);
            }
            this.InvokeAsync("GetPropertyConstraintsByItemTypeId", new object[] {
                        itemTypeId}, this.GetPropertyConstraintsByItemTypeIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards Results to GetPropertyConstraintsByItemTypeIdCompletedEventArgs.
        /// </summary>
        private void OnGetPropertyConstraintsByItemTypeIdOperationCompleted(object arg) {
            if ((this.GetPropertyConstraintsByItemTypeIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetPropertyConstraintsByItemTypeIdCompleted(this, new GetPropertyConstraintsByItemTypeIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Creates a constraint linking a property definition, an item type, a constraint kind and
        /// an expression string, and returns the PropConstr from the response.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddPropertyConstraint", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropConstr AddPropertyConstraint(long propertyDefId, long itemTypeId, PropConstrTyp constraintType, string expression) {
            // The four values must stay in this order (property definition, item type, constraint
            // type, expression), because the two ids are both long and a swap would not be caught
            // at compile time.
            object[] results = this.Invoke("AddPropertyConstraint", new object[] {
                        propertyDefId,
                        itemTypeId,
                        constraintType,
                        expression});
            // The first result element is the created constraint as the server sent it back.
            return ((PropConstr)(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the five-argument overload.
        /// </summary>
        public void AddPropertyConstraintAsync(long propertyDefId, long itemTypeId, PropConstrTyp constraintType, string expression) {
            this.AddPropertyConstraintAsync(propertyDefId, itemTypeId, constraintType, expression, null);
        }
        
        /// <summary>
        /// Lazily creates the callback, then starts the add without blocking.
        /// </summary>
        public void AddPropertyConstraintAsync(long propertyDefId, long itemTypeId, PropConstrTyp constraintType, string expression, object userState) {
            if ((this.AddPropertyConstraintOperationCompleted == null)) {
                this.AddPropertyConstraintOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddPropertyConstraintOperationCompleted);
            }
            // The argument order repeats the blocking method's signature exactly.
            this.InvokeAsync("AddPropertyConstraint", new object[] {
                        propertyDefId,
                        itemTypeId,
                        constraintType,
                        expression}, this.AddPropertyConstraintOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the returned constraint into AddPropertyConstraintCompletedEventArgs.
        /// </summary>
        private void OnAddPropertyConstraintOperationCompleted(object arg) {
            if ((this.AddPropertyConstraintCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddPropertyConstraintCompleted(this, new AddPropertyConstraintCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Changes only the expression of an existing constraint, identified by its id; the other
        /// constraint fields are not part of the request.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdatePropertyConstraint", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropConstr UpdatePropertyConstraint(long propertyConstraintId, string expression) {
            // The id goes first and the expression second.
            object[] results = this.Invoke("UpdatePropertyConstraint", new object[] {
                        propertyConstraintId,
                        expression});
            // Returns the constraint object from the response.
            return ((PropConstr)(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void UpdatePropertyConstraintAsync(long propertyConstraintId, string expression) {
            this.UpdatePropertyConstraintAsync(propertyConstraintId, expression, null);
        }
        
        /// <summary>
        /// Shares nothing with the add operation; this callback field belongs to updates only.
        /// </summary>
        public void UpdatePropertyConstraintAsync(long propertyConstraintId, string expression, object userState) {
            if ((this.UpdatePropertyConstraintOperationCompleted == null)) {
                this.UpdatePropertyConstraintOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdatePropertyConstraintOperationCompleted);
            }
            this.InvokeAsync("UpdatePropertyConstraint", new object[] {
                        propertyConstraintId,
                        expression}, this.UpdatePropertyConstraintOperationCompleted, userState);
        }
        
        /// <summary>
        /// Forwards the updated constraint in Results to
        /// UpdatePropertyConstraintCompletedEventArgs.
        /// </summary>
        private void OnUpdatePropertyConstraintOperationCompleted(object arg) {
            if ((this.UpdatePropertyConstraintCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdatePropertyConstraintCompleted(this, new UpdatePropertyConstraintCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Removes a constraint by id and returns nothing, so success is known only because no
        /// exception was thrown.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeletePropertyConstraint", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeletePropertyConstraint(long propertyConstraintId) {
            // Wraps the single id in the argument array for the delete request.
            this.Invoke("DeletePropertyConstraint", new object[] {
                        propertyConstraintId});
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void DeletePropertyConstraintAsync(long propertyConstraintId) {
            this.DeletePropertyConstraintAsync(propertyConstraintId, null);
        }
        
        /// <summary>
        /// Starts the delete without blocking; its outcome comes through
        /// DeletePropertyConstraintCompleted.
        /// </summary>
        public void DeletePropertyConstraintAsync(long propertyConstraintId, object userState) {
            if ((this.DeletePropertyConstraintOperationCompleted == null)) {
                this.DeletePropertyConstraintOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeletePropertyConstraintOperationCompleted);
            }
            this.InvokeAsync("DeletePropertyConstraint", new object[] {
                        propertyConstraintId}, this.DeletePropertyConstraintOperationCompleted, userState);
        }
        
        /// <summary>
        /// Uses plain AsyncCompletedEventArgs because the delete returns no data; handlers must
        /// check Error.
        /// </summary>
        private void OnDeletePropertyConstraintOperationCompleted(object arg) {
            if ((this.DeletePropertyConstraintCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeletePropertyConstraintCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Asks for constraint failures for a batch of item master ids and returns them as a
        /// PropConstrFailure array.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetPropertyConstraintFailures" +
            "ByItemMasterIds", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropConstrFailure[] GetPropertyConstraintFailuresByItemMasterIds(long[] masterIds) {
            // The whole id array is one argument and is serialized as a single element with one
            // child per id.
            object[] results = this.Invoke("GetPropertyConstraintFailuresByItemMasterIds", new object[] {
                        masterIds});
            // Casts the first result to PropConstrFailure[].
            return ((PropConstrFailure[])(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void GetPropertyConstraintFailuresByItemMasterIdsAsync(long[] masterIds) {
            this.GetPropertyConstraintFailuresByItemMasterIdsAsync(masterIds, null);
        }
        
        /// <summary>
        /// Creates the callback once and starts the batch query.
        /// </summary>
        public void GetPropertyConstraintFailuresByItemMasterIdsAsync(long[] masterIds, object userState) {
            if ((this.GetPropertyConstraintFailuresByItemMasterIdsOperationCompleted == null)) {
                this.GetPropertyConstraintFailuresByItemMasterIdsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetPropertyConstraintFailuresByItemMasterIdsOperationCompleted);
            }
            this.InvokeAsync("GetPropertyConstraintFailuresByItemMasterIds", new object[] {
                        masterIds}, this.GetPropertyConstraintFailuresByItemMasterIdsOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the failure array into
        /// GetPropertyConstraintFailuresByItemMasterIdsCompletedEventArgs when a handler is
        /// attached.
        /// </summary>
        private void OnGetPropertyConstraintFailuresByItemMasterIdsOperationCompleted(object arg) {
            if ((this.GetPropertyConstraintFailuresByItemMasterIdsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetPropertyConstraintFailuresByItemMasterIdsCompleted(this, new GetPropertyConstraintFailuresByItemMasterIdsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
