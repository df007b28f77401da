#pragma warning disable 1591

namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
        
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <remarks/>
        public void AddNumberingSchemeAsync(Connectivity.Proxies.Item.ItemServiceProxy.NumSchm nsd) {
            this.AddNumberingSchemeAsync(nsd, null);
        }

        /// <remarks/>
        public void AddNumberingSchemeAsync(Connectivity.Proxies.Item.ItemServiceProxy.NumSchm nsd, object userState) {
            if ((this.AddNumberingSchemeOperationCompleted == null)) {
                this.AddNumberingSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddNumberingSchemeOperationCompleted);
            }
            this.InvokeAsync("AddNumberingScheme", new object[] {
                        nsd}, this.AddNumberingSchemeOperationCompleted, userState);
        }
    
        private void OnAddNumberingSchemeOperationCompleted(object arg) {
            if ((this.AddNumberingSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddNumberingSchemeCompleted(this, new AddNumberingSchemeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateNumberingScheme(Connectivity.Proxies.Item.ItemServiceProxy.NumSchm nsd) {
            this.Invoke("UpdateNumberingScheme", new object[] {
                        nsd});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateNumberingScheme(Connectivity.Proxies.Item.ItemServiceProxy.NumSchm nsd, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateNumberingScheme", new object[] {
                        nsd}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndUpdateNumberingScheme(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void UpdateNumberingSchemeAsync(Connectivity.Proxies.Item.ItemServiceProxy.NumSchm nsd) {
            this.UpdateNumberingSchemeAsync(nsd, null);
        }
        
        /// <remarks/>
        public void UpdateNumberingSchemeAsync(Connectivity.Proxies.Item.ItemServiceProxy.NumSchm nsd, object userState) {
            if ((this.UpdateNumberingSchemeOperationCompleted == null)) {
                this.UpdateNumberingSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateNumberingSchemeOperationCompleted);
            }
            this.InvokeAsync("UpdateNumberingScheme", new object[] {
                        nsd}, this.UpdateNumberingSchemeOperationCompleted, userState);
        }
        
        private void OnUpdateNumberingSchemeOperationCompleted(object arg) {
            if ((this.UpdateNumberingSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateNumberingSchemeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteNumberingScheme(long schemeId) {
            this.Invoke("DeleteNumberingScheme", new object[] {
                        schemeId});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginDeleteNumberingScheme(long schemeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteNumberingScheme", new object[] {
                        schemeId}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndDeleteNumberingScheme(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void DeleteNumberingSchemeAsync(long schemeId) {
            this.DeleteNumberingSchemeAsync(schemeId, null);
        }
        
        /// <remarks/>
        public void DeleteNumberingSchemeAsync(long schemeId, object userState) {
            if ((this.DeleteNumberingSchemeOperationCompleted == null)) {
                this.DeleteNumberingSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteNumberingSchemeOperationCompleted);
            }
            this.InvokeAsync("DeleteNumberingScheme", new object[] {
                        schemeId}, this.DeleteNumberingSchemeOperationCompleted, userState);
        }
        
        private void OnDeleteNumberingSchemeOperationCompleted(object arg) {
            if ((this.DeleteNumberingSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteNumberingSchemeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetLatestItemByItemNumber", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.Item GetLatestItemByItemNumber(string itemNumber) {
            object[] results = this.Invoke("GetLatestItemByItemNumber", new object[] {
                        itemNumber});
            return ((Connectivity.Proxies.Item.ItemServiceProxy.Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetLatestItemByItemNumber(string itemNumber, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetLatestItemByItemNumber", new object[] {
                        itemNumber}, callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.Item EndGetLatestItemByItemNumber(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.Item)(results[0]));
        }
        
        /// <remarks/>
        public void GetLatestItemByItemNumberAsync(string itemNumber) {
            this.GetLatestItemByItemNumberAsync(itemNumber, null);
        }
        
        /// <remarks/>
        public void GetLatestItemByItemNumberAsync(string itemNumber, object userState) {
            if ((this.GetLatestItemByItemNumberOperationCompleted == null)) {
                this.GetLatestItemByItemNumberOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLatestItemByItemNumberOperationCompleted);
            }
            this.InvokeAsync("GetLatestItemByItemNumber", new object[] {
                        itemNumber}, this.GetLatestItemByItemNumberOperationCompleted, userState);
        }
        
        private void OnGetLatestItemByItemNumberOperationCompleted(object arg) {
            if ((this.GetLatestItemByItemNumberCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetLatestItemByItemNumberCompleted(this, new GetLatestItemByItemNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteItemPropertyDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteItemPropertyDefinitions(long[] propertyDefIDs) {
            this.Invoke("DeleteItemPropertyDefinitions", new object[] {
                        propertyDefIDs});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginDeleteItemPropertyDefinitions(long[] propertyDefIDs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteItemPropertyDefinitions", new object[] {
                        propertyDefIDs}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndDeleteItemPropertyDefinitions(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void DeleteItemPropertyDefinitionsAsync(long[] propertyDefIDs) {
            this.DeleteItemPropertyDefinitionsAsync(propertyDefIDs, null);
        }
        
        /// <remarks/>
        public void DeleteItemPropertyDefinitionsAsync(long[] propertyDefIDs, object userState) {
            if ((this.DeleteItemPropertyDefinitionsOperationCompleted == null)) {
                this.DeleteItemPropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemPropertyDefinitionsOperationCompleted);
            }
            this.InvokeAsync("DeleteItemPropertyDefinitions", new object[] {
                        propertyDefIDs}, this.DeleteItemPropertyDefinitionsOperationCompleted, userState);
        }
        
        private void OnDeleteItemPropertyDefinitionsOperationCompleted(object arg) {
            if ((this.DeleteItemPropertyDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteItemPropertyDefinitionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllPropertyDefinitionMappings", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] GetAllPropertyDefinitionMappings() {
            object[] results = this.Invoke("GetAllPropertyDefinitionMappings", new object[0]);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAllPropertyDefinitionMappings(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllPropertyDefinitionMappings", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] EndGetAllPropertyDefinitionMappings(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllPropertyDefinitionMappingsAsync() {
            this.GetAllPropertyDefinitionMappingsAsync(null);
        }
        
        /// <remarks/>
        public void GetAllPropertyDefinitionMappingsAsync(object userState) {
            if ((this.GetAllPropertyDefinitionMappingsOperationCompleted == null)) {
                this.GetAllPropertyDefinitionMappingsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllPropertyDefinitionMappingsOperationCompleted);
            }
            this.InvokeAsync("GetAllPropertyDefinitionMappings", new object[0], this.GetAllPropertyDefinitionMappingsOperationCompleted, userState);
        }
        
        private void OnGetAllPropertyDefinitionMappingsOperationCompleted(object arg) {
            if ((this.GetAllPropertyDefinitionMappingsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllPropertyDefinitionMappingsCompleted(this, new GetAllPropertyDefinitionMappingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetMappablePropertyDefinitions", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.PropDef[] GetMappablePropertyDefinitions(Connectivity.Proxies.Item.ItemServiceProxy.SupportedMap supportedMapping, Connectivity.Proxies.Item.ItemServiceProxy.PropDefType propertyClass) {
            object[] results = this.Invoke("GetMappablePropertyDefinitions", new object[] {
                        supportedMapping,
                        propertyClass});
            return ((Connectivity.Proxies.Item.ItemServiceProxy.PropDef[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetMappablePropertyDefinitions(Connectivity.Proxies.Item.ItemServiceProxy.SupportedMap supportedMapping, Connectivity.Proxies.Item.ItemServiceProxy.PropDefType propertyClass, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetMappablePropertyDefinitions", new object[] {
                        supportedMapping,
                        propertyClass}, callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.PropDef[] EndGetMappablePropertyDefinitions(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.PropDef[])(results[0]));
        }
        
        /// <remarks/>
        public void GetMappablePropertyDefinitionsAsync(Connectivity.Proxies.Item.ItemServiceProxy.SupportedMap supportedMapping, Connectivity.Proxies.Item.ItemServiceProxy.PropDefType propertyClass) {
            this.GetMappablePropertyDefinitionsAsync(supportedMapping, propertyClass, null);
        }
        
        /// <remarks/>
        public void GetMappablePropertyDefinitionsAsync(Connectivity.Proxies.Item.ItemServiceProxy.SupportedMap supportedMapping, Connectivity.Proxies.Item.ItemServiceProxy.PropDefType propertyClass, object userState) {
            if ((this.GetMappablePropertyDefinitionsOperationCompleted == null)) {
                this.GetMappablePropertyDefinitionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetMappablePropertyDefinitionsOperationCompleted);
            }
            this.InvokeAsync("GetMappablePropertyDefinitions", new object[] {
                        supportedMapping,
                        propertyClass}, this.GetMappablePropertyDefinitionsOperationCompleted, userState);
        }
        
        private void OnGetMappablePropertyDefinitionsOperationCompleted(object arg) {
            if ((this.GetMappablePropertyDefinitionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetMappablePropertyDefinitionsCompleted(this, new GetMappablePropertyDefinitionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAllPropertyDefinitionMappings", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] UpdateAllPropertyDefinitionMappings(Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] pdms) {
            object[] results = this.Invoke("UpdateAllPropertyDefinitionMappings", new object[] {
                        pdms});
            return ((Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateAllPropertyDefinitionMappings(Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] pdms, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAllPropertyDefinitionMappings", new object[] {
                        pdms}, callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] EndUpdateAllPropertyDefinitionMappings(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAllPropertyDefinitionMappingsAsync(Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] pdms) {
            this.UpdateAllPropertyDefinitionMappingsAsync(pdms, null);
        }
        
        /// <remarks/>
        public void UpdateAllPropertyDefinitionMappingsAsync(Connectivity.Proxies.Item.ItemServiceProxy.PropDefMap[] pdms, object userState) {
            if ((this.UpdateAllPropertyDefinitionMappingsOperationCompleted == null)) {
                this.UpdateAllPropertyDefinitionMappingsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAllPropertyDefinitionMappingsOperationCompleted);
            }
            this.InvokeAsync("UpdateAllPropertyDefinitionMappings", new object[] {
                        pdms}, this.UpdateAllPropertyDefinitionMappingsOperationCompleted, userState);
        }
        
        private void OnUpdateAllPropertyDefinitionMappingsOperationCompleted(object arg) {
            if ((this.UpdateAllPropertyDefinitionMappingsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAllPropertyDefinitionMappingsCompleted(this, new UpdateAllPropertyDefinitionMappingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllItemTypes", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] GetAllItemTypes() {
            object[] results = this.Invoke("GetAllItemTypes", new object[0]);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAllItemTypes(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllItemTypes", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] EndGetAllItemTypes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllItemTypesAsync() {
            this.GetAllItemTypesAsync(null);
        }
        
        /// <remarks/>
        public void GetAllItemTypesAsync(object userState) {
            if ((this.GetAllItemTypesOperationCompleted == null)) {
                this.GetAllItemTypesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllItemTypesOperationCompleted);
            }
            this.InvokeAsync("GetAllItemTypes", new object[0], this.GetAllItemTypesOperationCompleted, userState);
        }
        
        private void OnGetAllItemTypesOperationCompleted(object arg) {
            if ((this.GetAllItemTypesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllItemTypesCompleted(this, new GetAllItemTypesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemTypeById", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp GetItemTypeById(long itemTypeId) {
            object[] results = this.Invoke("GetItemTypeById", new object[] {
                        itemTypeId});
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetItemTypeById(long itemTypeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemTypeById", new object[] {
                        itemTypeId}, callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp EndGetItemTypeById(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp)(results[0]));
        }
        
        /// <remarks/>
        public void GetItemTypeByIdAsync(long itemTypeId) {
            this.GetItemTypeByIdAsync(itemTypeId, null);
        }
        
        /// <remarks/>
        public void GetItemTypeByIdAsync(long itemTypeId, object userState) {
            if ((this.GetItemTypeByIdOperationCompleted == null)) {
                this.GetItemTypeByIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemTypeByIdOperationCompleted);
            }
            this.InvokeAsync("GetItemTypeById", new object[] {
                        itemTypeId}, this.GetItemTypeByIdOperationCompleted, userState);
        }
        
        private void OnGetItemTypeByIdOperationCompleted(object arg) {
            if ((this.GetItemTypeByIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemTypeByIdCompleted(this, new GetItemTypeByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddItemType", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp AddItemType(string name, long[] propertyDefIdArray) {
            object[] results = this.Invoke("AddItemType", new object[] {
                        name,
                        propertyDefIdArray});
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAddItemType(string name, long[] propertyDefIdArray, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemType", new object[] {
                        name,
                        propertyDefIdArray}, callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp EndAddItemType(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp)(results[0]));
        }
        
        /// <remarks/>
        public void AddItemTypeAsync(string name, long[] propertyDefIdArray) {
            this.AddItemTypeAsync(name, propertyDefIdArray, null);
        }
        
        /// <remarks/>
        public void AddItemTypeAsync(string name, long[] propertyDefIdArray, object userState) {
            if ((this.AddItemTypeOperationCompleted == null)) {
                this.AddItemTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemTypeOperationCompleted);
            }
            this.InvokeAsync("AddItemType", new object[] {
                        name,
                        propertyDefIdArray}, this.AddItemTypeOperationCompleted, userState);
        }
        
        private void OnAddItemTypeOperationCompleted(object arg) {
            if ((this.AddItemTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemTypeCompleted(this, new AddItemTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateItemType", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateItemType(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp itemType) {
            this.Invoke("UpdateItemType", new object[] {
                        itemType});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateItemType(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp itemType, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateItemType", new object[] {
                        itemType}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndUpdateItemType(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void UpdateItemTypeAsync(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp itemType) {
            this.UpdateItemTypeAsync(itemType, null);
        }
        
        /// <remarks/>
        public void UpdateItemTypeAsync(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp itemType, object userState) {
            if ((this.UpdateItemTypeOperationCompleted == null)) {
                this.UpdateItemTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemTypeOperationCompleted);
            }
            this.InvokeAsync("UpdateItemType", new object[] {
                        itemType}, this.UpdateItemTypeOperationCompleted, userState);
        }
        
        private void OnUpdateItemTypeOperationCompleted(object arg) {
            if ((this.UpdateItemTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateItemTypeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateAllItemTypes", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] UpdateAllItemTypes(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] its) {
            object[] results = this.Invoke("UpdateAllItemTypes", new object[] {
                        its});
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateAllItemTypes(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] its, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAllItemTypes", new object[] {
                        its}, callback, asyncState);
        }
        
        /// <remarks/>
        public Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] EndUpdateAllItemTypes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAllItemTypesAsync(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] its) {
            this.UpdateAllItemTypesAsync(its, null);
        }
        
        /// <remarks/>
        public void UpdateAllItemTypesAsync(Connectivity.Proxies.Item.ItemServiceProxy.ItemTyp[] its, object userState) {
            if ((this.UpdateAllItemTypesOperationCompleted == null)) {
                this.UpdateAllItemTypesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAllItemTypesOperationCompleted);
            }
            this.InvokeAsync("UpdateAllItemTypes", new object[] {
                        its}, this.UpdateAllItemTypesOperationCompleted, userState);
        }
        
        private void OnUpdateAllItemTypesOperationCompleted(object arg) {
            if ((this.UpdateAllItemTypesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAllItemTypesCompleted(this, new UpdateAllItemTypesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteItemType", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteItemType(long itemTypeId) {
            this.Invoke("DeleteItemType", new object[] {
                        itemTypeId});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginDeleteItemType(long itemTypeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteItemType", new object[] {
                        itemTypeId}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndDeleteItemType(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void DeleteItemTypeAsync(long itemTypeId) {
            this.DeleteItemTypeAsync(itemTypeId, null);
        }
        
        /// <remarks/>
        public void DeleteItemTypeAsync(long itemTypeId, object userState) {
            if ((this.DeleteItemTypeOperationCompleted == null)) {
                this.DeleteItemTypeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteItemTypeOperationCompleted);
            }
            this.InvokeAsync("DeleteItemType", new object[] {
                        itemTypeId}, this.DeleteItemTypeOperationCompleted, userState);
        }
        
        private void OnDeleteItemTypeOperationCompleted(object arg) {
            if ((this.DeleteItemTypeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteItemTypeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}

#pragma warning restore 1591
