#pragma warning disable 1591

namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        public event GetAllPropertyConstraintsCompletedEventHandler GetAllPropertyConstraintsCompleted;
        
        public event GetAllDefaultPropertyConstraintsCompletedEventHandler GetAllDefaultPropertyConstraintsCompleted;
        
        public event GetPropertyConstraintsByItemTypeIdCompletedEventHandler GetPropertyConstraintsByItemTypeIdCompleted;
        
        public event AddPropertyConstraintCompletedEventHandler AddPropertyConstraintCompleted;
        
        public event UpdatePropertyConstraintCompletedEventHandler UpdatePropertyConstraintCompleted;
        
        public event DeletePropertyConstraintCompletedEventHandler DeletePropertyConstraintCompleted;
        
        public event GetPropertyConstraintFailuresByItemMasterIdsCompletedEventHandler GetPropertyConstraintFailuresByItemMasterIdsCompleted;
        
        public event GetRestrictLifeCycleStateChangeToChangeOrderCompletedEventHandler GetRestrictLifeCycleStateChangeToChangeOrderCompleted;
        
        public event SetRestrictLifeCycleStateChangeToChangeOrderCompletedEventHandler SetRestrictLifeCycleStateChangeToChangeOrderCompleted;
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAndCommitItems", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateAndCommitItems(Item[] itemRevisions) {
            this.Invoke("UpdateAndCommitItems", new object[] {
                        itemRevisions});
        }
        
        public System.IAsyncResult BeginUpdateAndCommitItems(Item[] itemRevisions, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItems", new object[] {
                        itemRevisions}, callback, asyncState);
        }
        
        public void EndUpdateAndCommitItems(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void UpdateAndCommitItemsAsync(Item[] itemRevisions) {
            this.UpdateAndCommitItemsAsync(itemRevisions, null);
        }
        
        public void UpdateAndCommitItemsAsync(Item[] itemRevisions, object userState) {
            if ((this.UpdateAndCommitItemsOperationCompleted == null)) {
                this.UpdateAndCommitItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemsOperationCompleted);
            }
            this.InvokeAsync("UpdateAndCommitItems", new object[] {
                        itemRevisions}, this.UpdateAndCommitItemsOperationCompleted, userState);
        }
        
        private void OnUpdateAndCommitItemsOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAndCommitItemBOM", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemBOM UpdateAndCommitItemBOM(long itemId, ItemAssoc[] firstLevelBOMLinks) {
            object[] results = this.Invoke("UpdateAndCommitItemBOM", new object[] {
                        itemId,
                        firstLevelBOMLinks});
            return ((ItemBOM)(results[0]));
        }
        
        public System.IAsyncResult BeginUpdateAndCommitItemBOM(long itemId, ItemAssoc[] firstLevelBOMLinks, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItemBOM", new object[] {
                        itemId,
                        firstLevelBOMLinks}, callback, asyncState);
        }
        
        public ItemBOM EndUpdateAndCommitItemBOM(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemBOM)(results[0]));
        }
        
        public void UpdateAndCommitItemBOMAsync(long itemId, ItemAssoc[] firstLevelBOMLinks) {
            this.UpdateAndCommitItemBOMAsync(itemId, firstLevelBOMLinks, null);
        }
        
        public void UpdateAndCommitItemBOMAsync(long itemId, ItemAssoc[] firstLevelBOMLinks, object userState) {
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
                this.UpdateAndCommitItemBOMCompleted(this, new UpdateAndCommitItemBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAndCommitItem", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item UpdateAndCommitItem(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            object[] results = this.Invoke("UpdateAndCommitItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs});
            return ((Item)(results[0]));
        }
        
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
            return ((Item)(results[0]));
        }
        
        public void UpdateAndCommitItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            this.UpdateAndCommitItemAsync(rev, primary, secondary, stdComp, Attachments, UserDefinedProperties, activeInputs, null);
        }
        
        public void UpdateAndCommitItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, object userState) {
            if ((this.UpdateAndCommitItemOperationCompleted == null)) {
                this.UpdateAndCommitItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemOperationCompleted);
            }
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
                this.UpdateAndCommitItemCompleted(this, new UpdateAndCommitItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateItem", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item UpdateItem(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, out PropConstrFailure[] failures) {
            object[] results = this.Invoke("UpdateItem", new object[] {
                        rev,
                        primary,
                        secondary,
                        stdComp,
                        Attachments,
                        UserDefinedProperties,
                        activeInputs});
            failures = ((PropConstrFailure[])(results[1]));
            return ((Item)(results[0]));
        }
        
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
            failures = ((PropConstrFailure[])(results[1]));
            return ((Item)(results[0]));
        }
        
        public void UpdateItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            this.UpdateItemAsync(rev, primary, secondary, stdComp, Attachments, UserDefinedProperties, activeInputs, null);
        }
        
        public void UpdateItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs, object userState) {
            if ((this.UpdateItemOperationCompleted == null)) {
                this.UpdateItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemOperationCompleted);
            }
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
                this.UpdateItemCompleted(this, new UpdateItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/ReassignComponentsToDifferentIte" +
            "ms", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] ReassignComponentsToDifferentItems(long[] sourceItemIds, long[] destIds) {
            object[] results = this.Invoke("ReassignComponentsToDifferentItems", new object[] {
                        sourceItemIds,
                        destIds});
            return ((Item[])(results[0]));
        }
        
        public System.IAsyncResult BeginReassignComponentsToDifferentItems(long[] sourceItemIds, long[] destIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ReassignComponentsToDifferentItems", new object[] {
                        sourceItemIds,
                        destIds}, callback, asyncState);
        }
        
        public Item[] EndReassignComponentsToDifferentItems(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        public void ReassignComponentsToDifferentItemsAsync(long[] sourceItemIds, long[] destIds) {
            this.ReassignComponentsToDifferentItemsAsync(sourceItemIds, destIds, null);
        }
        
        public void ReassignComponentsToDifferentItemsAsync(long[] sourceItemIds, long[] destIds, object userState) {
            if ((this.ReassignComponentsToDifferentItemsOperationCompleted == null)) {
                this.ReassignComponentsToDifferentItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnReassignComponentsToDifferentItemsOperationCompleted);
            }
            this.InvokeAsync("ReassignComponentsToDifferentItems", new object[] {
                        sourceItemIds,
                        destIds}, this.ReassignComponentsToDifferentItemsOperationCompleted, userState);
        }
        
        private void OnReassignComponentsToDifferentItemsOperationCompleted(object arg) {
            if ((this.ReassignComponentsToDifferentItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ReassignComponentsToDifferentItemsCompleted(this, new ReassignComponentsToDifferentItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemDuplicateCandidates", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemsAndDups GetItemDuplicateCandidates(long[] itemIds) {
            object[] results = this.Invoke("GetItemDuplicateCandidates", new object[] {
                        itemIds});
            return ((ItemsAndDups)(results[0]));
        }
        
        public System.IAsyncResult BeginGetItemDuplicateCandidates(long[] itemIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemDuplicateCandidates", new object[] {
                        itemIds}, callback, asyncState);
        }
        
        public ItemsAndDups EndGetItemDuplicateCandidates(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemsAndDups)(results[0]));
        }
        
        public void GetItemDuplicateCandidatesAsync(long[] itemIds) {
            this.GetItemDuplicateCandidatesAsync(itemIds, null);
        }
        
        public void GetItemDuplicateCandidatesAsync(long[] itemIds, object userState) {
            if ((this.GetItemDuplicateCandidatesOperationCompleted == null)) {
                this.GetItemDuplicateCandidatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemDuplicateCandidatesOperationCompleted);
            }
            this.InvokeAsync("GetItemDuplicateCandidates", new object[] {
                        itemIds}, this.GetItemDuplicateCandidatesOperationCompleted, userState);
        }
        
        private void OnGetItemDuplicateCandidatesOperationCompleted(object arg) {
            if ((this.GetItemDuplicateCandidatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemDuplicateCandidatesCompleted(this, new GetItemDuplicateCandidatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteItems", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteItems(long[] itemMasterIds) {
            this.Invoke("DeleteItems", new object[] {
                        itemMasterIds});
        }
        
        public System.IAsyncResult BeginDeleteItems(long[] itemMasterIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteItems", new object[] {
                        itemMasterIds}, callback, asyncState);
        }
        
        public void EndDeleteItems(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void DeleteItemsAsync(long[] itemMasterIds) {
            this.DeleteItemsAsync(itemMasterIds, null);
        }
        
        public void DeleteItemsAsync(long[] itemMasterIds, object userState) {
            if ((this.DeleteItemsOperationCompleted == null)) {
                this.DeleteItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemsOperationCompleted);
            }
            this.InvokeAsync("DeleteItems", new object[] {
                        itemMasterIds}, this.DeleteItemsOperationCompleted, userState);
        }
        
        private void OnDeleteItemsOperationCompleted(object arg) {
            if ((this.DeleteItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteItemsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetNextRevisionNumbersByItemRev" +
            "isionId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public string[] GetNextRevisionNumbersByItemRevisionId(long itemRevisionId) {
            object[] results = this.Invoke("GetNextRevisionNumbersByItemRevisionId", new object[] {
                        itemRevisionId});
            return ((string[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetNextRevisionNumbersByItemRevisionId(long itemRevisionId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetNextRevisionNumbersByItemRevisionId", new object[] {
                        itemRevisionId}, callback, asyncState);
        }
        
        public string[] EndGetNextRevisionNumbersByItemRevisionId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string[])(results[0]));
        }
        
        public void GetNextRevisionNumbersByItemRevisionIdAsync(long itemRevisionId) {
            this.GetNextRevisionNumbersByItemRevisionIdAsync(itemRevisionId, null);
        }
        
        public void GetNextRevisionNumbersByItemRevisionIdAsync(long itemRevisionId, object userState) {
            if ((this.GetNextRevisionNumbersByItemRevisionIdOperationCompleted == null)) {
                this.GetNextRevisionNumbersByItemRevisionIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetNextRevisionNumbersByItemRevisionIdOperationCompleted);
            }
            this.InvokeAsync("GetNextRevisionNumbersByItemRevisionId", new object[] {
                        itemRevisionId}, this.GetNextRevisionNumbersByItemRevisionIdOperationCompleted, userState);
        }
        
        private void OnGetNextRevisionNumbersByItemRevisionIdOperationCompleted(object arg) {
            if ((this.GetNextRevisionNumbersByItemRevisionIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetNextRevisionNumbersByItemRevisionIdCompleted(this, new GetNextRevisionNumbersByItemRevisionIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAndCommitItemRevisionNumbe" +
            "r", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item UpdateAndCommitItemRevisionNumber(long itemRevisionId, string revisionNumber) {
            object[] results = this.Invoke("UpdateAndCommitItemRevisionNumber", new object[] {
                        itemRevisionId,
                        revisionNumber});
            return ((Item)(results[0]));
        }
        
        public System.IAsyncResult BeginUpdateAndCommitItemRevisionNumber(long itemRevisionId, string revisionNumber, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItemRevisionNumber", new object[] {
                        itemRevisionId,
                        revisionNumber}, callback, asyncState);
        }
        
        public Item EndUpdateAndCommitItemRevisionNumber(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        public void UpdateAndCommitItemRevisionNumberAsync(long itemRevisionId, string revisionNumber) {
            this.UpdateAndCommitItemRevisionNumberAsync(itemRevisionId, revisionNumber, null);
        }
        
        public void UpdateAndCommitItemRevisionNumberAsync(long itemRevisionId, string revisionNumber, object userState) {
            if ((this.UpdateAndCommitItemRevisionNumberOperationCompleted == null)) {
                this.UpdateAndCommitItemRevisionNumberOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemRevisionNumberOperationCompleted);
            }
            this.InvokeAsync("UpdateAndCommitItemRevisionNumber", new object[] {
                        itemRevisionId,
                        revisionNumber}, this.UpdateAndCommitItemRevisionNumberOperationCompleted, userState);
        }
        
        private void OnUpdateAndCommitItemRevisionNumberOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemRevisionNumberCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemRevisionNumberCompleted(this, new UpdateAndCommitItemRevisionNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetLatestItemByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item GetLatestItemByItemMasterId(long itemMasterId) {
            object[] results = this.Invoke("GetLatestItemByItemMasterId", new object[] {
                        itemMasterId});
            return ((Item)(results[0]));
        }
        
        public System.IAsyncResult BeginGetLatestItemByItemMasterId(long itemMasterId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetLatestItemByItemMasterId", new object[] {
                        itemMasterId}, callback, asyncState);
        }
        
        public Item EndGetLatestItemByItemMasterId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        public void GetLatestItemByItemMasterIdAsync(long itemMasterId) {
            this.GetLatestItemByItemMasterIdAsync(itemMasterId, null);
        }
        
        public void GetLatestItemByItemMasterIdAsync(long itemMasterId, object userState) {
            if ((this.GetLatestItemByItemMasterIdOperationCompleted == null)) {
                this.GetLatestItemByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLatestItemByItemMasterIdOperationCompleted);
            }
            this.InvokeAsync("GetLatestItemByItemMasterId", new object[] {
                        itemMasterId}, this.GetLatestItemByItemMasterIdOperationCompleted, userState);
        }
        
        private void OnGetLatestItemByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetLatestItemByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetLatestItemByItemMasterIdCompleted(this, new GetLatestItemByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
#pragma warning restore 1591
