/*
 * Exposes a remote SOAP service's item lookup, restore, auto file locking, lifecycle rollback, BOM
 * association and watermark operations as client calls on a SoapHttpClientProtocol subclass. Each
 * operation is offered three ways: a blocking method that calls Invoke and casts the first element
 * of the returned array, a Begin/End pair built on BeginInvoke and EndInvoke, and an event-based
 * Async pair that passes InvokeAsync a cached SendOrPostCallback. When an event-based call
 * finishes, that callback's private On...OperationCompleted method wraps the protocol's
 * InvokeCompletedEventArgs in a per-operation event-args object and raises the matching Completed
 * event. The lazily created callback fields and the Completed events are the state these methods
 * share, and each web method sends the SecurityHeaderValue member as a SOAP header.
 */
namespace Connectivity.Proxies.Item.ItemServiceProxy {
    
    
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <summary>
        /// Runs when an UpdateAndCommitItemEffectivity call started through InvokeAsync ends; arg
        /// is the InvokeCompletedEventArgs the protocol built, and its Results, Error, Cancelled
        /// and UserState are handed to the operation's own event-args type so handlers get a typed
        /// result.
        /// </summary>
        private void OnUpdateAndCommitItemEffectivityOperationCompleted(object arg) {
            // With no subscriber the outcome is dropped, including any Error, so a caller of the
            // Async form must attach a handler before the call completes to see either the result
            // or a failure.
            if ((this.UpdateAndCommitItemEffectivityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemEffectivityCompleted(this, new UpdateAndCommitItemEffectivityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The header attribute makes the protocol send the value of the member named
        /// SecurityHeaderValue with this request; the document/literal wrapped settings fix the
        /// element names and namespaces on the wire, so editing them changes what the server
        /// receives.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetRestorableItemsByItemMasterId" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetRestorableItemsByItemMasterId(long itemMasterId) {
            // Invoke finds this method's serialization metadata by the name passed here, so the
            // string must match the method name exactly; the call blocks until the response
            // arrives and throws on a SOAP fault or transport error.
            object[] results = this.Invoke("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId});
            // The single return value arrives as the first element of the results array; the cast
            // throws if the deserialized value is not an Item[].
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Starts the same request without blocking; the returned IAsyncResult must later be passed
        /// to EndGetRestorableItemsByItemMasterId, which is where the result and any error surface,
        /// while callback runs on completion and asyncState comes back through the IAsyncResult.
        /// </summary>
        public System.IAsyncResult BeginGetRestorableItemsByItemMasterId(long itemMasterId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId}, callback, asyncState);
        }
        
        /// <summary>
        /// EndInvoke waits if the request is still running, then rethrows any error from it here
        /// rather than from the Begin method.
        /// </summary>
        public Item[] EndGetRestorableItemsByItemMasterId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Forwards with a null userState, so the Completed handler cannot tell this call apart
        /// from other calls by its state object.
        /// </summary>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId) {
            this.GetRestorableItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <summary>
        /// userState is returned unchanged in the Completed event args and is the key
        /// HttpWebClientProtocol.CancelAsync uses to cancel this call.
        /// </summary>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            // The completion delegate is built on first use and kept in the field, so every later
            // Async call of this operation reuses one SendOrPostCallback instead of allocating a
            // new one.
            if ((this.GetRestorableItemsByItemMasterIdOperationCompleted == null)) {
                this.GetRestorableItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetRestorableItemsByItemMasterIdOperationCompleted);
            }
            // InvokeAsync returns at once; when the response arrives the protocol calls the cached
            // delegate with an InvokeCompletedEventArgs, which leads into
            // OnGetRestorableItemsByItemMasterIdOperationCompleted.
            this.InvokeAsync("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetRestorableItemsByItemMasterIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Turns the protocol's generic completion data into
        /// GetRestorableItemsByItemMasterIdCompletedEventArgs, passing the raw Results array
        /// through so the typed args can supply the Item[].
        /// </summary>
        private void OnGetRestorableItemsByItemMasterIdOperationCompleted(object arg) {
            // A missing handler means the result and any error of this call are discarded.
            if ((this.GetRestorableItemsByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetRestorableItemsByItemMasterIdCompleted(this, new GetRestorableItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Same header and binding settings as the other operations, so this request also carries
        /// the SecurityHeaderValue member.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/RestoreItem", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item RestoreItem(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly) {
            // Arguments are serialized by position against the method's parameter list, so the
            // array must keep the signature's order: new item id, restore target id, primary file
            // link, secondary links, standard component links, then the files-only flag.
            object[] results = this.Invoke("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly});
            // The restored item comes back as the first result element and is cast to Item; a null
            // element yields null rather than an exception.
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Takes the same six arguments in the same order as RestoreItem, followed by the callback
        /// and state the Begin/End pattern needs.
        /// </summary>
        public System.IAsyncResult BeginRestoreItem(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly}, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the request started by BeginRestoreItem; any server fault from the restore is
        /// thrown here.
        /// </summary>
        public Item EndRestoreItem(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <summary>
        /// Forwards with a null userState, so this call cannot be singled out later by its state
        /// object.
        /// </summary>
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly) {
            this.RestoreItemAsync(newItemId, restoreToItemId, primaryFileLink, secondaryFileLinks, standardComponentFileLinks, restoreFilesOnly, null);
        }
        
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly, object userState) {
            // Creates the RestoreItem completion delegate only once and reuses it for every later
            // RestoreItemAsync call.
            if ((this.RestoreItemOperationCompleted == null)) {
                this.RestoreItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRestoreItemOperationCompleted);
            }
            // The argument order here must match RestoreItem's signature for the same positional
            // serialization reason as the blocking form.
            this.InvokeAsync("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly}, this.RestoreItemOperationCompleted, userState);
        }
        
        /// <summary>
        /// Routes the RestoreItem completion into RestoreItemCompletedEventArgs, carrying the
        /// Results array so the restored Item can be read from the event.
        /// </summary>
        private void OnRestoreItemOperationCompleted(object arg) {
            if ((this.RestoreItemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RestoreItemCompleted(this, new RestoreItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Uses the same security header and wrapped literal binding as the other item operations.
        /// </summary>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemsByFileId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetItemsByFileId(long fileId) {
            // Sends the single file id and blocks until the list of items for that file is
            // returned or an error is thrown.
            object[] results = this.Invoke("GetItemsByFileId", new object[] {
                        fileId});
            // Casts the first result element to Item[]; a null element passes through as null.
            return ((Item[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form of GetItemsByFileId; pair the returned IAsyncResult with
        /// EndGetItemsByFileId.
        /// </summary>
        public System.IAsyncResult BeginGetItemsByFileId(long fileId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemsByFileId", new object[] {
                        fileId}, callback, asyncState);
        }
        
        /// <summary>
        /// Retrieves the item array, or rethrows the request's error, once the asynchronous call
        /// has finished.
        /// </summary>
        public Item[] EndGetItemsByFileId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        public void GetItemsByFileIdAsync(long fileId) {
            this.GetItemsByFileIdAsync(fileId, null);
        }
        
        /// <summary>
        /// Caches the GetItemsByFileId completion delegate on first use, then starts the call with
        /// the caller's userState.
        /// </summary>
        public void GetItemsByFileIdAsync(long fileId, object userState) {
            if ((this.GetItemsByFileIdOperationCompleted == null)) {
                this.GetItemsByFileIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByFileIdOperationCompleted);
            }
            this.InvokeAsync("GetItemsByFileId", new object[] {
                        fileId}, this.GetItemsByFileIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the GetItemsByFileId completion in its typed event args and raises the event only
        /// if a handler is attached.
        /// </summary>
        private void OnGetItemsByFileIdOperationCompleted(object arg) {
            if ((this.GetItemsByFileIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsByFileIdCompleted(this, new GetItemsByFileIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAutoFileLocking", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool GetAutoFileLocking() {
            // The operation takes no inputs, yet Invoke still needs an argument array, so an empty
            // one is passed.
            object[] results = this.Invoke("GetAutoFileLocking", new object[0]);
            // Unboxes the result as bool; a null first element would throw rather than read as
            // false.
            return ((bool)(results[0]));
        }
        
        public System.IAsyncResult BeginGetAutoFileLocking(System.AsyncCallback callback, object asyncState) {
            // Also gets an empty argument array, because the operation has no parameters.
            return this.BeginInvoke("GetAutoFileLocking", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Unboxes the flag once the asynchronous request has finished, rethrowing any error it
        /// raised.
        /// </summary>
        public bool EndGetAutoFileLocking(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        public void GetAutoFileLockingAsync() {
            this.GetAutoFileLockingAsync(null);
        }
        
        /// <summary>
        /// Only userState is taken, since the request itself has no parameters.
        /// </summary>
        public void GetAutoFileLockingAsync(object userState) {
            // Lazily creates and caches the completion delegate for GetAutoFileLocking.
            if ((this.GetAutoFileLockingOperationCompleted == null)) {
                this.GetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAutoFileLockingOperationCompleted);
            }
            this.InvokeAsync("GetAutoFileLocking", new object[0], this.GetAutoFileLockingOperationCompleted, userState);
        }
        
        /// <summary>
        /// Delivers the boolean result through GetAutoFileLockingCompletedEventArgs, which receives
        /// the raw Results array.
        /// </summary>
        private void OnGetAutoFileLockingOperationCompleted(object arg) {
            if ((this.GetAutoFileLockingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAutoFileLockingCompleted(this, new GetAutoFileLockingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/SetAutoFileLocking", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SetAutoFileLocking(bool enabled) {
            // The operation returns nothing, so the results array from Invoke is ignored; a server
            // fault still throws from this call.
            this.Invoke("SetAutoFileLocking", new object[] {
                        enabled});
        }
        
        /// <summary>
        /// Starts the setting change without blocking; EndSetAutoFileLocking must be called to
        /// learn whether it failed.
        /// </summary>
        public System.IAsyncResult BeginSetAutoFileLocking(bool enabled, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetAutoFileLocking", new object[] {
                        enabled}, callback, asyncState);
        }
        
        /// <summary>
        /// Called only to finish the request and surface any error, since there is no result to
        /// read.
        /// </summary>
        public void EndSetAutoFileLocking(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void SetAutoFileLockingAsync(bool enabled) {
            this.SetAutoFileLockingAsync(enabled, null);
        }
        
        /// <summary>
        /// Caches the completion delegate on first use, then sends the flag asynchronously with the
        /// given userState.
        /// </summary>
        public void SetAutoFileLockingAsync(bool enabled, object userState) {
            if ((this.SetAutoFileLockingOperationCompleted == null)) {
                this.SetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetAutoFileLockingOperationCompleted);
            }
            this.InvokeAsync("SetAutoFileLocking", new object[] {
                        enabled}, this.SetAutoFileLockingOperationCompleted, userState);
        }
        
        /// <summary>
        /// Reports completion of the void SetAutoFileLocking request to SetAutoFileLockingCompleted
        /// handlers.
        /// </summary>
        private void OnSetAutoFileLockingOperationCompleted(object arg) {
            if ((this.SetAutoFileLockingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Uses the plain AsyncCompletedEventArgs because a void operation has no result,
                // so handlers see only Error, Cancelled and UserState.
                this.SetAutoFileLockingCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/RollbackItemLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RollbackLfCycInfo RollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Sends the item master ids and the flag for items sharing a file in that order,
            // matching the parameter list used for serialization.
            object[] results = this.Invoke("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
            // The rollback outcome is the first result element, cast to RollbackLfCycInfo.
            return ((RollbackLfCycInfo)(results[0]));
        }
        
        /// <summary>
        /// Begins the rollback request; its RollbackLfCycInfo comes from
        /// EndRollbackItemLifeCycleStates.
        /// </summary>
        public System.IAsyncResult BeginRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, callback, asyncState);
        }
        
        /// <summary>
        /// Waits if needed, then casts the rollback result or rethrows the request's error.
        /// </summary>
        public RollbackLfCycInfo EndRollbackItemLifeCycleStates(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((RollbackLfCycInfo)(results[0]));
        }
        
        public void RollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.RollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <summary>
        /// Caches the rollback completion delegate once and starts the request with the caller's
        /// state.
        /// </summary>
        public void RollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile, object userState) {
            if ((this.RollbackItemLifeCycleStatesOperationCompleted == null)) {
                this.RollbackItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRollbackItemLifeCycleStatesOperationCompleted);
            }
            this.InvokeAsync("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, this.RollbackItemLifeCycleStatesOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises RollbackItemLifeCycleStatesCompleted with typed args that receive the Results
        /// array holding the RollbackLfCycInfo.
        /// </summary>
        private void OnRollbackItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.RollbackItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RollbackItemLifeCycleStatesCompleted(this, new RollbackItemLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/CommitRollbackItemLifeCycleState" +
            "s", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void CommitRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Takes the same two arguments in the same order as RollbackItemLifeCycleStates;
            // nothing is returned, so only errors are observable.
            this.Invoke("CommitRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
        }
        
        /// <summary>
        /// Asynchronous form of the commit request; errors appear only when
        /// EndCommitRollbackItemLifeCycleStates is called.
        /// </summary>
        public System.IAsyncResult BeginCommitRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CommitRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, callback, asyncState);
        }
        
        /// <summary>
        /// Ends the commit request and rethrows any fault; there is no value to return.
        /// </summary>
        public void EndCommitRollbackItemLifeCycleStates(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void CommitRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.CommitRollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <summary>
        /// Caches the commit completion delegate on first use before starting the request.
        /// </summary>
        public void CommitRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile, object userState) {
            if ((this.CommitRollbackItemLifeCycleStatesOperationCompleted == null)) {
                this.CommitRollbackItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCommitRollbackItemLifeCycleStatesOperationCompleted);
            }
            this.InvokeAsync("CommitRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, this.CommitRollbackItemLifeCycleStatesOperationCompleted, userState);
        }
        
        private void OnCommitRollbackItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.CommitRollbackItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Void operation, so the plain AsyncCompletedEventArgs carries only the error,
                // cancellation flag and user state.
                this.CommitRollbackItemLifeCycleStatesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UndoRollbackItemLifeCycleState" +
            "s", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UndoRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            // Same argument shape and order as the rollback and commit requests; the result array
            // is discarded and only faults reach the caller.
            this.Invoke("UndoRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
        }
        
        /// <summary>
        /// Starts the undo request; finish it with EndUndoRollbackItemLifeCycleStates to observe
        /// failures.
        /// </summary>
        public System.IAsyncResult BeginUndoRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UndoRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the undo request and rethrows any error from it.
        /// </summary>
        public void EndUndoRollbackItemLifeCycleStates(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void UndoRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.UndoRollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <summary>
        /// Creates the undo completion delegate once and reuses it for later calls.
        /// </summary>
        public void UndoRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile, object userState) {
            if ((this.UndoRollbackItemLifeCycleStatesOperationCompleted == null)) {
                this.UndoRollbackItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUndoRollbackItemLifeCycleStatesOperationCompleted);
            }
            this.InvokeAsync("UndoRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, this.UndoRollbackItemLifeCycleStatesOperationCompleted, userState);
        }
        
        private void OnUndoRollbackItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.UndoRollbackItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Reports the finished undo request without a result, using
                // AsyncCompletedEventArgs.
                this.UndoRollbackItemLifeCycleStatesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetWatermarkByItemIdAndFileId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Wmark GetWatermarkByItemIdAndFileId(long itemId, long fileId) {
            // Item id comes before file id in the argument array, matching the signature order
            // that positional serialization depends on.
            object[] results = this.Invoke("GetWatermarkByItemIdAndFileId", new object[] {
                        itemId,
                        fileId});
            // The watermark for the given item and file is the first result element, cast to
            // Wmark.
            return ((Wmark)(results[0]));
        }
        
        /// <summary>
        /// Starts the watermark lookup; the Wmark is read through EndGetWatermarkByItemIdAndFileId.
        /// </summary>
        public System.IAsyncResult BeginGetWatermarkByItemIdAndFileId(long itemId, long fileId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetWatermarkByItemIdAndFileId", new object[] {
                        itemId,
                        fileId}, callback, asyncState);
        }
        
        /// <summary>
        /// Casts the first result element to Wmark once the asynchronous lookup has finished.
        /// </summary>
        public Wmark EndGetWatermarkByItemIdAndFileId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Wmark)(results[0]));
        }
        
        public void GetWatermarkByItemIdAndFileIdAsync(long itemId, long fileId) {
            this.GetWatermarkByItemIdAndFileIdAsync(itemId, fileId, null);
        }
        
        /// <summary>
        /// Caches the completion delegate, then starts the lookup with both ids and the caller's
        /// state.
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
        /// Wraps the watermark lookup result in GetWatermarkByItemIdAndFileIdCompletedEventArgs for
        /// the Completed event.
        /// </summary>
        private void OnGetWatermarkByItemIdAndFileIdOperationCompleted(object arg) {
            if ((this.GetWatermarkByItemIdAndFileIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetWatermarkByItemIdAndFileIdCompleted(this, new GetWatermarkByItemIdAndFileIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemBOMFileAssociationsByDate" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOMFileAssoc[] GetItemBOMFileAssociationsByDate(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments) {
            // bomType is written as its enum member name and dateOfInterest as an XML dateTime by
            // the serializer; the four values follow the signature's parameter order.
            object[] results = this.Invoke("GetItemBOMFileAssociationsByDate", new object[] {
                        parentItemMasterId,
                        bomType,
                        dateOfInterest,
                        includeAttachments});
            // The matching associations come back as the first result element, cast to
            // ItemBOMFileAssoc[].
            return ((ItemBOMFileAssoc[])(results[0]));
        }
        
        /// <summary>
        /// Begins the date-based association query with the same four arguments, followed by
        /// callback and state.
        /// </summary>
        public System.IAsyncResult BeginGetItemBOMFileAssociationsByDate(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemBOMFileAssociationsByDate", new object[] {
                        parentItemMasterId,
                        bomType,
                        dateOfInterest,
                        includeAttachments}, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the association array from the finished asynchronous query, or rethrows its
        /// error.
        /// </summary>
        public ItemBOMFileAssoc[] EndGetItemBOMFileAssociationsByDate(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemBOMFileAssoc[])(results[0]));
        }
        
        public void GetItemBOMFileAssociationsByDateAsync(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments) {
            this.GetItemBOMFileAssociationsByDateAsync(parentItemMasterId, bomType, dateOfInterest, includeAttachments, null);
        }
        
        /// <summary>
        /// Caches the completion delegate for this query on first use and starts it with the
        /// supplied state.
        /// </summary>
        public void GetItemBOMFileAssociationsByDateAsync(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments, object userState) {
            if ((this.GetItemBOMFileAssociationsByDateOperationCompleted == null)) {
                this.GetItemBOMFileAssociationsByDateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemBOMFileAssociationsByDateOperationCompleted);
            }
            this.InvokeAsync("GetItemBOMFileAssociationsByDate", new object[] {
                        parentItemMasterId,
                        bomType,
                        dateOfInterest,
                        includeAttachments}, this.GetItemBOMFileAssociationsByDateOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetItemBOMFileAssociationsByDateCompleted with typed args built from the Results
        /// array.
        /// </summary>
        private void OnGetItemBOMFileAssociationsByDateOperationCompleted(object arg) {
            if ((this.GetItemBOMFileAssociationsByDateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemBOMFileAssociationsByDateCompleted(this, new GetItemBOMFileAssociationsByDateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateWatermarkDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UpdateWatermarkDefinitions(Wmark[] watermarkDefinitions) {
            // Sends the whole watermark definition array as one argument; the operation returns
            // nothing, so only a fault tells the caller it failed.
            this.Invoke("UpdateWatermarkDefinitions", new object[] {
                        watermarkDefinitions});
        }
        
        /// <summary>
        /// Asynchronous form of the definition update; EndUpdateWatermarkDefinitions reports any
        /// failure.
        /// </summary>
        public System.IAsyncResult BeginUpdateWatermarkDefinitions(Wmark[] watermarkDefinitions, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateWatermarkDefinitions", new object[] {
                        watermarkDefinitions}, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the update request and rethrows its error, if any.
        /// </summary>
        public void EndUpdateWatermarkDefinitions(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void UpdateWatermarkDefinitionsAsync(Wmark[] watermarkDefinitions) {
            this.UpdateWatermarkDefinitionsAsync(watermarkDefinitions, null);
        }
        
        /// <summary>
        /// Caches the completion delegate for the update once, then sends the definitions
        /// asynchronously.
        /// </summary>
        public void UpdateWatermarkDefinitionsAsync(Wmark[] watermarkDefinitions, object userState) {
            if ((this.UpdateWatermarkDefinitionsOperationCompleted == null)) {
                this.UpdateWatermarkDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateWatermarkDefinitionsOperationCompleted);
            }
            this.InvokeAsync("UpdateWatermarkDefinitions", new object[] {
                        watermarkDefinitions}, this.UpdateWatermarkDefinitionsOperationCompleted, userState);
        }
        
        private void OnUpdateWatermarkDefinitionsOperationCompleted(object arg) {
            if ((this.UpdateWatermarkDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The update has no result, so the plain AsyncCompletedEventArgs is used.
                this.UpdateWatermarkDefinitionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllWatermarks", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Wmark[] GetAllWatermarks() {
            // Takes no inputs, so an empty argument array is sent and the call blocks for the full
            // watermark list.
            object[] results = this.Invoke("GetAllWatermarks", new object[0]);
            // Casts the first result element to Wmark[]; a null element is returned as null.
            return ((Wmark[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllWatermarks(System.AsyncCallback callback, object asyncState) {
            // Starts the watermark list request without arguments; the array is read through
            // EndGetAllWatermarks.
            return this.BeginInvoke("GetAllWatermarks", new object[0], callback, asyncState);
        }
        
        public Wmark[] EndGetAllWatermarks(System.IAsyncResult asyncResult) {
            // Waits if needed, then returns the watermark array or rethrows the request's error.
            object[] results = this.EndInvoke(asyncResult);
            return ((Wmark[])(results[0]));
        }
        
        public void GetAllWatermarksAsync() {
            this.GetAllWatermarksAsync(null);
        }
        
        /// <summary>
        /// Only userState is taken, because the request itself has no parameters.
        /// </summary>
        public void GetAllWatermarksAsync(object userState) {
            // Builds the completion delegate from OnGetAllWatermarksOperationCompleted on first
            // use and keeps it in the field for later calls.
            if ((this.GetAllWatermarksOperationCompleted == null)) {
                this.GetAllWatermarksOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllWatermarksOperationCompleted);
            }
            // InvokeAsync returns immediately; the cached delegate runs when the watermark list
            // arrives.
            this.InvokeAsync("GetAllWatermarks", new object[0], this.GetAllWatermarksOperationCompleted, userState);
        }
    }
}
