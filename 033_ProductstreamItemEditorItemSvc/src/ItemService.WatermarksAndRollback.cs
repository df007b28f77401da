#pragma warning disable 1591

namespace ProductstreamItemEditor.ItemSvc {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        private void OnUpdateAndCommitItemEffectivityOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemEffectivityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemEffectivityCompleted(this, new UpdateAndCommitItemEffectivityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetRestorableItemsByItemMasterI" +
            "d", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetRestorableItemsByItemMasterId(long itemMasterId) {
            object[] results = this.Invoke("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetRestorableItemsByItemMasterId(long itemMasterId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndGetRestorableItemsByItemMasterId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId) {
            this.GetRestorableItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
        public void GetRestorableItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            if ((this.GetRestorableItemsByItemMasterIdOperationCompleted == null)) {
                this.GetRestorableItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetRestorableItemsByItemMasterIdOperationCompleted);
            }
            this.InvokeAsync("GetRestorableItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetRestorableItemsByItemMasterIdOperationCompleted, userState);
        }
        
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
            object[] results = this.Invoke("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginRestoreItem(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndRestoreItem(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly) {
            this.RestoreItemAsync(newItemId, restoreToItemId, primaryFileLink, secondaryFileLinks, standardComponentFileLinks, restoreFilesOnly, null);
        }
        
        /// <remarks/>
        public void RestoreItemAsync(long newItemId, long restoreToItemId, long primaryFileLink, long[] secondaryFileLinks, long[] standardComponentFileLinks, bool restoreFilesOnly, object userState) {
            if ((this.RestoreItemOperationCompleted == null)) {
                this.RestoreItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRestoreItemOperationCompleted);
            }
            this.InvokeAsync("RestoreItem", new object[] {
                        newItemId,
                        restoreToItemId,
                        primaryFileLink,
                        secondaryFileLinks,
                        standardComponentFileLinks,
                        restoreFilesOnly}, this.RestoreItemOperationCompleted, userState);
        }
        
        private void OnRestoreItemOperationCompleted(object arg) {
            if ((this.RestoreItemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RestoreItemCompleted(this, new RestoreItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemsByFileId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetItemsByFileId(long fileId) {
            object[] results = this.Invoke("GetItemsByFileId", new object[] {
                        fileId});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetItemsByFileId(long fileId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemsByFileId", new object[] {
                        fileId}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndGetItemsByFileId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetItemsByFileIdAsync(long fileId) {
            this.GetItemsByFileIdAsync(fileId, null);
        }
        
        /// <remarks/>
        public void GetItemsByFileIdAsync(long fileId, object userState) {
            if ((this.GetItemsByFileIdOperationCompleted == null)) {
                this.GetItemsByFileIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByFileIdOperationCompleted);
            }
            this.InvokeAsync("GetItemsByFileId", new object[] {
                        fileId}, this.GetItemsByFileIdOperationCompleted, userState);
        }
        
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
            object[] results = this.Invoke("GetAutoFileLocking", new object[0]);
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAutoFileLocking(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAutoFileLocking", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public bool EndGetAutoFileLocking(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public void GetAutoFileLockingAsync() {
            this.GetAutoFileLockingAsync(null);
        }
        
        /// <remarks/>
        public void GetAutoFileLockingAsync(object userState) {
            if ((this.GetAutoFileLockingOperationCompleted == null)) {
                this.GetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAutoFileLockingOperationCompleted);
            }
            this.InvokeAsync("GetAutoFileLocking", new object[0], this.GetAutoFileLockingOperationCompleted, userState);
        }
        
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
            object[] results = this.Invoke("SetAutoFileLocking", new object[] {
                        enabled});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSetAutoFileLocking(bool enabled, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetAutoFileLocking", new object[] {
                        enabled}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndSetAutoFileLocking(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void SetAutoFileLockingAsync(bool enabled) {
            this.SetAutoFileLockingAsync(enabled, null);
        }
        
        /// <remarks/>
        public void SetAutoFileLockingAsync(bool enabled, object userState) {
            if ((this.SetAutoFileLockingOperationCompleted == null)) {
                this.SetAutoFileLockingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetAutoFileLockingOperationCompleted);
            }
            this.InvokeAsync("SetAutoFileLocking", new object[] {
                        enabled}, this.SetAutoFileLockingOperationCompleted, userState);
        }
        
        private void OnSetAutoFileLockingOperationCompleted(object arg) {
            if ((this.SetAutoFileLockingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SetAutoFileLockingCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/RollbackItemLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public RollbackLfCycInfo RollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            object[] results = this.Invoke("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
            return ((RollbackLfCycInfo)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, callback, asyncState);
        }
        
        /// <remarks/>
        public RollbackLfCycInfo EndRollbackItemLifeCycleStates(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((RollbackLfCycInfo)(results[0]));
        }
        
        /// <remarks/>
        public void RollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.RollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <remarks/>
        public void RollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile, object userState) {
            if ((this.RollbackItemLifeCycleStatesOperationCompleted == null)) {
                this.RollbackItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnRollbackItemLifeCycleStatesOperationCompleted);
            }
            this.InvokeAsync("RollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, this.RollbackItemLifeCycleStatesOperationCompleted, userState);
        }
        
        private void OnRollbackItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.RollbackItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.RollbackItemLifeCycleStatesCompleted(this, new RollbackItemLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/CommitRollbackItemLifeCycleSt" +
            "ates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void CommitRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            object[] results = this.Invoke("CommitRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginCommitRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CommitRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndCommitRollbackItemLifeCycleStates(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void CommitRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.CommitRollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <remarks/>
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
                this.CommitRollbackItemLifeCycleStatesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UndoRollbackItemLifeCycleSta" +
            "tes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UndoRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile) {
            object[] results = this.Invoke("UndoRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUndoRollbackItemLifeCycleStates(long[] itemMasterIds, bool includeItemsInSameFile, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UndoRollbackItemLifeCycleStates", new object[] {
                        itemMasterIds,
                        includeItemsInSameFile}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndUndoRollbackItemLifeCycleStates(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void UndoRollbackItemLifeCycleStatesAsync(long[] itemMasterIds, bool includeItemsInSameFile) {
            this.UndoRollbackItemLifeCycleStatesAsync(itemMasterIds, includeItemsInSameFile, null);
        }
        
        /// <remarks/>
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
                this.UndoRollbackItemLifeCycleStatesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetWatermarkByItemIdAndFileId" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Wmark GetWatermarkByItemIdAndFileId(long itemId, long fileId) {
            object[] results = this.Invoke("GetWatermarkByItemIdAndFileId", new object[] {
                        itemId,
                        fileId});
            return ((Wmark)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetWatermarkByItemIdAndFileId(long itemId, long fileId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetWatermarkByItemIdAndFileId", new object[] {
                        itemId,
                        fileId}, callback, asyncState);
        }
        
        /// <remarks/>
        public Wmark EndGetWatermarkByItemIdAndFileId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Wmark)(results[0]));
        }
        
        /// <remarks/>
        public void GetWatermarkByItemIdAndFileIdAsync(long itemId, long fileId) {
            this.GetWatermarkByItemIdAndFileIdAsync(itemId, fileId, null);
        }
        
        /// <remarks/>
        public void GetWatermarkByItemIdAndFileIdAsync(long itemId, long fileId, object userState) {
            if ((this.GetWatermarkByItemIdAndFileIdOperationCompleted == null)) {
                this.GetWatermarkByItemIdAndFileIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetWatermarkByItemIdAndFileIdOperationCompleted);
            }
            this.InvokeAsync("GetWatermarkByItemIdAndFileId", new object[] {
                        itemId,
                        fileId}, this.GetWatermarkByItemIdAndFileIdOperationCompleted, userState);
        }
        
        private void OnGetWatermarkByItemIdAndFileIdOperationCompleted(object arg) {
            if ((this.GetWatermarkByItemIdAndFileIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetWatermarkByItemIdAndFileIdCompleted(this, new GetWatermarkByItemIdAndFileIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemBOMFileAssociationsByD" +
            "ate", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemBOMFileAssoc[] GetItemBOMFileAssociationsByDate(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments) {
            object[] results = this.Invoke("GetItemBOMFileAssociationsByDate", new object[] {
                        parentItemMasterId,
                        bomType,
                        dateOfInterest,
                        includeAttachments});
            return ((ItemBOMFileAssoc[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetItemBOMFileAssociationsByDate(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemBOMFileAssociationsByDate", new object[] {
                        parentItemMasterId,
                        bomType,
                        dateOfInterest,
                        includeAttachments}, callback, asyncState);
        }
        
        /// <remarks/>
        public ItemBOMFileAssoc[] EndGetItemBOMFileAssociationsByDate(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemBOMFileAssoc[])(results[0]));
        }
        
        /// <remarks/>
        public void GetItemBOMFileAssociationsByDateAsync(long parentItemMasterId, BOMTyp bomType, System.DateTime dateOfInterest, bool includeAttachments) {
            this.GetItemBOMFileAssociationsByDateAsync(parentItemMasterId, bomType, dateOfInterest, includeAttachments, null);
        }
        
        /// <remarks/>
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
        
        private void OnGetItemBOMFileAssociationsByDateOperationCompleted(object arg) {
            if ((this.GetItemBOMFileAssociationsByDateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemBOMFileAssociationsByDateCompleted(this, new GetItemBOMFileAssociationsByDateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateWatermarkDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateWatermarkDefinitions(Wmark[] watermarkDefinitions) {
            object[] results = this.Invoke("UpdateWatermarkDefinitions", new object[] {
                        watermarkDefinitions});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateWatermarkDefinitions(Wmark[] watermarkDefinitions, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateWatermarkDefinitions", new object[] {
                        watermarkDefinitions}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndUpdateWatermarkDefinitions(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void UpdateWatermarkDefinitionsAsync(Wmark[] watermarkDefinitions) {
            this.UpdateWatermarkDefinitionsAsync(watermarkDefinitions, null);
        }
        
        /// <remarks/>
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
                this.UpdateWatermarkDefinitionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllWatermarks", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Wmark[] GetAllWatermarks() {
            object[] results = this.Invoke("GetAllWatermarks", new object[0]);
            return ((Wmark[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAllWatermarks(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllWatermarks", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public Wmark[] EndGetAllWatermarks(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Wmark[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllWatermarksAsync() {
            this.GetAllWatermarksAsync(null);
        }
        
        /// <remarks/>
        public void GetAllWatermarksAsync(object userState) {
            if ((this.GetAllWatermarksOperationCompleted == null)) {
                this.GetAllWatermarksOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllWatermarksOperationCompleted);
            }
            this.InvokeAsync("GetAllWatermarks", new object[0], this.GetAllWatermarksOperationCompleted, userState);
        }
    }
}

#pragma warning restore 1591
