namespace ProductstreamItemEditor.ItemSvc {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using Microsoft.Web.Services3;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemServiceWse : Microsoft.Web.Services3.WebServicesClientProtocol {
        private void OnUpdateItemPropertyDefinitionOperationCompleted(object arg) {
            if ((this.UpdateItemPropertyDefinitionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateItemPropertyDefinitionCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemPropertyDefinition", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public PropDef AddItemPropertyDefinition(string propertyIdentifier, string dataType, object defaultValue, object[] valueList, bool allowDuplicateNames) {
            object[] results = this.Invoke("AddItemPropertyDefinition", new object[] {
                        propertyIdentifier,
                        dataType,
                        defaultValue,
                        valueList,
                        allowDuplicateNames});
            return ((PropDef)(results[0]));
        }
        
        /// <remarks/>
        public void AddItemPropertyDefinitionAsync(string propertyIdentifier, string dataType, object defaultValue, object[] valueList, bool allowDuplicateNames) {
            this.AddItemPropertyDefinitionAsync(propertyIdentifier, dataType, defaultValue, valueList, allowDuplicateNames, null);
        }
        
        /// <remarks/>
        public void AddItemPropertyDefinitionAsync(string propertyIdentifier, string dataType, object defaultValue, object[] valueList, bool allowDuplicateNames, object userState) {
            if ((this.AddItemPropertyDefinitionOperationCompleted == null)) {
                this.AddItemPropertyDefinitionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemPropertyDefinitionOperationCompleted);
            }
            this.InvokeAsync("AddItemPropertyDefinition", new object[] {
                        propertyIdentifier,
                        dataType,
                        defaultValue,
                        valueList,
                        allowDuplicateNames}, this.AddItemPropertyDefinitionOperationCompleted, userState);
        }

        private void OnAddItemPropertyDefinitionOperationCompleted(object arg) {
            if ((this.AddItemPropertyDefinitionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddItemPropertyDefinitionCompleted(this, new AddItemPropertyDefinitionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [SoapHeader("SecurityHeaderValue")]
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteUnitOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DeleteUnitOfMeasure(long uomID) {
            this.Invoke("DeleteUnitOfMeasure", new object[] {
                        uomID});
        }
        
        /// <remarks/>
        public void DeleteUnitOfMeasureAsync(long uomID) {
            this.DeleteUnitOfMeasureAsync(uomID, null);
        }
        
        /// <remarks/>
        public void DeleteUnitOfMeasureAsync(long uomID, object userState) {
            if ((this.DeleteUnitOfMeasureOperationCompleted == null)) {
                this.DeleteUnitOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeleteUnitOfMeasureOperationCompleted);
            }
            this.InvokeAsync("DeleteUnitOfMeasure", new object[] {
                        uomID}, this.DeleteUnitOfMeasureOperationCompleted, userState);
        }
        
        private void OnDeleteUnitOfMeasureOperationCompleted(object arg) {
            if ((this.DeleteUnitOfMeasureCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeleteUnitOfMeasureCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/AddUnitOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public UnitOfMeasure AddUnitOfMeasure(string unitName, string abbreviation, float conversion, long baseUofMID) {
            object[] results = this.Invoke("AddUnitOfMeasure", new object[] {
                        unitName,
                        abbreviation,
                        conversion,
                        baseUofMID});
            return ((UnitOfMeasure)(results[0]));
        }
        
        /// <remarks/>
        public void AddUnitOfMeasureAsync(string unitName, string abbreviation, float conversion, long baseUofMID) {
            this.AddUnitOfMeasureAsync(unitName, abbreviation, conversion, baseUofMID, null);
        }
        
        /// <remarks/>
        public void AddUnitOfMeasureAsync(string unitName, string abbreviation, float conversion, long baseUofMID, object userState) {
            if ((this.AddUnitOfMeasureOperationCompleted == null)) {
                this.AddUnitOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddUnitOfMeasureOperationCompleted);
            }
            this.InvokeAsync("AddUnitOfMeasure", new object[] {
                        unitName,
                        abbreviation,
                        conversion,
                        baseUofMID}, this.AddUnitOfMeasureOperationCompleted, userState);
        }
        
        private void OnAddUnitOfMeasureOperationCompleted(object arg) {
            if ((this.AddUnitOfMeasureCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddUnitOfMeasureCompleted(this, new AddUnitOfMeasureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [SoapHeader("SecurityHeaderValue")]
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateUnitOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void UpdateUnitOfMeasure(UnitOfMeasure UofM) {
            this.Invoke("UpdateUnitOfMeasure", new object[] {
                        UofM});
        }
        
        /// <remarks/>
        public void UpdateUnitOfMeasureAsync(UnitOfMeasure UofM) {
            this.UpdateUnitOfMeasureAsync(UofM, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/GetUnitOfMeasureById", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public UnitOfMeasure GetUnitOfMeasureById(long uomID) {
            object[] results = this.Invoke("GetUnitOfMeasureById", new object[] {
                        uomID});
            return ((UnitOfMeasure)(results[0]));
        }
        
        /// <remarks/>
        public void GetUnitOfMeasureByIdAsync(long uomID) {
            this.GetUnitOfMeasureByIdAsync(uomID, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/GetUnitOfMeasureFamilyByUnitOfMeasur" +
            "eId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public UnitOfMeasure[] GetUnitOfMeasureFamilyByUnitOfMeasureId(long uomID) {
            object[] results = this.Invoke("GetUnitOfMeasureFamilyByUnitOfMeasureId", new object[] {
                        uomID});
            return ((UnitOfMeasure[])(results[0]));
        }
        
        /// <remarks/>
        public void GetUnitOfMeasureFamilyByUnitOfMeasureIdAsync(long uomID) {
            this.GetUnitOfMeasureFamilyByUnitOfMeasureIdAsync(uomID, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllBaseUnitsOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public UnitOfMeasure[] GetAllBaseUnitsOfMeasure() {
            object[] results = this.Invoke("GetAllBaseUnitsOfMeasure", new object[0]);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllBaseUnitsOfMeasureAsync() {
            this.GetAllBaseUnitsOfMeasureAsync(null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllUnitsOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public UnitOfMeasure[] GetAllUnitsOfMeasure() {
            object[] results = this.Invoke("GetAllUnitsOfMeasure", new object[0]);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllUnitsOfMeasureAsync() {
            this.GetAllUnitsOfMeasureAsync(null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/GetNumberingSchemesBySchemeCategory", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public NumSchm[] GetNumberingSchemesBySchemeCategory(NumSchmType sc) {
            object[] results = this.Invoke("GetNumberingSchemesBySchemeCategory", new object[] {
                        sc});
            return ((NumSchm[])(results[0]));
        }
        
        /// <remarks/>
        public void GetNumberingSchemesBySchemeCategoryAsync(NumSchmType sc) {
            this.GetNumberingSchemesBySchemeCategoryAsync(sc, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemNumber", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public ItemNum AddItemNumber(long itemMasterId, long numberingSchemeId, string[] fieldInputs) {
            object[] results = this.Invoke("AddItemNumber", new object[] {
                        itemMasterId,
                        numberingSchemeId,
                        fieldInputs});
            return ((ItemNum)(results[0]));
        }
        
        /// <remarks/>
        public void AddItemNumberAsync(long itemMasterId, long numberingSchemeId, string[] fieldInputs) {
            this.AddItemNumberAsync(itemMasterId, numberingSchemeId, fieldInputs, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemNumbers", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public ItemNum[] AddItemNumbers(long[] itemMasterIds, long[] numberingSchemeIds, [System.Xml.Serialization.XmlArrayItemAttribute("Items", IsNullable=false, NestingLevel=1)] [System.Xml.Serialization.XmlArrayItemAttribute("StringArray")] string[][] fieldInputs) {
            object[] results = this.Invoke("AddItemNumbers", new object[] {
                        itemMasterIds,
                        numberingSchemeIds,
                        fieldInputs});
            return ((ItemNum[])(results[0]));
        }
        
        /// <remarks/>
        public void AddItemNumbersAsync(long[] itemMasterIds, long[] numberingSchemeIds, string[][] fieldInputs) {
            this.AddItemNumbersAsync(itemMasterIds, numberingSchemeIds, fieldInputs, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/ActivateNumberingSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public NumSchm[] ActivateNumberingSchemes(long[] schemeIds) {
            object[] results = this.Invoke("ActivateNumberingSchemes", new object[] {
                        schemeIds});
            return ((NumSchm[])(results[0]));
        }
        
        /// <remarks/>
        public void ActivateNumberingSchemesAsync(long[] schemeIds) {
            this.ActivateNumberingSchemesAsync(schemeIds, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/DeactivateNumberingSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public NumSchm[] DeactivateNumberingSchemes(long[] schemeIds) {
            object[] results = this.Invoke("DeactivateNumberingSchemes", new object[] {
                        schemeIds});
            return ((NumSchm[])(results[0]));
        }
        
        /// <remarks/>
        public void DeactivateNumberingSchemesAsync(long[] schemeIds) {
            this.DeactivateNumberingSchemesAsync(schemeIds, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteUnusedItemNumbers", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public void DeleteUnusedItemNumbers(long[] itemMasterIds) {
            this.Invoke("DeleteUnusedItemNumbers", new object[] {
                        itemMasterIds});
        }
        
        /// <remarks/>
        public void DeleteUnusedItemNumbersAsync(long[] itemMasterIds) {
            this.DeleteUnusedItemNumbersAsync(itemMasterIds, null);
        }
        
        /// <remarks/>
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
        
        /// <remarks/>
        [SoapDocumentMethod("http://AutodeskDM/Services/ItemService/04/25/2006/SetDefaultNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [SoapHeader("SecurityHeaderValue")]
        public void SetDefaultNumberingScheme(long schemeId) {
            this.Invoke("SetDefaultNumberingScheme", new object[] {
                        schemeId});
        }
        
        /// <remarks/>
        public void SetDefaultNumberingSchemeAsync(long schemeId) {
            this.SetDefaultNumberingSchemeAsync(schemeId, null);
        }
        
        /// <remarks/>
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
    }
}
