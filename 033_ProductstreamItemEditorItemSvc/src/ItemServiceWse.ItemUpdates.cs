namespace ProductstreamItemEditor.ItemSvc {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Web.Services.Description;
    using System.Xml.Serialization;
    using Microsoft.Web.Services3;
    using Microsoft.Web.Services3.Messaging;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {

        /// <remarks/>
        public event GetAllDefaultPropertyConstraintsCompletedEventHandler GetAllDefaultPropertyConstraintsCompleted;

        /// <remarks/>
        public event GetPropertyConstraintsByItemTypeIdCompletedEventHandler GetPropertyConstraintsByItemTypeIdCompleted;

        /// <remarks/>
        public event AddPropertyConstraintCompletedEventHandler AddPropertyConstraintCompleted;

        /// <remarks/>
        public event UpdatePropertyConstraintCompletedEventHandler UpdatePropertyConstraintCompleted;

        /// <remarks/>
        public event DeletePropertyConstraintCompletedEventHandler DeletePropertyConstraintCompleted;

        /// <remarks/>
        public event GetPropertyConstraintFailuresByItemMasterIdsCompletedEventHandler GetPropertyConstraintFailuresByItemMasterIdsCompleted;

        /// <remarks/>
        public event GetRestrictLifeCycleStateChangeToChangeOrderCompletedEventHandler GetRestrictLifeCycleStateChangeToChangeOrderCompleted;

        /// <remarks/>
        public event SetRestrictLifeCycleStateChangeToChangeOrderCompletedEventHandler SetRestrictLifeCycleStateChangeToChangeOrderCompleted;
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItems", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateAndCommitItems(Item[] itemRevisions) {
            this.Invoke("UpdateAndCommitItems", new object[] {
                        itemRevisions});
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemsAsync(Item[] itemRevisions) {
            this.UpdateAndCommitItemsAsync(itemRevisions, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemBOM", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemBOM UpdateAndCommitItemBOM(long itemId, ItemAssoc[] firstLevelBOMLinks) {
            object[] results = this.Invoke("UpdateAndCommitItemBOM", new object[] {
                        itemId,
                        firstLevelBOMLinks});
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemBOMAsync(long itemId, ItemAssoc[] firstLevelBOMLinks) {
            this.UpdateAndCommitItemBOMAsync(itemId, firstLevelBOMLinks, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItem", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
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
        
        /// <remarks/>
        public void UpdateAndCommitItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            this.UpdateAndCommitItemAsync(rev, primary, secondary, stdComp, Attachments, UserDefinedProperties, activeInputs, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateItem", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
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
        
        /// <remarks/>
        public void UpdateItemAsync(Item rev, long primary, long[] secondary, long[] stdComp, Attmt[] Attachments, PropInst[] UserDefinedProperties, int activeInputs) {
            this.UpdateItemAsync(rev, primary, secondary, stdComp, Attachments, UserDefinedProperties, activeInputs, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/ReassignComponentsToDifferentItems" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] ReassignComponentsToDifferentItems(long[] sourceItemIds, long[] destIds) {
            object[] results = this.Invoke("ReassignComponentsToDifferentItems", new object[] {
                        sourceItemIds,
                        destIds});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void ReassignComponentsToDifferentItemsAsync(long[] sourceItemIds, long[] destIds) {
            this.ReassignComponentsToDifferentItemsAsync(sourceItemIds, destIds, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemDuplicateCandidates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemsAndDups GetItemDuplicateCandidates(long[] itemIds) {
            object[] results = this.Invoke("GetItemDuplicateCandidates", new object[] {
                        itemIds});
            return ((ItemsAndDups)(results[0]));
        }
        
        /// <remarks/>
        public void GetItemDuplicateCandidatesAsync(long[] itemIds) {
            this.GetItemDuplicateCandidatesAsync(itemIds, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteItems", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteItems(long[] itemMasterIds) {
            this.Invoke("DeleteItems", new object[] {
                        itemMasterIds});
        }
        
        /// <remarks/>
        public void DeleteItemsAsync(long[] itemMasterIds) {
            this.DeleteItemsAsync(itemMasterIds, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetNextRevisionNumbersByItemRevisio" +
            "nId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public string[] GetNextRevisionNumbersByItemRevisionId(long itemRevisionId) {
            object[] results = this.Invoke("GetNextRevisionNumbersByItemRevisionId", new object[] {
                        itemRevisionId});
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        public void GetNextRevisionNumbersByItemRevisionIdAsync(long itemRevisionId) {
            this.GetNextRevisionNumbersByItemRevisionIdAsync(itemRevisionId, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemRevisionNumber" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item UpdateAndCommitItemRevisionNumber(long itemRevisionId, string revisionNumber) {
            object[] results = this.Invoke("UpdateAndCommitItemRevisionNumber", new object[] {
                        itemRevisionId,
                        revisionNumber});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemRevisionNumberAsync(long itemRevisionId, string revisionNumber) {
            this.UpdateAndCommitItemRevisionNumberAsync(itemRevisionId, revisionNumber, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetLatestItemByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item GetLatestItemByItemMasterId(long itemMasterId) {
            object[] results = this.Invoke("GetLatestItemByItemMasterId", new object[] {
                        itemMasterId});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void GetLatestItemByItemMasterIdAsync(long itemMasterId) {
            this.GetLatestItemByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetLastestItemInRevisionByItemId" +
            "", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item GetLastestItemInRevisionByItemId(long itemId) {
            object[] results = this.Invoke("GetLastestItemInRevisionByItemId", new object[] {
                        itemId});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void GetLastestItemInRevisionByItemIdAsync(long itemId) {
            this.GetLastestItemInRevisionByItemIdAsync(itemId, null);
        }
        
        /// <remarks/>
        public void GetLastestItemInRevisionByItemIdAsync(long itemId, object userState) {
            if ((this.GetLastestItemInRevisionByItemIdOperationCompleted == null)) {
                this.GetLastestItemInRevisionByItemIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLastestItemInRevisionByItemIdOperationCompleted);
            }
            this.InvokeAsync("GetLastestItemInRevisionByItemId", new object[] {
                        itemId}, this.GetLastestItemInRevisionByItemIdOperationCompleted, userState);
        }
        
        private void OnGetLastestItemInRevisionByItemIdOperationCompleted(object arg) {
            if ((this.GetLastestItemInRevisionByItemIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetLastestItemInRevisionByItemIdCompleted(this, new GetLastestItemInRevisionByItemIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetLatestItemsByItemMasterIds", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] GetLatestItemsByItemMasterIds(long[] itemMasterIds) {
            object[] results = this.Invoke("GetLatestItemsByItemMasterIds", new object[] {
                        itemMasterIds});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetLatestItemsByItemMasterIdsAsync(long[] itemMasterIds) {
            this.GetLatestItemsByItemMasterIdsAsync(itemMasterIds, null);
        }
        
        /// <remarks/>
        public void GetLatestItemsByItemMasterIdsAsync(long[] itemMasterIds, object userState) {
            if ((this.GetLatestItemsByItemMasterIdsOperationCompleted == null)) {
                this.GetLatestItemsByItemMasterIdsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLatestItemsByItemMasterIdsOperationCompleted);
            }
            this.InvokeAsync("GetLatestItemsByItemMasterIds", new object[] {
                        itemMasterIds}, this.GetLatestItemsByItemMasterIdsOperationCompleted, userState);
        }
        
        private void OnGetLatestItemsByItemMasterIdsOperationCompleted(object arg) {
            if ((this.GetLatestItemsByItemMasterIdsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetLatestItemsByItemMasterIdsCompleted(this, new GetLatestItemsByItemMasterIdsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllLatestItems", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] GetAllLatestItems() {
            object[] results = this.Invoke("GetAllLatestItems", new object[0]);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllLatestItemsAsync() {
            this.GetAllLatestItemsAsync(null);
        }
        
        /// <remarks/>
        public void GetAllLatestItemsAsync(object userState) {
            if ((this.GetAllLatestItemsOperationCompleted == null)) {
                this.GetAllLatestItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllLatestItemsOperationCompleted);
            }
            this.InvokeAsync("GetAllLatestItems", new object[0], this.GetAllLatestItemsOperationCompleted, userState);
        }
        
        private void OnGetAllLatestItemsOperationCompleted(object arg) {
            if ((this.GetAllLatestItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllLatestItemsCompleted(this, new GetAllLatestItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
