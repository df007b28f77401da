#pragma warning disable 1591

namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Web.Services;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        public ItemBOM EndDeleteItemBOMAssociations(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemBOM)(results[0]));
        }
        
        public void DeleteItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, BOMViewEditOptions options) {
            this.DeleteItemBOMAssociationsAsync(parentItemID, childItemIDs, options, null);
        }
        
        public void DeleteItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, BOMViewEditOptions options, object userState) {
            if ((this.DeleteItemBOMAssociationsOperationCompleted == null)) {
                this.DeleteItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemBOMAssociationsOperationCompleted);
            }
            this.InvokeAsync("DeleteItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        options}, this.DeleteItemBOMAssociationsOperationCompleted, userState);
        }
        
        private void OnDeleteItemBOMAssociationsOperationCompleted(object arg) {
            if ((this.DeleteItemBOMAssociationsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteItemBOMAssociationsCompleted(this, new DeleteItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllItemPropertyDefinitionsE" +
            "xtended", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDef[] GetAllItemPropertyDefinitionsExtended() {
            object[] results = this.Invoke("GetAllItemPropertyDefinitionsExtended", new object[0]);
            return ((PropDef[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllItemPropertyDefinitionsExtended(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllItemPropertyDefinitionsExtended", new object[0], callback, asyncState);
        }
        
        public PropDef[] EndGetAllItemPropertyDefinitionsExtended(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropDef[])(results[0]));
        }
        
        public void GetAllItemPropertyDefinitionsExtendedAsync() {
            this.GetAllItemPropertyDefinitionsExtendedAsync(null);
        }
        
        public void GetAllItemPropertyDefinitionsExtendedAsync(object userState) {
            if ((this.GetAllItemPropertyDefinitionsExtendedOperationCompleted == null)) {
                this.GetAllItemPropertyDefinitionsExtendedOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllItemPropertyDefinitionsExtendedOperationCompleted);
            }
            this.InvokeAsync("GetAllItemPropertyDefinitionsExtended", new object[0], this.GetAllItemPropertyDefinitionsExtendedOperationCompleted, userState);
        }
        
        private void OnGetAllItemPropertyDefinitionsExtendedOperationCompleted(object arg) {
            if ((this.GetAllItemPropertyDefinitionsExtendedCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllItemPropertyDefinitionsExtendedCompleted(this, new GetAllItemPropertyDefinitionsExtendedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemProperties", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropInst[] GetItemProperties(long[] itemIds, long[] propertyDefIDs) {
            object[] results = this.Invoke("GetItemProperties", new object[] {
                        itemIds,
                        propertyDefIDs});
            return ((PropInst[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetItemProperties(long[] itemIds, long[] propertyDefIDs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemProperties", new object[] {
                        itemIds,
                        propertyDefIDs}, callback, asyncState);
        }
        
        public PropInst[] EndGetItemProperties(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropInst[])(results[0]));
        }
        
        public void GetItemPropertiesAsync(long[] itemIds, long[] propertyDefIDs) {
            this.GetItemPropertiesAsync(itemIds, propertyDefIDs, null);
        }
        
        public void GetItemPropertiesAsync(long[] itemIds, long[] propertyDefIDs, object userState) {
            if ((this.GetItemPropertiesOperationCompleted == null)) {
                this.GetItemPropertiesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemPropertiesOperationCompleted);
            }
            this.InvokeAsync("GetItemProperties", new object[] {
                        itemIds,
                        propertyDefIDs}, this.GetItemPropertiesOperationCompleted, userState);
        }
        
        private void OnGetItemPropertiesOperationCompleted(object arg) {
            if ((this.GetItemPropertiesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemPropertiesCompleted(this, new GetItemPropertiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/FindItemRevisionsBySearchCond" +
            "itions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] FindItemRevisionsBySearchConditions(SrchCond[] searchConditions, bool bRequestLatestOnly) {
            object[] results = this.Invoke("FindItemRevisionsBySearchConditions", new object[] {
                        searchConditions,
                        bRequestLatestOnly});
            return ((Item[])(results[0]));
        }
        
        public System.IAsyncResult BeginFindItemRevisionsBySearchConditions(SrchCond[] searchConditions, bool bRequestLatestOnly, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("FindItemRevisionsBySearchConditions", new object[] {
                        searchConditions,
                        bRequestLatestOnly}, callback, asyncState);
        }
        
        public Item[] EndFindItemRevisionsBySearchConditions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        public void FindItemRevisionsBySearchConditionsAsync(SrchCond[] searchConditions, bool bRequestLatestOnly) {
            this.FindItemRevisionsBySearchConditionsAsync(searchConditions, bRequestLatestOnly, null);
        }
        
        public void FindItemRevisionsBySearchConditionsAsync(SrchCond[] searchConditions, bool bRequestLatestOnly, object userState) {
            if ((this.FindItemRevisionsBySearchConditionsOperationCompleted == null)) {
                this.FindItemRevisionsBySearchConditionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnFindItemRevisionsBySearchConditionsOperationCompleted);
            }
            this.InvokeAsync("FindItemRevisionsBySearchConditions", new object[] {
                        searchConditions,
                        bRequestLatestOnly}, this.FindItemRevisionsBySearchConditionsOperationCompleted, userState);
        }
        
        private void OnFindItemRevisionsBySearchConditionsOperationCompleted(object arg) {
            if ((this.FindItemRevisionsBySearchConditionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.FindItemRevisionsBySearchConditionsCompleted(this, new FindItemRevisionsBySearchConditionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllReferenceDesignatorPropertyD" +
            "efinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDef[] GetAllReferenceDesignatorPropertyDefinitions() {
            object[] results = this.Invoke("GetAllReferenceDesignatorPropertyDefinitions", new object[0]);
            return ((PropDef[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllReferenceDesignatorPropertyDefinitions(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllReferenceDesignatorPropertyDefinitions", new object[0], callback, asyncState);
        }
        
        public PropDef[] EndGetAllReferenceDesignatorPropertyDefinitions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropDef[])(results[0]));
        }
        
        public void GetAllReferenceDesignatorPropertyDefinitionsAsync() {
            this.GetAllReferenceDesignatorPropertyDefinitionsAsync(null);
        }
        
        public void GetAllReferenceDesignatorPropertyDefinitionsAsync(object userState) {
            if ((this.GetAllReferenceDesignatorPropertyDefinitionsOperationCompleted == null)) {
                this.GetAllReferenceDesignatorPropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllReferenceDesignatorPropertyDefinitionsOperationCompleted);
            }
            this.InvokeAsync("GetAllReferenceDesignatorPropertyDefinitions", new object[0], this.GetAllReferenceDesignatorPropertyDefinitionsOperationCompleted, userState);
        }
        
        private void OnGetAllReferenceDesignatorPropertyDefinitionsOperationCompleted(object arg) {
            if ((this.GetAllReferenceDesignatorPropertyDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllReferenceDesignatorPropertyDefinitionsCompleted(this, new GetAllReferenceDesignatorPropertyDefinitionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetReferenceDesignatorPropertie" +
            "s", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropInst[] GetReferenceDesignatorProperties(long[] itemRefDesIds, long[] propertyDefIDs) {
            object[] results = this.Invoke("GetReferenceDesignatorProperties", new object[] {
                        itemRefDesIds,
                        propertyDefIDs});
            return ((PropInst[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetReferenceDesignatorProperties(long[] itemRefDesIds, long[] propertyDefIDs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetReferenceDesignatorProperties", new object[] {
                        itemRefDesIds,
                        propertyDefIDs}, callback, asyncState);
        }
        
        public PropInst[] EndGetReferenceDesignatorProperties(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PropInst[])(results[0]));
        }
        
        public void GetReferenceDesignatorPropertiesAsync(long[] itemRefDesIds, long[] propertyDefIDs) {
            this.GetReferenceDesignatorPropertiesAsync(itemRefDesIds, propertyDefIDs, null);
        }
        
        public void GetReferenceDesignatorPropertiesAsync(long[] itemRefDesIds, long[] propertyDefIDs, object userState) {
            if ((this.GetReferenceDesignatorPropertiesOperationCompleted == null)) {
                this.GetReferenceDesignatorPropertiesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetReferenceDesignatorPropertiesOperationCompleted);
            }
            this.InvokeAsync("GetReferenceDesignatorProperties", new object[] {
                        itemRefDesIds,
                        propertyDefIDs}, this.GetReferenceDesignatorPropertiesOperationCompleted, userState);
        }
        
        private void OnGetReferenceDesignatorPropertiesOperationCompleted(object arg) {
            if ((this.GetReferenceDesignatorPropertiesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetReferenceDesignatorPropertiesCompleted(this, new GetReferenceDesignatorPropertiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/PromoteFiles", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemsAndFiles PromoteFiles(long[] fileIds) {
            object[] results = this.Invoke("PromoteFiles", new object[] {
                        fileIds});
            return ((ItemsAndFiles)(results[0]));
        }
        
        public System.IAsyncResult BeginPromoteFiles(long[] fileIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("PromoteFiles", new object[] {
                        fileIds}, callback, asyncState);
        }
        
        public ItemsAndFiles EndPromoteFiles(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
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
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateItemsFromFiles", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemsAndFiles UpdateItemsFromFiles(long[] itemRevisionIds) {
            object[] results = this.Invoke("UpdateItemsFromFiles", new object[] {
                        itemRevisionIds});
            return ((ItemsAndFiles)(results[0]));
        }
        
        public System.IAsyncResult BeginUpdateItemsFromFiles(long[] itemRevisionIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateItemsFromFiles", new object[] {
                        itemRevisionIds}, callback, asyncState);
        }
        
        public ItemsAndFiles EndUpdateItemsFromFiles(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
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
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UndoEditItems", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UndoEditItems(long[] itemIds) {
            this.Invoke("UndoEditItems", new object[] {
                        itemIds});
        }
        
        public System.IAsyncResult BeginUndoEditItems(long[] itemIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UndoEditItems", new object[] {
                        itemIds}, callback, asyncState);
        }
        
        public void EndUndoEditItems(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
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
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddItemRevision", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item AddItemRevision(long itemTypeID) {
            object[] results = this.Invoke("AddItemRevision", new object[] {
                        itemTypeID});
            return ((Item)(results[0]));
        }
        
        public System.IAsyncResult BeginAddItemRevision(long itemTypeID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemRevision", new object[] {
                        itemTypeID}, callback, asyncState);
        }
        
        public Item EndAddItemRevision(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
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
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/EditItem", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item EditItem(long itemRevisionId) {
            object[] results = this.Invoke("EditItem", new object[] {
                        itemRevisionId});
            return ((Item)(results[0]));
        }
        
        public System.IAsyncResult BeginEditItem(long itemRevisionId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("EditItem", new object[] {
                        itemRevisionId}, callback, asyncState);
        }
        
        public Item EndEditItem(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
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
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/EditItems", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] EditItems(long[] itemRevisionIds) {
            object[] results = this.Invoke("EditItems", new object[] {
                        itemRevisionIds});
            return ((Item[])(results[0]));
        }
        
        public System.IAsyncResult BeginEditItems(long[] itemRevisionIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("EditItems", new object[] {
                        itemRevisionIds}, callback, asyncState);
        }
        
        public Item[] EndEditItems(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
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
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllLifeCycleDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public LfCycDef[] GetAllLifeCycleDefinitions() {
            object[] results = this.Invoke("GetAllLifeCycleDefinitions", new object[0]);
            return ((LfCycDef[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllLifeCycleDefinitions(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllLifeCycleDefinitions", new object[0], callback, asyncState);
        }
        
        public LfCycDef[] EndGetAllLifeCycleDefinitions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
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
        
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetLifeCycleDefinitionById", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public LfCycDef GetLifeCycleDefinitionById(long id) {
            object[] results = this.Invoke("GetLifeCycleDefinitionById", new object[] {
                        id});
            return ((LfCycDef)(results[0]));
        }
        
        public System.IAsyncResult BeginGetLifeCycleDefinitionById(long id, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetLifeCycleDefinitionById", new object[] {
                        id}, callback, asyncState);
        }
        
        public LfCycDef EndGetLifeCycleDefinitionById(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((LfCycDef)(results[0]));
        }
    }
}

#pragma warning restore 1591
