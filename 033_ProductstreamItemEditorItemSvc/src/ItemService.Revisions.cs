namespace ProductstreamItemEditor.ItemSvc {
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
    [System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/04/25/2006/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/SetItemRevisionFormat", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SetItemRevisionFormat(long revisionFormatID) {
            this.Invoke("SetItemRevisionFormat", new object[] {
                        revisionFormatID});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSetItemRevisionFormat(long revisionFormatID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetItemRevisionFormat", new object[] {
                        revisionFormatID}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndSetItemRevisionFormat(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        public void SetItemRevisionFormatAsync(long revisionFormatID) {
            this.SetItemRevisionFormatAsync(revisionFormatID, null);
        }
        
        /// <remarks/>
        public void SetItemRevisionFormatAsync(long revisionFormatID, object userState) {
            if ((this.SetItemRevisionFormatOperationCompleted == null)) {
                this.SetItemRevisionFormatOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetItemRevisionFormatOperationCompleted);
            }
            this.InvokeAsync("SetItemRevisionFormat", new object[] {
                        revisionFormatID}, this.SetItemRevisionFormatOperationCompleted, userState);
        }
        
        private void OnSetItemRevisionFormatOperationCompleted(object arg) {
            if ((this.SetItemRevisionFormatCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SetItemRevisionFormatCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetDefaultRevisionFormatId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public long GetDefaultRevisionFormatId() {
            object[] results = this.Invoke("GetDefaultRevisionFormatId", new object[0]);
            return ((long)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetDefaultRevisionFormatId(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetDefaultRevisionFormatId", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public long EndGetDefaultRevisionFormatId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((long)(results[0]));
        }
        
        /// <remarks/>
        public void GetDefaultRevisionFormatIdAsync() {
            this.GetDefaultRevisionFormatIdAsync(null);
        }
        
        /// <remarks/>
        public void GetDefaultRevisionFormatIdAsync(object userState) {
            if ((this.GetDefaultRevisionFormatIdOperationCompleted == null)) {
                this.GetDefaultRevisionFormatIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetDefaultRevisionFormatIdOperationCompleted);
            }
            this.InvokeAsync("GetDefaultRevisionFormatId", new object[0], this.GetDefaultRevisionFormatIdOperationCompleted, userState);
        }
        
        private void OnGetDefaultRevisionFormatIdOperationCompleted(object arg) {
            if ((this.GetDefaultRevisionFormatIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetDefaultRevisionFormatIdCompleted(this, new GetDefaultRevisionFormatIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllRevisionFormats", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevFormat[] GetAllRevisionFormats() {
            object[] results = this.Invoke("GetAllRevisionFormats", new object[0]);
            return ((RevFormat[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAllRevisionFormats(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllRevisionFormats", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public RevFormat[] EndGetAllRevisionFormats(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((RevFormat[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllRevisionFormatsAsync() {
            this.GetAllRevisionFormatsAsync(null);
        }
        
        /// <remarks/>
        public void GetAllRevisionFormatsAsync(object userState) {
            if ((this.GetAllRevisionFormatsOperationCompleted == null)) {
                this.GetAllRevisionFormatsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllRevisionFormatsOperationCompleted);
            }
            this.InvokeAsync("GetAllRevisionFormats", new object[0], this.GetAllRevisionFormatsOperationCompleted, userState);
        }
        
        private void OnGetAllRevisionFormatsOperationCompleted(object arg) {
            if ((this.GetAllRevisionFormatsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllRevisionFormatsCompleted(this, new GetAllRevisionFormatsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddRevisionFormat", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevFormat AddRevisionFormat(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride) {
            object[] results = this.Invoke("AddRevisionFormat", new object[] {
                        name,
                        sequenceSchemeId,
                        sequenceSchemeSeparatorArray,
                        initialRevisionOverride});
            return ((RevFormat)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAddRevisionFormat(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddRevisionFormat", new object[] {
                        name,
                        sequenceSchemeId,
                        sequenceSchemeSeparatorArray,
                        initialRevisionOverride}, callback, asyncState);
        }
        
        /// <remarks/>
        public RevFormat EndAddRevisionFormat(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((RevFormat)(results[0]));
        }
        
        /// <remarks/>
        public void AddRevisionFormatAsync(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride) {
            this.AddRevisionFormatAsync(name, sequenceSchemeId, sequenceSchemeSeparatorArray, initialRevisionOverride, null);
        }
        
        /// <remarks/>
        public void AddRevisionFormatAsync(string name, long sequenceSchemeId, char[] sequenceSchemeSeparatorArray, string initialRevisionOverride, object userState) {
            if ((this.AddRevisionFormatOperationCompleted == null)) {
                this.AddRevisionFormatOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddRevisionFormatOperationCompleted);
            }
            this.InvokeAsync("AddRevisionFormat", new object[] {
                        name,
                        sequenceSchemeId,
                        sequenceSchemeSeparatorArray,
                        initialRevisionOverride}, this.AddRevisionFormatOperationCompleted, userState);
        }
        
        private void OnAddRevisionFormatOperationCompleted(object arg) {
            if ((this.AddRevisionFormatCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddRevisionFormatCompleted(this, new AddRevisionFormatCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllRevisionSequenceSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevSeqSchm[] GetAllRevisionSequenceSchemes() {
            object[] results = this.Invoke("GetAllRevisionSequenceSchemes", new object[0]);
            return ((RevSeqSchm[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetAllRevisionSequenceSchemes(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllRevisionSequenceSchemes", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public RevSeqSchm[] EndGetAllRevisionSequenceSchemes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((RevSeqSchm[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAllRevisionSequenceSchemesAsync() {
            this.GetAllRevisionSequenceSchemesAsync(null);
        }
        
        /// <remarks/>
        public void GetAllRevisionSequenceSchemesAsync(object userState) {
            if ((this.GetAllRevisionSequenceSchemesOperationCompleted == null)) {
                this.GetAllRevisionSequenceSchemesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllRevisionSequenceSchemesOperationCompleted);
            }
            this.InvokeAsync("GetAllRevisionSequenceSchemes", new object[0], this.GetAllRevisionSequenceSchemesOperationCompleted, userState);
        }
        
        private void OnGetAllRevisionSequenceSchemesOperationCompleted(object arg) {
            if ((this.GetAllRevisionSequenceSchemesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllRevisionSequenceSchemesCompleted(this, new GetAllRevisionSequenceSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddRevisionSequenceScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RevSeqSchm AddRevisionSequenceScheme(string name, string[] labelArray) {
            object[] results = this.Invoke("AddRevisionSequenceScheme", new object[] {
                        name,
                        labelArray});
            return ((RevSeqSchm)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAddRevisionSequenceScheme(string name, string[] labelArray, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddRevisionSequenceScheme", new object[] {
                        name,
                        labelArray}, callback, asyncState);
        }
        
        /// <remarks/>
        public RevSeqSchm EndAddRevisionSequenceScheme(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((RevSeqSchm)(results[0]));
        }
        
        /// <remarks/>
        public void AddRevisionSequenceSchemeAsync(string name, string[] labelArray) {
            this.AddRevisionSequenceSchemeAsync(name, labelArray, null);
        }
        
        /// <remarks/>
        public void AddRevisionSequenceSchemeAsync(string name, string[] labelArray, object userState) {
            if ((this.AddRevisionSequenceSchemeOperationCompleted == null)) {
                this.AddRevisionSequenceSchemeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddRevisionSequenceSchemeOperationCompleted);
            }
            this.InvokeAsync("AddRevisionSequenceScheme", new object[] {
                        name,
                        labelArray}, this.AddRevisionSequenceSchemeOperationCompleted, userState);
        }
        
        private void OnAddRevisionSequenceSchemeOperationCompleted(object arg) {
            if ((this.AddRevisionSequenceSchemeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddRevisionSequenceSchemeCompleted(this, new AddRevisionSequenceSchemeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/EditItemLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] EditItemLifeCycleStates(long[] itemRevisionIds) {
            object[] results = this.Invoke("EditItemLifeCycleStates", new object[] {
                        itemRevisionIds});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginEditItemLifeCycleStates(long[] itemRevisionIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("EditItemLifeCycleStates", new object[] {
                        itemRevisionIds}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndEditItemLifeCycleStates(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void EditItemLifeCycleStatesAsync(long[] itemRevisionIds) {
            this.EditItemLifeCycleStatesAsync(itemRevisionIds, null);
        }
        
        /// <remarks/>
        public void EditItemLifeCycleStatesAsync(long[] itemRevisionIds, object userState) {
            if ((this.EditItemLifeCycleStatesOperationCompleted == null)) {
                this.EditItemLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEditItemLifeCycleStatesOperationCompleted);
            }
            this.InvokeAsync("EditItemLifeCycleStates", new object[] {
                        itemRevisionIds}, this.EditItemLifeCycleStatesOperationCompleted, userState);
        }
        
        private void OnEditItemLifeCycleStatesOperationCompleted(object arg) {
            if ((this.EditItemLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EditItemLifeCycleStatesCompleted(this, new EditItemLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateLifeCycleStates", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateLifeCycleStates(long[] itemIds, long lifeCycleState, bool applyToChildren, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] primaryRestrictions, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] warnings, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] optionalRestrictions, out Item[] optionalItems) {
            object[] results = this.Invoke("UpdateLifeCycleStates", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren});
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            optionalItems = ((Item[])(results[4]));
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateLifeCycleStates(long[] itemIds, long lifeCycleState, bool applyToChildren, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateLifeCycleStates", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndUpdateLifeCycleStates(System.IAsyncResult asyncResult, out ProductRestric[] primaryRestrictions, out ProductRestric[] warnings, out ProductRestric[] optionalRestrictions, out Item[] optionalItems) {
            object[] results = this.EndInvoke(asyncResult);
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            optionalItems = ((Item[])(results[4]));
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAsync(long[] itemIds, long lifeCycleState, bool applyToChildren) {
            this.UpdateLifeCycleStatesAsync(itemIds, lifeCycleState, applyToChildren, null);
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, object userState) {
            if ((this.UpdateLifeCycleStatesOperationCompleted == null)) {
                this.UpdateLifeCycleStatesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleStatesOperationCompleted);
            }
            this.InvokeAsync("UpdateLifeCycleStates", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren}, this.UpdateLifeCycleStatesOperationCompleted, userState);
        }
        
        private void OnUpdateLifeCycleStatesOperationCompleted(object arg) {
            if ((this.UpdateLifeCycleStatesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateLifeCycleStatesCompleted(this, new UpdateLifeCycleStatesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateLifeCycleStatesAndEffectivi" +
            "ty", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateLifeCycleStatesAndEffectivity(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] primaryRestrictions, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] warnings, [System.Xml.Serialization.XmlArrayItemAttribute("Restrics", IsNullable=false)] out ProductRestric[] optionalRestrictions, out Item[] optionalItems) {
            object[] results = this.Invoke("UpdateLifeCycleStatesAndEffectivity", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren,
                        effectiveStart,
                        effectiveEnd});
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            optionalItems = ((Item[])(results[4]));
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateLifeCycleStatesAndEffectivity(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateLifeCycleStatesAndEffectivity", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren,
                        effectiveStart,
                        effectiveEnd}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndUpdateLifeCycleStatesAndEffectivity(System.IAsyncResult asyncResult, out ProductRestric[] primaryRestrictions, out ProductRestric[] warnings, out ProductRestric[] optionalRestrictions, out Item[] optionalItems) {
            object[] results = this.EndInvoke(asyncResult);
            primaryRestrictions = ((ProductRestric[])(results[1]));
            warnings = ((ProductRestric[])(results[2]));
            optionalRestrictions = ((ProductRestric[])(results[3]));
            optionalItems = ((Item[])(results[4]));
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAndEffectivityAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd) {
            this.UpdateLifeCycleStatesAndEffectivityAsync(itemIds, lifeCycleState, applyToChildren, effectiveStart, effectiveEnd, null);
        }
        
        /// <remarks/>
        public void UpdateLifeCycleStatesAndEffectivityAsync(long[] itemIds, long lifeCycleState, bool applyToChildren, System.DateTime effectiveStart, System.DateTime effectiveEnd, object userState) {
            if ((this.UpdateLifeCycleStatesAndEffectivityOperationCompleted == null)) {
                this.UpdateLifeCycleStatesAndEffectivityOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateLifeCycleStatesAndEffectivityOperationCompleted);
            }
            this.InvokeAsync("UpdateLifeCycleStatesAndEffectivity", new object[] {
                        itemIds,
                        lifeCycleState,
                        applyToChildren,
                        effectiveStart,
                        effectiveEnd}, this.UpdateLifeCycleStatesAndEffectivityOperationCompleted, userState);
        }
        
        private void OnUpdateLifeCycleStatesAndEffectivityOperationCompleted(object arg) {
            if ((this.UpdateLifeCycleStatesAndEffectivityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateLifeCycleStatesAndEffectivityCompleted(this, new UpdateLifeCycleStatesAndEffectivityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemEffectivitie" +
            "s", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item[] UpdateAndCommitItemEffectivities(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges) {
            object[] results = this.Invoke("UpdateAndCommitItemEffectivities", new object[] {
                        itemRevisionIds,
                        effectiveStarts,
                        effectiveEnds,
                        commitChanges});
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateAndCommitItemEffectivities(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItemEffectivities", new object[] {
                        itemRevisionIds,
                        effectiveStarts,
                        effectiveEnds,
                        commitChanges}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item[] EndUpdateAndCommitItemEffectivities(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item[])(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivitiesAsync(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges) {
            this.UpdateAndCommitItemEffectivitiesAsync(itemRevisionIds, effectiveStarts, effectiveEnds, commitChanges, null);
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivitiesAsync(long[] itemRevisionIds, System.DateTime[] effectiveStarts, System.DateTime[] effectiveEnds, bool commitChanges, object userState) {
            if ((this.UpdateAndCommitItemEffectivitiesOperationCompleted == null)) {
                this.UpdateAndCommitItemEffectivitiesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemEffectivitiesOperationCompleted);
            }
            this.InvokeAsync("UpdateAndCommitItemEffectivities", new object[] {
                        itemRevisionIds,
                        effectiveStarts,
                        effectiveEnds,
                        commitChanges}, this.UpdateAndCommitItemEffectivitiesOperationCompleted, userState);
        }
        
        private void OnUpdateAndCommitItemEffectivitiesOperationCompleted(object arg) {
            if ((this.UpdateAndCommitItemEffectivitiesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateAndCommitItemEffectivitiesCompleted(this, new UpdateAndCommitItemEffectivitiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateAndCommitItemEffectivit" +
            "y", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public Item UpdateAndCommitItemEffectivity(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges) {
            object[] results = this.Invoke("UpdateAndCommitItemEffectivity", new object[] {
                        itemRevisionId,
                        effectiveStart,
                        effectiveEnd,
                        commitChanges});
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginUpdateAndCommitItemEffectivity(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateAndCommitItemEffectivity", new object[] {
                        itemRevisionId,
                        effectiveStart,
                        effectiveEnd,
                        commitChanges}, callback, asyncState);
        }
        
        /// <remarks/>
        public Item EndUpdateAndCommitItemEffectivity(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Item)(results[0]));
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivityAsync(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges) {
            this.UpdateAndCommitItemEffectivityAsync(itemRevisionId, effectiveStart, effectiveEnd, commitChanges, null);
        }
        
        /// <remarks/>
        public void UpdateAndCommitItemEffectivityAsync(long itemRevisionId, System.DateTime effectiveStart, System.DateTime effectiveEnd, bool commitChanges, object userState) {
            if ((this.UpdateAndCommitItemEffectivityOperationCompleted == null)) {
                this.UpdateAndCommitItemEffectivityOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateAndCommitItemEffectivityOperationCompleted);
            }
            this.InvokeAsync("UpdateAndCommitItemEffectivity", new object[] {
                        itemRevisionId,
                        effectiveStart,
                        effectiveEnd,
                        commitChanges}, this.UpdateAndCommitItemEffectivityOperationCompleted, userState);
        }
    }
}
