#pragma warning disable 1591

namespace ProductstreamItemEditor.ItemSvc {
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;


    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {
        
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/PromoteFiles", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemsAndFiles PromoteFiles(long[] fileIds) {
            object[] results = this.Invoke("PromoteFiles", new object[] {
                        fileIds});
            return ((ItemsAndFiles)(results[0]));
        }
        
        public void PromoteFilesAsync(long[] fileIds) {
            this.PromoteFilesAsync(fileIds, null);
        }
        
        public void PromoteFilesAsync(long[] fileIds, object userState) {
            if ((this.PromoteFilesOperationCompleted == null)) {
                this.PromoteFilesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnPromoteFilesOperationCompleted);
            }
            this.InvokeAsync("PromoteFiles", new object[] {
                        fileIds}, this.PromoteFilesOperationCompleted, userState);
        }
        
        private void OnPromoteFilesOperationCompleted(object arg) {
            if ((this.PromoteFilesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.PromoteFilesCompleted(this, new PromoteFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateItemsFromFiles", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemsAndFiles UpdateItemsFromFiles(long[] itemRevisionIds) {
            object[] results = this.Invoke("UpdateItemsFromFiles", new object[] {
                        itemRevisionIds});
            return ((ItemsAndFiles)(results[0]));
        }
        
        public void UpdateItemsFromFilesAsync(long[] itemRevisionIds) {
            this.UpdateItemsFromFilesAsync(itemRevisionIds, null);
        }
        
        public void UpdateItemsFromFilesAsync(long[] itemRevisionIds, object userState) {
            if ((this.UpdateItemsFromFilesOperationCompleted == null)) {
                this.UpdateItemsFromFilesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemsFromFilesOperationCompleted);
            }
            this.InvokeAsync("UpdateItemsFromFiles", new object[] {
                        itemRevisionIds}, this.UpdateItemsFromFilesOperationCompleted, userState);
        }
        
        private void OnUpdateItemsFromFilesOperationCompleted(object arg) {
            if ((this.UpdateItemsFromFilesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateItemsFromFilesCompleted(this, new UpdateItemsFromFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UndoEditItems", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UndoEditItems(long[] itemIds) {
            this.Invoke("UndoEditItems", new object[] {
                        itemIds});
        }
        
        public void UndoEditItemsAsync(long[] itemIds) {
            this.UndoEditItemsAsync(itemIds, null);
        }
        
        public void UndoEditItemsAsync(long[] itemIds, object userState) {
            if ((this.UndoEditItemsOperationCompleted == null)) {
                this.UndoEditItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUndoEditItemsOperationCompleted);
            }
            this.InvokeAsync("UndoEditItems", new object[] {
                        itemIds}, this.UndoEditItemsOperationCompleted, userState);
        }
        
        private void OnUndoEditItemsOperationCompleted(object arg) {
            if ((this.UndoEditItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UndoEditItemsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemRevision", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item AddItemRevision(long itemTypeID) {
            object[] results = this.Invoke("AddItemRevision", new object[] {
                        itemTypeID});
            return ((Item)(results[0]));
        }
        
        public void AddItemRevisionAsync(long itemTypeID) {
            this.AddItemRevisionAsync(itemTypeID, null);
        }
        
        public void AddItemRevisionAsync(long itemTypeID, object userState) {
            if ((this.AddItemRevisionOperationCompleted == null)) {
                this.AddItemRevisionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemRevisionOperationCompleted);
            }
            this.InvokeAsync("AddItemRevision", new object[] {
                        itemTypeID}, this.AddItemRevisionOperationCompleted, userState);
        }
        
        private void OnAddItemRevisionOperationCompleted(object arg) {
            if ((this.AddItemRevisionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemRevisionCompleted(this, new AddItemRevisionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/EditItem", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item EditItem(long itemRevisionId) {
            object[] results = this.Invoke("EditItem", new object[] {
                        itemRevisionId});
            return ((Item)(results[0]));
        }
        
        public void EditItemAsync(long itemRevisionId) {
            this.EditItemAsync(itemRevisionId, null);
        }
        
        public void EditItemAsync(long itemRevisionId, object userState) {
            if ((this.EditItemOperationCompleted == null)) {
                this.EditItemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEditItemOperationCompleted);
            }
            this.InvokeAsync("EditItem", new object[] {
                        itemRevisionId}, this.EditItemOperationCompleted, userState);
        }
        
        private void OnEditItemOperationCompleted(object arg) {
            if ((this.EditItemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EditItemCompleted(this, new EditItemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/EditItems", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] EditItems(long[] itemRevisionIds) {
            object[] results = this.Invoke("EditItems", new object[] {
                        itemRevisionIds});
            return ((Item[])(results[0]));
        }
        
        public void EditItemsAsync(long[] itemRevisionIds) {
            this.EditItemsAsync(itemRevisionIds, null);
        }
        
        public void EditItemsAsync(long[] itemRevisionIds, object userState) {
            if ((this.EditItemsOperationCompleted == null)) {
                this.EditItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEditItemsOperationCompleted);
            }
            this.InvokeAsync("EditItems", new object[] {
                        itemRevisionIds}, this.EditItemsOperationCompleted, userState);
        }
        
        private void OnEditItemsOperationCompleted(object arg) {
            if ((this.EditItemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EditItemsCompleted(this, new EditItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllLifeCycleDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public LfCycDef[] GetAllLifeCycleDefinitions() {
            object[] results = this.Invoke("GetAllLifeCycleDefinitions", new object[0]);
            return ((LfCycDef[])(results[0]));
        }
        
        public void GetAllLifeCycleDefinitionsAsync() {
            this.GetAllLifeCycleDefinitionsAsync(null);
        }
        
        public void GetAllLifeCycleDefinitionsAsync(object userState) {
            if ((this.GetAllLifeCycleDefinitionsOperationCompleted == null)) {
                this.GetAllLifeCycleDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllLifeCycleDefinitionsOperationCompleted);
            }
            this.InvokeAsync("GetAllLifeCycleDefinitions", new object[0], this.GetAllLifeCycleDefinitionsOperationCompleted, userState);
        }
        
        private void OnGetAllLifeCycleDefinitionsOperationCompleted(object arg) {
            if ((this.GetAllLifeCycleDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllLifeCycleDefinitionsCompleted(this, new GetAllLifeCycleDefinitionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetLifeCycleDefinitionById", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public LfCycDef GetLifeCycleDefinitionById(long id) {
            object[] results = this.Invoke("GetLifeCycleDefinitionById", new object[] {
                        id});
            return ((LfCycDef)(results[0]));
        }
        
        public void GetLifeCycleDefinitionByIdAsync(long id) {
            this.GetLifeCycleDefinitionByIdAsync(id, null);
        }
        
        public void GetLifeCycleDefinitionByIdAsync(long id, object userState) {
            if ((this.GetLifeCycleDefinitionByIdOperationCompleted == null)) {
                this.GetLifeCycleDefinitionByIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLifeCycleDefinitionByIdOperationCompleted);
            }
            this.InvokeAsync("GetLifeCycleDefinitionById", new object[] {
                        id}, this.GetLifeCycleDefinitionByIdOperationCompleted, userState);
        }
        
        private void OnGetLifeCycleDefinitionByIdOperationCompleted(object arg) {
            if ((this.GetLifeCycleDefinitionByIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetLifeCycleDefinitionByIdCompleted(this, new GetLifeCycleDefinitionByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateLifeCycleDefinition", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateLifeCycleDefinition(LfCycDef def) {
            this.Invoke("UpdateLifeCycleDefinition", new object[] {
                        def});
        }
        
        public void UpdateLifeCycleDefinitionAsync(LfCycDef def) {
            this.UpdateLifeCycleDefinitionAsync(def, null);
        }
        
        public void UpdateLifeCycleDefinitionAsync(LfCycDef def, object userState) {
            if ((this.UpdateLifeCycleDefinitionOperationCompleted == null)) {
                this.UpdateLifeCycleDefinitionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleDefinitionOperationCompleted);
            }
            this.InvokeAsync("UpdateLifeCycleDefinition", new object[] {
                        def}, this.UpdateLifeCycleDefinitionOperationCompleted, userState);
        }
        
        private void OnUpdateLifeCycleDefinitionOperationCompleted(object arg) {
            if ((this.UpdateLifeCycleDefinitionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateLifeCycleDefinitionCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/SetLifeCycleTransitionAction", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void SetLifeCycleTransitionAction(long fromState, long toState, long action) {
            this.Invoke("SetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState,
                        action});
        }
        
        public void SetLifeCycleTransitionActionAsync(long fromState, long toState, long action) {
            this.SetLifeCycleTransitionActionAsync(fromState, toState, action, null);
        }
        
        public void SetLifeCycleTransitionActionAsync(long fromState, long toState, long action, object userState) {
            if ((this.SetLifeCycleTransitionActionOperationCompleted == null)) {
                this.SetLifeCycleTransitionActionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetLifeCycleTransitionActionOperationCompleted);
            }
            this.InvokeAsync("SetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState,
                        action}, this.SetLifeCycleTransitionActionOperationCompleted, userState);
        }
        
        private void OnSetLifeCycleTransitionActionOperationCompleted(object arg) {
            if ((this.SetLifeCycleTransitionActionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SetLifeCycleTransitionActionCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetLifeCycleTransitionAction", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public long GetLifeCycleTransitionAction(long fromState, long toState) {
            object[] results = this.Invoke("GetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState});
            return ((long)(results[0]));
        }
        
        public void GetLifeCycleTransitionActionAsync(long fromState, long toState) {
            this.GetLifeCycleTransitionActionAsync(fromState, toState, null);
        }
        
        public void GetLifeCycleTransitionActionAsync(long fromState, long toState, object userState) {
            if ((this.GetLifeCycleTransitionActionOperationCompleted == null)) {
                this.GetLifeCycleTransitionActionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLifeCycleTransitionActionOperationCompleted);
            }
            this.InvokeAsync("GetLifeCycleTransitionAction", new object[] {
                        fromState,
                        toState}, this.GetLifeCycleTransitionActionOperationCompleted, userState);
        }
        
        private void OnGetLifeCycleTransitionActionOperationCompleted(object arg) {
            if ((this.GetLifeCycleTransitionActionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetLifeCycleTransitionActionCompleted(this, new GetLifeCycleTransitionActionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAttachmentsByItemId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Attmt[] GetAttachmentsByItemId(long itemId) {
            object[] results = this.Invoke("GetAttachmentsByItemId", new object[] {
                        itemId});
            return ((Attmt[])(results[0]));
        }
        
        public void GetAttachmentsByItemIdAsync(long itemId) {
            this.GetAttachmentsByItemIdAsync(itemId, null);
        }
        
        public void GetAttachmentsByItemIdAsync(long itemId, object userState) {
            if ((this.GetAttachmentsByItemIdOperationCompleted == null)) {
                this.GetAttachmentsByItemIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAttachmentsByItemIdOperationCompleted);
            }
            this.InvokeAsync("GetAttachmentsByItemId", new object[] {
                        itemId}, this.GetAttachmentsByItemIdOperationCompleted, userState);
        }
        
        private void OnGetAttachmentsByItemIdOperationCompleted(object arg) {
            if ((this.GetAttachmentsByItemIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAttachmentsByItemIdCompleted(this, new GetAttachmentsByItemIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemFileAssociationsByItemId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemFileAssoc[] GetItemFileAssociationsByItemId(long itemId) {
            object[] results = this.Invoke("GetItemFileAssociationsByItemId", new object[] {
                        itemId});
            return ((ItemFileAssoc[])(results[0]));
        }
        
        public void GetItemFileAssociationsByItemIdAsync(long itemId) {
            this.GetItemFileAssociationsByItemIdAsync(itemId, null);
        }
        
        public void GetItemFileAssociationsByItemIdAsync(long itemId, object userState) {
            if ((this.GetItemFileAssociationsByItemIdOperationCompleted == null)) {
                this.GetItemFileAssociationsByItemIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemFileAssociationsByItemIdOperationCompleted);
            }
            this.InvokeAsync("GetItemFileAssociationsByItemId", new object[] {
                        itemId}, this.GetItemFileAssociationsByItemIdOperationCompleted, userState);
        }
        
        private void OnGetItemFileAssociationsByItemIdOperationCompleted(object arg) {
            if ((this.GetItemFileAssociationsByItemIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemFileAssociationsByItemIdCompleted(this, new GetItemFileAssociationsByItemIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemsByFileMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] GetItemsByFileMasterId(long FileMasterID) {
            object[] results = this.Invoke("GetItemsByFileMasterId", new object[] {
                        FileMasterID});
            return ((Item[])(results[0]));
        }
        
        public void GetItemsByFileMasterIdAsync(long FileMasterID) {
            this.GetItemsByFileMasterIdAsync(FileMasterID, null);
        }
        
        public void GetItemsByFileMasterIdAsync(long FileMasterID, object userState) {
            if ((this.GetItemsByFileMasterIdOperationCompleted == null)) {
                this.GetItemsByFileMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByFileMasterIdOperationCompleted);
            }
            this.InvokeAsync("GetItemsByFileMasterId", new object[] {
                        FileMasterID}, this.GetItemsByFileMasterIdOperationCompleted, userState);
        }
        
        private void OnGetItemsByFileMasterIdOperationCompleted(object arg) {
            if ((this.GetItemsByFileMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsByFileMasterIdCompleted(this, new GetItemsByFileMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemsByIds", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] GetItemsByIds(long[] itemIds) {
            object[] results = this.Invoke("GetItemsByIds", new object[] {
                        itemIds});
            return ((Item[])(results[0]));
        }
        
        public void GetItemsByIdsAsync(long[] itemIds) {
            this.GetItemsByIdsAsync(itemIds, null);
        }
        
        public void GetItemsByIdsAsync(long[] itemIds, object userState) {
            if ((this.GetItemsByIdsOperationCompleted == null)) {
                this.GetItemsByIdsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByIdsOperationCompleted);
            }
            this.InvokeAsync("GetItemsByIds", new object[] {
                        itemIds}, this.GetItemsByIdsOperationCompleted, userState);
        }
        
        private void OnGetItemsByIdsOperationCompleted(object arg) {
            if ((this.GetItemsByIdsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsByIdsCompleted(this, new GetItemsByIdsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllItemPropertyDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropDef[] GetAllItemPropertyDefinitions() {
            object[] results = this.Invoke("GetAllItemPropertyDefinitions", new object[0]);
            return ((PropDef[])(results[0]));
        }
        
        public void GetAllItemPropertyDefinitionsAsync() {
            this.GetAllItemPropertyDefinitionsAsync(null);
        }
        
        public void GetAllItemPropertyDefinitionsAsync(object userState) {
            if ((this.GetAllItemPropertyDefinitionsOperationCompleted == null)) {
                this.GetAllItemPropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllItemPropertyDefinitionsOperationCompleted);
            }
            this.InvokeAsync("GetAllItemPropertyDefinitions", new object[0], this.GetAllItemPropertyDefinitionsOperationCompleted, userState);
        }
        
        private void OnGetAllItemPropertyDefinitionsOperationCompleted(object arg) {
            if ((this.GetAllItemPropertyDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllItemPropertyDefinitionsCompleted(this, new GetAllItemPropertyDefinitionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateItemPropertyDefinition", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateItemPropertyDefinition(PropDef pd) {
            this.Invoke("UpdateItemPropertyDefinition", new object[] {
                        pd});
        }
        
        public void UpdateItemPropertyDefinitionAsync(PropDef pd) {
            this.UpdateItemPropertyDefinitionAsync(pd, null);
        }
        
        public void UpdateItemPropertyDefinitionAsync(PropDef pd, object userState) {
            if ((this.UpdateItemPropertyDefinitionOperationCompleted == null)) {
                this.UpdateItemPropertyDefinitionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemPropertyDefinitionOperationCompleted);
            }
            this.InvokeAsync("UpdateItemPropertyDefinition", new object[] {
                        pd}, this.UpdateItemPropertyDefinitionOperationCompleted, userState);
        }
    }
}

#pragma warning restore 1591
