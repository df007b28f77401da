namespace ProductstreamItemEditor.ItemSvc {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using Microsoft.Web.Services3;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemsByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] GetItemsByItemMasterId(long itemMasterId) {
            object[] results = this.Invoke("GetItemsByItemMasterId", new object[] {
                        itemMasterId});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void GetItemsByItemMasterIdAsync(long itemMasterId) {
            this.GetItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
        public void GetItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            if ((this.GetItemsByItemMasterIdOperationCompleted == null)) {
                this.GetItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByItemMasterIdOperationCompleted);
            }
            this.InvokeAsync("GetItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetItemsByItemMasterIdOperationCompleted, userState);
        }
        
        private void OnGetItemsByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetItemsByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsByItemMasterIdCompleted(this, new GetItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllBOMStructures", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public BOMStruct[] GetAllBOMStructures() {
            object[] results = this.Invoke("GetAllBOMStructures", new object[0]);
            return ((BOMStruct[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllBOMStructuresAsync() {
            this.GetAllBOMStructuresAsync(null);
        }
        
        /// <remarks/>
        public void GetAllBOMStructuresAsync(object userState) {
            if ((this.GetAllBOMStructuresOperationCompleted == null)) {
                this.GetAllBOMStructuresOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllBOMStructuresOperationCompleted);
            }
            this.InvokeAsync("GetAllBOMStructures", new object[0], this.GetAllBOMStructuresOperationCompleted, userState);
        }
        
        private void OnGetAllBOMStructuresOperationCompleted(object arg) {
            if ((this.GetAllBOMStructuresCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllBOMStructuresCompleted(this, new GetAllBOMStructuresCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/CompareItemBOMs", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemBOMAndDiff CompareItemBOMs(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs) {
            object[] results = this.Invoke("CompareItemBOMs", new object[] {
                        primaryItemID,
                        secondaryItemID,
                        primaryDate,
                        secondaryDate,
                        primaryType,
                        secondaryType,
                        options,
                        propertyDefIDs});
            return ((ItemBOMAndDiff)(results[0]));
        }
        
        /// <remarks/>
        public void CompareItemBOMsAsync(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs) {
            this.CompareItemBOMsAsync(primaryItemID, secondaryItemID, primaryDate, secondaryDate, primaryType, secondaryType, options, propertyDefIDs, null);
        }
        
        /// <remarks/>
        public void CompareItemBOMsAsync(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs, object userState) {
            if ((this.CompareItemBOMsOperationCompleted == null)) {
                this.CompareItemBOMsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCompareItemBOMsOperationCompleted);
            }
            this.InvokeAsync("CompareItemBOMs", new object[] {
                        primaryItemID,
                        secondaryItemID,
                        primaryDate,
                        secondaryDate,
                        primaryType,
                        secondaryType,
                        options,
                        propertyDefIDs}, this.CompareItemBOMsOperationCompleted, userState);
        }
        
        private void OnCompareItemBOMsOperationCompleted(object arg) {
            if ((this.CompareItemBOMsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CompareItemBOMsCompleted(this, new CompareItemBOMsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetReleasedItemsByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ReleasedItems GetReleasedItemsByItemMasterId(long itemMasterId) {
            object[] results = this.Invoke("GetReleasedItemsByItemMasterId", new object[] {
                        itemMasterId});
            return ((ReleasedItems)(results[0]));
        }
        
        /// <remarks/>
        public void GetReleasedItemsByItemMasterIdAsync(long itemMasterId) {
            this.GetReleasedItemsByItemMasterIdAsync(itemMasterId, null);
        }
        
        /// <remarks/>
        public void GetReleasedItemsByItemMasterIdAsync(long itemMasterId, object userState) {
            if ((this.GetReleasedItemsByItemMasterIdOperationCompleted == null)) {
                this.GetReleasedItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetReleasedItemsByItemMasterIdOperationCompleted);
            }
            this.InvokeAsync("GetReleasedItemsByItemMasterId", new object[] {
                        itemMasterId}, this.GetReleasedItemsByItemMasterIdOperationCompleted, userState);
        }
        
        private void OnGetReleasedItemsByItemMasterIdOperationCompleted(object arg) {
            if ((this.GetReleasedItemsByItemMasterIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetReleasedItemsByItemMasterIdCompleted(this, new GetReleasedItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemBOMByDate", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemBOM GetItemBOMByDate(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options) {
            object[] results = this.Invoke("GetItemBOMByDate", new object[] {
                        itemMasterId,
                        dateOfInterest,
                        type,
                        options});
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void GetItemBOMByDateAsync(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options) {
            this.GetItemBOMByDateAsync(itemMasterId, dateOfInterest, type, options, null);
        }
        
        /// <remarks/>
        public void GetItemBOMByDateAsync(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options, object userState) {
            if ((this.GetItemBOMByDateOperationCompleted == null)) {
                this.GetItemBOMByDateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemBOMByDateOperationCompleted);
            }
            this.InvokeAsync("GetItemBOMByDate", new object[] {
                        itemMasterId,
                        dateOfInterest,
                        type,
                        options}, this.GetItemBOMByDateOperationCompleted, userState);
        }
        
        private void OnGetItemBOMByDateOperationCompleted(object arg) {
            if ((this.GetItemBOMByDateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemBOMByDateCompleted(this, new GetItemBOMByDateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM AddItemBOMAssociations(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            object[] results = this.Invoke("AddItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        quantities,
                        isStatic,
                        options});
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void AddItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            this.AddItemBOMAssociationsAsync(parentItemID, childItemIDs, quantities, isStatic, options, null);
        }
        
        /// <remarks/>
        public void AddItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options, object userState) {
            if ((this.AddItemBOMAssociationsOperationCompleted == null)) {
                this.AddItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemBOMAssociationsOperationCompleted);
            }
            this.InvokeAsync("AddItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        quantities,
                        isStatic,
                        options}, this.AddItemBOMAssociationsOperationCompleted, userState);
        }
        
        private void OnAddItemBOMAssociationsOperationCompleted(object arg) {
            if ((this.AddItemBOMAssociationsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemBOMAssociationsCompleted(this, new AddItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM UpdateItemBOMAssociations(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            object[] results = this.Invoke("UpdateItemBOMAssociations", new object[] {
                        parentItemId,
                        childItemIds,
                        quantities,
                        isStatic,
                        options});
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void UpdateItemBOMAssociationsAsync(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
            this.UpdateItemBOMAssociationsAsync(parentItemId, childItemIds, quantities, isStatic, options, null);
        }
        
        /// <remarks/>
        public void UpdateItemBOMAssociationsAsync(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options, object userState) {
            if ((this.UpdateItemBOMAssociationsOperationCompleted == null)) {
                this.UpdateItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemBOMAssociationsOperationCompleted);
            }
            this.InvokeAsync("UpdateItemBOMAssociations", new object[] {
                        parentItemId,
                        childItemIds,
                        quantities,
                        isStatic,
                        options}, this.UpdateItemBOMAssociationsOperationCompleted, userState);
        }
        
        private void OnUpdateItemBOMAssociationsOperationCompleted(object arg) {
            if ((this.UpdateItemBOMAssociationsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateItemBOMAssociationsCompleted(this, new UpdateItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/ReorderItemBOM", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM ReorderItemBOM(long parentItemId, long[] childItemIds, BOMViewEditOptions options) {
            object[] results = this.Invoke("ReorderItemBOM", new object[] {
                        parentItemId,
                        childItemIds,
                        options});
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void ReorderItemBOMAsync(long parentItemId, long[] childItemIds, BOMViewEditOptions options) {
            this.ReorderItemBOMAsync(parentItemId, childItemIds, options, null);
        }
        
        /// <remarks/>
        public void ReorderItemBOMAsync(long parentItemId, long[] childItemIds, BOMViewEditOptions options, object userState) {
            if ((this.ReorderItemBOMOperationCompleted == null)) {
                this.ReorderItemBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnReorderItemBOMOperationCompleted);
            }
            this.InvokeAsync("ReorderItemBOM", new object[] {
                        parentItemId,
                        childItemIds,
                        options}, this.ReorderItemBOMOperationCompleted, userState);
        }
        
        private void OnReorderItemBOMOperationCompleted(object arg) {
            if ((this.ReorderItemBOMCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ReorderItemBOMCompleted(this, new ReorderItemBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ItemBOM DeleteItemBOMAssociations(long parentItemID, long[] childItemIDs, BOMViewEditOptions options) {
            object[] results = this.Invoke("DeleteItemBOMAssociations", new object[] {
                        parentItemID,
                        childItemIDs,
                        options});
            return ((ItemBOM)(results[0]));
        }
        
        /// <remarks/>
        public void DeleteItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, BOMViewEditOptions options) {
            this.DeleteItemBOMAssociationsAsync(parentItemID, childItemIDs, options, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllItemPropertyDefinitions" +
            "Extended", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public PropDef[] GetAllItemPropertyDefinitionsExtended() {
            object[] results = this.Invoke("GetAllItemPropertyDefinitionsExtended", new object[0]);
            return ((PropDef[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllItemPropertyDefinitionsExtendedAsync() {
            this.GetAllItemPropertyDefinitionsExtendedAsync(null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetItemProperties", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropInst[] GetItemProperties(long[] itemIds, long[] propertyDefIDs) {
            object[] results = this.Invoke("GetItemProperties", new object[] {
                        itemIds,
                        propertyDefIDs});
            return ((PropInst[])(results[0]));
        }
        
        /// <remarks/>
        public void GetItemPropertiesAsync(long[] itemIds, long[] propertyDefIDs) {
            this.GetItemPropertiesAsync(itemIds, propertyDefIDs, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/FindItemRevisionsBySearchCondit" +
            "ions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Item[] FindItemRevisionsBySearchConditions(SrchCond[] searchConditions, bool bRequestLatestOnly) {
            object[] results = this.Invoke("FindItemRevisionsBySearchConditions", new object[] {
                        searchConditions,
                        bRequestLatestOnly});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void FindItemRevisionsBySearchConditionsAsync(SrchCond[] searchConditions, bool bRequestLatestOnly) {
            this.FindItemRevisionsBySearchConditionsAsync(searchConditions, bRequestLatestOnly, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllReferenceDesignatorProper" +
            "tyDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropDef[] GetAllReferenceDesignatorPropertyDefinitions() {
            object[] results = this.Invoke("GetAllReferenceDesignatorPropertyDefinitions", new object[0]);
            return ((PropDef[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllReferenceDesignatorPropertyDefinitionsAsync() {
            this.GetAllReferenceDesignatorPropertyDefinitionsAsync(null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetReferenceDesignatorProperties", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PropInst[] GetReferenceDesignatorProperties(long[] itemRefDesIds, long[] propertyDefIDs) {
            object[] results = this.Invoke("GetReferenceDesignatorProperties", new object[] {
                        itemRefDesIds,
                        propertyDefIDs});
            return ((PropInst[])(results[0]));
        }
        
        /// <remarks/>
        public void GetReferenceDesignatorPropertiesAsync(long[] itemRefDesIds, long[] propertyDefIDs) {
            this.GetReferenceDesignatorPropertiesAsync(itemRefDesIds, propertyDefIDs, null);
        }
        
        /// <remarks/>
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
    }
}
