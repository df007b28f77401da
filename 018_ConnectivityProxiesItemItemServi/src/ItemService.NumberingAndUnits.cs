namespace Connectivity.Proxies.Item.ItemServiceProxy {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateUnitOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void UpdateUnitOfMeasure(UnitOfMeasure UofM) {
            this.Invoke("UpdateUnitOfMeasure", new object[] {
                        UofM});
        }
        
        public System.IAsyncResult BeginUpdateUnitOfMeasure(UnitOfMeasure UofM, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateUnitOfMeasure", new object[] {
                        UofM}, callback, asyncState);
        }
        
        public void EndUpdateUnitOfMeasure(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void UpdateUnitOfMeasureAsync(UnitOfMeasure UofM) {
            this.UpdateUnitOfMeasureAsync(UofM, null);
        }
        
        public void UpdateUnitOfMeasureAsync(UnitOfMeasure UofM, object userState) {
            if ((this.UpdateUnitOfMeasureOperationCompleted == null)) {
                this.UpdateUnitOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateUnitOfMeasureOperationCompleted);
            }
            this.InvokeAsync("UpdateUnitOfMeasure", new object[] {
                        UofM}, this.UpdateUnitOfMeasureOperationCompleted, userState);
        }
        
        private void OnUpdateUnitOfMeasureOperationCompleted(object arg) {
            if ((this.UpdateUnitOfMeasureCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateUnitOfMeasureCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetUnitOfMeasureById", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public UnitOfMeasure GetUnitOfMeasureById(long uomID) {
            object[] results = this.Invoke("GetUnitOfMeasureById", new object[] {
                        uomID});
            return ((UnitOfMeasure)(results[0]));
        }
        
        public System.IAsyncResult BeginGetUnitOfMeasureById(long uomID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetUnitOfMeasureById", new object[] {
                        uomID}, callback, asyncState);
        }
        
        public UnitOfMeasure EndGetUnitOfMeasureById(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure)(results[0]));
        }
        
        public void GetUnitOfMeasureByIdAsync(long uomID) {
            this.GetUnitOfMeasureByIdAsync(uomID, null);
        }
        
        public void GetUnitOfMeasureByIdAsync(long uomID, object userState) {
            if ((this.GetUnitOfMeasureByIdOperationCompleted == null)) {
                this.GetUnitOfMeasureByIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetUnitOfMeasureByIdOperationCompleted);
            }
            this.InvokeAsync("GetUnitOfMeasureById", new object[] {
                        uomID}, this.GetUnitOfMeasureByIdOperationCompleted, userState);
        }
        
        private void OnGetUnitOfMeasureByIdOperationCompleted(object arg) {
            if ((this.GetUnitOfMeasureByIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetUnitOfMeasureByIdCompleted(this, new GetUnitOfMeasureByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetUnitOfMeasureFamilyByUnitOfMea" +
            "sureId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public UnitOfMeasure[] GetUnitOfMeasureFamilyByUnitOfMeasureId(long uomID) {
            object[] results = this.Invoke("GetUnitOfMeasureFamilyByUnitOfMeasureId", new object[] {
                        uomID});
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetUnitOfMeasureFamilyByUnitOfMeasureId(long uomID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetUnitOfMeasureFamilyByUnitOfMeasureId", new object[] {
                        uomID}, callback, asyncState);
        }
        
        public UnitOfMeasure[] EndGetUnitOfMeasureFamilyByUnitOfMeasureId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public void GetUnitOfMeasureFamilyByUnitOfMeasureIdAsync(long uomID) {
            this.GetUnitOfMeasureFamilyByUnitOfMeasureIdAsync(uomID, null);
        }
        
        public void GetUnitOfMeasureFamilyByUnitOfMeasureIdAsync(long uomID, object userState) {
            if ((this.GetUnitOfMeasureFamilyByUnitOfMeasureIdOperationCompleted == null)) {
                this.GetUnitOfMeasureFamilyByUnitOfMeasureIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetUnitOfMeasureFamilyByUnitOfMeasureIdOperationCompleted);
            }
            this.InvokeAsync("GetUnitOfMeasureFamilyByUnitOfMeasureId", new object[] {
                        uomID}, this.GetUnitOfMeasureFamilyByUnitOfMeasureIdOperationCompleted, userState);
        }
        
        private void OnGetUnitOfMeasureFamilyByUnitOfMeasureIdOperationCompleted(object arg) {
            if ((this.GetUnitOfMeasureFamilyByUnitOfMeasureIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetUnitOfMeasureFamilyByUnitOfMeasureIdCompleted(this, new GetUnitOfMeasureFamilyByUnitOfMeasureIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllBaseUnitsOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public UnitOfMeasure[] GetAllBaseUnitsOfMeasure() {
            object[] results = this.Invoke("GetAllBaseUnitsOfMeasure", new object[0]);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllBaseUnitsOfMeasure(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllBaseUnitsOfMeasure", new object[0], callback, asyncState);
        }
        
        public UnitOfMeasure[] EndGetAllBaseUnitsOfMeasure(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public void GetAllBaseUnitsOfMeasureAsync() {
            this.GetAllBaseUnitsOfMeasureAsync(null);
        }
        
        public void GetAllBaseUnitsOfMeasureAsync(object userState) {
            if ((this.GetAllBaseUnitsOfMeasureOperationCompleted == null)) {
                this.GetAllBaseUnitsOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllBaseUnitsOfMeasureOperationCompleted);
            }
            this.InvokeAsync("GetAllBaseUnitsOfMeasure", new object[0], this.GetAllBaseUnitsOfMeasureOperationCompleted, userState);
        }
        
        private void OnGetAllBaseUnitsOfMeasureOperationCompleted(object arg) {
            if ((this.GetAllBaseUnitsOfMeasureCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllBaseUnitsOfMeasureCompleted(this, new GetAllBaseUnitsOfMeasureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllUnitsOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public UnitOfMeasure[] GetAllUnitsOfMeasure() {
            object[] results = this.Invoke("GetAllUnitsOfMeasure", new object[0]);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllUnitsOfMeasure(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllUnitsOfMeasure", new object[0], callback, asyncState);
        }
        
        public UnitOfMeasure[] EndGetAllUnitsOfMeasure(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public void GetAllUnitsOfMeasureAsync() {
            this.GetAllUnitsOfMeasureAsync(null);
        }
        
        public void GetAllUnitsOfMeasureAsync(object userState) {
            if ((this.GetAllUnitsOfMeasureOperationCompleted == null)) {
                this.GetAllUnitsOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllUnitsOfMeasureOperationCompleted);
            }
            this.InvokeAsync("GetAllUnitsOfMeasure", new object[0], this.GetAllUnitsOfMeasureOperationCompleted, userState);
        }
        
        private void OnGetAllUnitsOfMeasureOperationCompleted(object arg) {
            if ((this.GetAllUnitsOfMeasureCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllUnitsOfMeasureCompleted(this, new GetAllUnitsOfMeasureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetNumberingSchemesBySchemeCatego" +
            "ry", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public NumSchm[] GetNumberingSchemesBySchemeCategory(NumSchmType sc) {
            object[] results = this.Invoke("GetNumberingSchemesBySchemeCategory", new object[] {
                        sc});
            return ((NumSchm[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetNumberingSchemesBySchemeCategory(NumSchmType sc, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetNumberingSchemesBySchemeCategory", new object[] {
                        sc}, callback, asyncState);
        }
        
        public NumSchm[] EndGetNumberingSchemesBySchemeCategory(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm[])(results[0]));
        }
        
        public void GetNumberingSchemesBySchemeCategoryAsync(NumSchmType sc) {
            this.GetNumberingSchemesBySchemeCategoryAsync(sc, null);
        }
        
        public void GetNumberingSchemesBySchemeCategoryAsync(NumSchmType sc, object userState) {
            if ((this.GetNumberingSchemesBySchemeCategoryOperationCompleted == null)) {
                this.GetNumberingSchemesBySchemeCategoryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetNumberingSchemesBySchemeCategoryOperationCompleted);
            }
            this.InvokeAsync("GetNumberingSchemesBySchemeCategory", new object[] {
                        sc}, this.GetNumberingSchemesBySchemeCategoryOperationCompleted, userState);
        }
        
        private void OnGetNumberingSchemesBySchemeCategoryOperationCompleted(object arg) {
            if ((this.GetNumberingSchemesBySchemeCategoryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetNumberingSchemesBySchemeCategoryCompleted(this, new GetNumberingSchemesBySchemeCategoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddItemNumber", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemNum AddItemNumber(long itemMasterId, long numberingSchemeId, string[] fieldInputs) {
            object[] results = this.Invoke("AddItemNumber", new object[] {
                        itemMasterId,
                        numberingSchemeId,
                        fieldInputs});
            return ((ItemNum)(results[0]));
        }
        
        public System.IAsyncResult BeginAddItemNumber(long itemMasterId, long numberingSchemeId, string[] fieldInputs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemNumber", new object[] {
                        itemMasterId,
                        numberingSchemeId,
                        fieldInputs}, callback, asyncState);
        }
        
        public ItemNum EndAddItemNumber(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemNum)(results[0]));
        }
        
        public void AddItemNumberAsync(long itemMasterId, long numberingSchemeId, string[] fieldInputs) {
            this.AddItemNumberAsync(itemMasterId, numberingSchemeId, fieldInputs, null);
        }
        
        public void AddItemNumberAsync(long itemMasterId, long numberingSchemeId, string[] fieldInputs, object userState) {
            if ((this.AddItemNumberOperationCompleted == null)) {
                this.AddItemNumberOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemNumberOperationCompleted);
            }
            this.InvokeAsync("AddItemNumber", new object[] {
                        itemMasterId,
                        numberingSchemeId,
                        fieldInputs}, this.AddItemNumberOperationCompleted, userState);
        }
        
        private void OnAddItemNumberOperationCompleted(object arg) {
            if ((this.AddItemNumberCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemNumberCompleted(this, new AddItemNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddItemNumbers", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ItemNum[] AddItemNumbers(long[] itemMasterIds, long[] numberingSchemeIds, [System.Xml.Serialization.XmlArrayItemAttribute("StringArray")] [System.Xml.Serialization.XmlArrayItemAttribute("Items", IsNullable=false, NestingLevel=1)] string[][] fieldInputs) {
            object[] results = this.Invoke("AddItemNumbers", new object[] {
                        itemMasterIds,
                        numberingSchemeIds,
                        fieldInputs});
            return ((ItemNum[])(results[0]));
        }
        
        public System.IAsyncResult BeginAddItemNumbers(long[] itemMasterIds, long[] numberingSchemeIds, string[][] fieldInputs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemNumbers", new object[] {
                        itemMasterIds,
                        numberingSchemeIds,
                        fieldInputs}, callback, asyncState);
        }
        
        public ItemNum[] EndAddItemNumbers(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemNum[])(results[0]));
        }
        
        public void AddItemNumbersAsync(long[] itemMasterIds, long[] numberingSchemeIds, string[][] fieldInputs) {
            this.AddItemNumbersAsync(itemMasterIds, numberingSchemeIds, fieldInputs, null);
        }
        
        public void AddItemNumbersAsync(long[] itemMasterIds, long[] numberingSchemeIds, string[][] fieldInputs, object userState) {
            if ((this.AddItemNumbersOperationCompleted == null)) {
                this.AddItemNumbersOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemNumbersOperationCompleted);
            }
            this.InvokeAsync("AddItemNumbers", new object[] {
                        itemMasterIds,
                        numberingSchemeIds,
                        fieldInputs}, this.AddItemNumbersOperationCompleted, userState);
        }
        
        private void OnAddItemNumbersOperationCompleted(object arg) {
            if ((this.AddItemNumbersCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemNumbersCompleted(this, new AddItemNumbersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/ActivateNumberingSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public NumSchm[] ActivateNumberingSchemes(long[] schemeIds) {
            object[] results = this.Invoke("ActivateNumberingSchemes", new object[] {
                        schemeIds});
            return ((NumSchm[])(results[0]));
        }
        
        public System.IAsyncResult BeginActivateNumberingSchemes(long[] schemeIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ActivateNumberingSchemes", new object[] {
                        schemeIds}, callback, asyncState);
        }
        
        public NumSchm[] EndActivateNumberingSchemes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm[])(results[0]));
        }
        
        public void ActivateNumberingSchemesAsync(long[] schemeIds) {
            this.ActivateNumberingSchemesAsync(schemeIds, null);
        }
        
        public void ActivateNumberingSchemesAsync(long[] schemeIds, object userState) {
            if ((this.ActivateNumberingSchemesOperationCompleted == null)) {
                this.ActivateNumberingSchemesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnActivateNumberingSchemesOperationCompleted);
            }
            this.InvokeAsync("ActivateNumberingSchemes", new object[] {
                        schemeIds}, this.ActivateNumberingSchemesOperationCompleted, userState);
        }
        
        private void OnActivateNumberingSchemesOperationCompleted(object arg) {
            if ((this.ActivateNumberingSchemesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ActivateNumberingSchemesCompleted(this, new ActivateNumberingSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeactivateNumberingSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public NumSchm[] DeactivateNumberingSchemes(long[] schemeIds) {
            object[] results = this.Invoke("DeactivateNumberingSchemes", new object[] {
                        schemeIds});
            return ((NumSchm[])(results[0]));
        }
        
        public System.IAsyncResult BeginDeactivateNumberingSchemes(long[] schemeIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeactivateNumberingSchemes", new object[] {
                        schemeIds}, callback, asyncState);
        }
        
        public NumSchm[] EndDeactivateNumberingSchemes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm[])(results[0]));
        }
        
        public void DeactivateNumberingSchemesAsync(long[] schemeIds) {
            this.DeactivateNumberingSchemesAsync(schemeIds, null);
        }
        
        public void DeactivateNumberingSchemesAsync(long[] schemeIds, object userState) {
            if ((this.DeactivateNumberingSchemesOperationCompleted == null)) {
                this.DeactivateNumberingSchemesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeactivateNumberingSchemesOperationCompleted);
            }
            this.InvokeAsync("DeactivateNumberingSchemes", new object[] {
                        schemeIds}, this.DeactivateNumberingSchemesOperationCompleted, userState);
        }
        
        private void OnDeactivateNumberingSchemesOperationCompleted(object arg) {
            if ((this.DeactivateNumberingSchemesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeactivateNumberingSchemesCompleted(this, new DeactivateNumberingSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteUnusedItemNumbers", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeleteUnusedItemNumbers(long[] itemMasterIds) {
            this.Invoke("DeleteUnusedItemNumbers", new object[] {
                        itemMasterIds});
        }
        
        public System.IAsyncResult BeginDeleteUnusedItemNumbers(long[] itemMasterIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteUnusedItemNumbers", new object[] {
                        itemMasterIds}, callback, asyncState);
        }
        
        public void EndDeleteUnusedItemNumbers(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void DeleteUnusedItemNumbersAsync(long[] itemMasterIds) {
            this.DeleteUnusedItemNumbersAsync(itemMasterIds, null);
        }
        
        public void DeleteUnusedItemNumbersAsync(long[] itemMasterIds, object userState) {
            if ((this.DeleteUnusedItemNumbersOperationCompleted == null)) {
                this.DeleteUnusedItemNumbersOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteUnusedItemNumbersOperationCompleted);
            }
            this.InvokeAsync("DeleteUnusedItemNumbers", new object[] {
                        itemMasterIds}, this.DeleteUnusedItemNumbersOperationCompleted, userState);
        }
        
        private void OnDeleteUnusedItemNumbersOperationCompleted(object arg) {
            if ((this.DeleteUnusedItemNumbersCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteUnusedItemNumbersCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/SetDefaultNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void SetDefaultNumberingScheme(long schemeId) {
            this.Invoke("SetDefaultNumberingScheme", new object[] {
                        schemeId});
        }
        
        public System.IAsyncResult BeginSetDefaultNumberingScheme(long schemeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetDefaultNumberingScheme", new object[] {
                        schemeId}, callback, asyncState);
        }
        
        public void EndSetDefaultNumberingScheme(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void SetDefaultNumberingSchemeAsync(long schemeId) {
            this.SetDefaultNumberingSchemeAsync(schemeId, null);
        }
        
        public void SetDefaultNumberingSchemeAsync(long schemeId, object userState) {
            if ((this.SetDefaultNumberingSchemeOperationCompleted == null)) {
                this.SetDefaultNumberingSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetDefaultNumberingSchemeOperationCompleted);
            }
            this.InvokeAsync("SetDefaultNumberingScheme", new object[] {
                        schemeId}, this.SetDefaultNumberingSchemeOperationCompleted, userState);
        }
        
        private void OnSetDefaultNumberingSchemeOperationCompleted(object arg) {
            if ((this.SetDefaultNumberingSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SetDefaultNumberingSchemeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public NumSchm AddNumberingScheme(NumSchm nsd) {
            object[] results = this.Invoke("AddNumberingScheme", new object[] {
                        nsd});
            return ((NumSchm)(results[0]));
        }
        
        public System.IAsyncResult BeginAddNumberingScheme(NumSchm nsd, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddNumberingScheme", new object[] {
                        nsd}, callback, asyncState);
        }
        
        public NumSchm EndAddNumberingScheme(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm)(results[0]));
        }
    }
}
