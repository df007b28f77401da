#pragma warning disable 1591

namespace ProductstreamItemEditor.ItemSvc {
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Web.Services;
    
    
    public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <summary>
        /// The wrapped, literal settings make the base class send a request element named after the
        /// operation, with one child element per parameter, and read the reply from the matching
        /// response element. The SoapHeader attribute adds the value held in the
        /// SecurityHeaderValue member as a SOAP header on each call, so that member should be set
        /// before the first call.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/UpdateUnitOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  void UpdateUnitOfMeasure(UnitOfMeasure UofM) {
            // Invoke serializes UofM into the request and blocks until the reply comes back,
            // throwing on a SOAP fault or a transport error. This operation returns no value, so
            // nothing in the result array is read.
            object[] results = this.Invoke("UpdateUnitOfMeasure", new object[] {
                        UofM});
        }
        
        /// <summary>
        /// Starts the same request without blocking; callback and asyncState go to the base class
        /// unchanged. Keep the returned IAsyncResult, because only EndUpdateUnitOfMeasure completes
        /// the call and reports its outcome.
        /// </summary>
        public System.IAsyncResult BeginUpdateUnitOfMeasure(UnitOfMeasure UofM, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateUnitOfMeasure", new object[] {
                        UofM}, callback, asyncState);
        }
        
        /// <summary>
        /// Blocks until the call started by BeginUpdateUnitOfMeasure finishes. EndInvoke rethrows
        /// any error the request raised, so in the Begin/End style a failure is only seen by
        /// calling this method.
        /// </summary>
        public void EndUpdateUnitOfMeasure(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        /// <summary>
        /// Shortcut for the event-based style with no user state, so the completion event reports a
        /// null UserState.
        /// </summary>
        public void UpdateUnitOfMeasureAsync(UnitOfMeasure UofM) {
            this.UpdateUnitOfMeasureAsync(UofM, null);
        }
        
        public void UpdateUnitOfMeasureAsync(UnitOfMeasure UofM, object userState) {
            // The completion delegate is built the first time an event-style update runs and is
            // reused by later calls. It must exist before InvokeAsync, because the base class
            // posts the finished call to it.
            if ((this.UpdateUnitOfMeasureOperationCompleted == null)) {
                this.UpdateUnitOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateUnitOfMeasureOperationCompleted);
            }
            // InvokeAsync returns at once. When the reply or an error arrives,
            // OnUpdateUnitOfMeasureOperationCompleted runs through the synchronization context
            // that was current here, so a caller on a UI thread gets the event back on that
            // thread. userState comes back unchanged in the event arguments, which lets
            // overlapping calls be told apart.
            this.InvokeAsync("UpdateUnitOfMeasure", new object[] {
                        UofM}, this.UpdateUnitOfMeasureOperationCompleted, userState);
        }
        
        /// <summary>
        /// Runs when the asynchronous update ends. If nothing is subscribed to
        /// UpdateUnitOfMeasureCompleted, the outcome is dropped, including any error.
        /// </summary>
        private void OnUpdateUnitOfMeasureOperationCompleted(object arg) {
            if ((this.UpdateUnitOfMeasureCompleted != null)) {
                // The argument posted by InvokeAsync is an InvokeCompletedEventArgs. Only its
                // Error, Cancelled and UserState are copied into a plain AsyncCompletedEventArgs,
                // because a void operation has no result to pass on.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateUnitOfMeasureCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Fetches a single UnitOfMeasure by its numeric id; uomID is sent as a long element inside
        /// the wrapped request.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetUnitOfMeasureById", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  UnitOfMeasure GetUnitOfMeasureById(long uomID) {
            object[] results = this.Invoke("GetUnitOfMeasureById", new object[] {
                        uomID});
            // The wrapped reply holds one return value, which the base class places at index 0
            // after deserializing it as this method's declared return type, UnitOfMeasure.
            return ((UnitOfMeasure)(results[0]));
        }
        
        /// <summary>
        /// Begin half of the non-blocking style; pass the returned IAsyncResult to
        /// EndGetUnitOfMeasureById to get the unit back.
        /// </summary>
        public System.IAsyncResult BeginGetUnitOfMeasureById(long uomID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetUnitOfMeasureById", new object[] {
                        uomID}, callback, asyncState);
        }
        
        /// <summary>
        /// Waits if the reply has not yet arrived, rethrows any fault from the request, then reads
        /// the unit from index 0 just as the blocking method does.
        /// </summary>
        public UnitOfMeasure EndGetUnitOfMeasureById(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure)(results[0]));
        }
        
        public void GetUnitOfMeasureByIdAsync(long uomID) {
            this.GetUnitOfMeasureByIdAsync(uomID, null);
        }
        
        /// <summary>
        /// Same lazy, create-once setup of the completion delegate as for the update call, applied
        /// to this operation's own field.
        /// </summary>
        public void GetUnitOfMeasureByIdAsync(long uomID, object userState) {
            if ((this.GetUnitOfMeasureByIdOperationCompleted == null)) {
                this.GetUnitOfMeasureByIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetUnitOfMeasureByIdOperationCompleted);
            }
            this.InvokeAsync("GetUnitOfMeasureById", new object[] {
                        uomID}, this.GetUnitOfMeasureByIdOperationCompleted, userState);
        }
        
        /// <summary>
        /// Runs when an event-style lookup finishes; with no subscriber to
        /// GetUnitOfMeasureByIdCompleted, the fetched unit and any error are discarded.
        /// </summary>
        private void OnGetUnitOfMeasureByIdOperationCompleted(object arg) {
            if ((this.GetUnitOfMeasureByIdCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Unlike the void operations, the raw Results array is passed on to
                // GetUnitOfMeasureByIdCompletedEventArgs along with the error, cancel flag and
                // user state, so subscribers can reach the fetched unit.
                this.GetUnitOfMeasureByIdCompleted(this, new GetUnitOfMeasureByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Takes a single unit-of-measure id, as GetUnitOfMeasureById does, but returns an array of
        /// UnitOfMeasure. The two requests have the same shape and differ only in SOAP action and
        /// return type.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetUnitOfMeasureFamilyByUnitOfMeasureId", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  UnitOfMeasure[] GetUnitOfMeasureFamilyByUnitOfMeasureId(long uomID) {
            object[] results = this.Invoke("GetUnitOfMeasureFamilyByUnitOfMeasureId", new object[] {
                        uomID});
            // The whole array arrives as the single return value at index 0, not spread over
            // several result slots.
            return ((UnitOfMeasure[])(results[0]));
        }
        
        /// <summary>
        /// Begin half of the non-blocking family lookup; EndGetUnitOfMeasureFamilyByUnitOfMeasureId
        /// must be called with the returned IAsyncResult.
        /// </summary>
        public System.IAsyncResult BeginGetUnitOfMeasureFamilyByUnitOfMeasureId(long uomID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetUnitOfMeasureFamilyByUnitOfMeasureId", new object[] {
                        uomID}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault from the request, then reads the array from index 0 as the blocking
        /// method does.
        /// </summary>
        public UnitOfMeasure[] EndGetUnitOfMeasureFamilyByUnitOfMeasureId(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public void GetUnitOfMeasureFamilyByUnitOfMeasureIdAsync(long uomID) {
            this.GetUnitOfMeasureFamilyByUnitOfMeasureIdAsync(uomID, null);
        }
        
        /// <summary>
        /// Reuses this operation's completion delegate once it has been created, and sends the same
        /// single-id request as the blocking call.
        /// </summary>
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
                // Results goes into GetUnitOfMeasureFamilyByUnitOfMeasureIdCompletedEventArgs so
                // subscribers can reach the returned array.
                this.GetUnitOfMeasureFamilyByUnitOfMeasureIdCompleted(this, new GetUnitOfMeasureFamilyByUnitOfMeasureIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Takes no arguments, so the wrapped request is an empty operation element. The reply is
        /// an array of UnitOfMeasure.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllBaseUnitsOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  UnitOfMeasure[] GetAllBaseUnitsOfMeasure() {
            // An empty parameter array matches the zero parameters declared on this operation.
            object[] results = this.Invoke("GetAllBaseUnitsOfMeasure", new object[0]);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        /// <summary>
        /// Non-blocking start of the parameterless call, again with an empty parameter array.
        /// </summary>
        public System.IAsyncResult BeginGetAllBaseUnitsOfMeasure(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllBaseUnitsOfMeasure", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault from the request, then reads the array from index 0.
        /// </summary>
        public UnitOfMeasure[] EndGetAllBaseUnitsOfMeasure(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public void GetAllBaseUnitsOfMeasureAsync() {
            this.GetAllBaseUnitsOfMeasureAsync(null);
        }
        
        /// <summary>
        /// Builds this operation's completion delegate on first use, then starts the parameterless
        /// request.
        /// </summary>
        public void GetAllBaseUnitsOfMeasureAsync(object userState) {
            if ((this.GetAllBaseUnitsOfMeasureOperationCompleted == null)) {
                this.GetAllBaseUnitsOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllBaseUnitsOfMeasureOperationCompleted);
            }
            this.InvokeAsync("GetAllBaseUnitsOfMeasure", new object[0], this.GetAllBaseUnitsOfMeasureOperationCompleted, userState);
        }
        
        private void OnGetAllBaseUnitsOfMeasureOperationCompleted(object arg) {
            if ((this.GetAllBaseUnitsOfMeasureCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results goes into GetAllBaseUnitsOfMeasureCompletedEventArgs together with the
                // error, cancel flag and user state.
                this.GetAllBaseUnitsOfMeasureCompleted(this, new GetAllBaseUnitsOfMeasureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Built the same way as GetAllBaseUnitsOfMeasure in every style; only the SOAP action and
        /// the operation name passed to the base class differ, so a mistyped name string would
        /// silently call the other operation.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetAllUnitsOfMeasure", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  UnitOfMeasure[] GetAllUnitsOfMeasure() {
            // Parameterless, like the base-units call; the reply is again a single array at index
            // 0.
            object[] results = this.Invoke("GetAllUnitsOfMeasure", new object[0]);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        /// <summary>
        /// Begin half; EndGetAllUnitsOfMeasure must receive the returned IAsyncResult.
        /// </summary>
        public System.IAsyncResult BeginGetAllUnitsOfMeasure(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllUnitsOfMeasure", new object[0], callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault, then reads the array from index 0.
        /// </summary>
        public UnitOfMeasure[] EndGetAllUnitsOfMeasure(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((UnitOfMeasure[])(results[0]));
        }
        
        public void GetAllUnitsOfMeasureAsync() {
            this.GetAllUnitsOfMeasureAsync(null);
        }
        
        /// <summary>
        /// Lazy setup of this operation's own completion delegate, then the non-blocking request.
        /// </summary>
        public void GetAllUnitsOfMeasureAsync(object userState) {
            if ((this.GetAllUnitsOfMeasureOperationCompleted == null)) {
                this.GetAllUnitsOfMeasureOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllUnitsOfMeasureOperationCompleted);
            }
            this.InvokeAsync("GetAllUnitsOfMeasure", new object[0], this.GetAllUnitsOfMeasureOperationCompleted, userState);
        }
        
        private void OnGetAllUnitsOfMeasureOperationCompleted(object arg) {
            if ((this.GetAllUnitsOfMeasureCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results goes into GetAllUnitsOfMeasureCompletedEventArgs so subscribers can read
                // the array.
                this.GetAllUnitsOfMeasureCompleted(this, new GetAllUnitsOfMeasureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends one NumSchmType value sc and returns an array of NumSchm as the single result.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/GetNumberingSchemesBySchemeCategory", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  NumSchm[] GetNumberingSchemesBySchemeCategory(NumSchmType sc) {
            object[] results = this.Invoke("GetNumberingSchemesBySchemeCategory", new object[] {
                        sc});
            // The NumSchm array is read from index 0 of the result array.
            return ((NumSchm[])(results[0]));
        }
        
        /// <summary>
        /// Begin half; the scheme array comes back through EndGetNumberingSchemesBySchemeCategory.
        /// </summary>
        public System.IAsyncResult BeginGetNumberingSchemesBySchemeCategory(NumSchmType sc, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetNumberingSchemesBySchemeCategory", new object[] {
                        sc}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault, then reads the array from index 0.
        /// </summary>
        public NumSchm[] EndGetNumberingSchemesBySchemeCategory(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm[])(results[0]));
        }
        
        public void GetNumberingSchemesBySchemeCategoryAsync(NumSchmType sc) {
            this.GetNumberingSchemesBySchemeCategoryAsync(sc, null);
        }
        
        /// <summary>
        /// Creates this operation's completion delegate on first use; sc is sent exactly as in the
        /// blocking call.
        /// </summary>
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
                // Results goes into GetNumberingSchemesBySchemeCategoryCompletedEventArgs, which
                // carries the scheme array to subscribers.
                this.GetNumberingSchemesBySchemeCategoryCompleted(this, new GetNumberingSchemesBySchemeCategoryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends an item master id, a numbering scheme id and the fieldInputs strings, and returns
        /// the single ItemNum from the reply. fieldInputs is written as a sequence of string
        /// elements in array order.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemNumber", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  ItemNum AddItemNumber(long itemMasterId, long numberingSchemeId, string[] fieldInputs) {
            // The order of this array must follow the declared parameter order, because the base
            // class maps the values to request elements by position.
            object[] results = this.Invoke("AddItemNumber", new object[] {
                        itemMasterId,
                        numberingSchemeId,
                        fieldInputs});
            // The ItemNum returned by the service is read from index 0.
            return ((ItemNum)(results[0]));
        }
        
        /// <summary>
        /// Non-blocking form; the three values go out in the same order as in the blocking call.
        /// </summary>
        public System.IAsyncResult BeginAddItemNumber(long itemMasterId, long numberingSchemeId, string[] fieldInputs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemNumber", new object[] {
                        itemMasterId,
                        numberingSchemeId,
                        fieldInputs}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault, then reads the ItemNum from index 0.
        /// </summary>
        public ItemNum EndAddItemNumber(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemNum)(results[0]));
        }
        
        public void AddItemNumberAsync(long itemMasterId, long numberingSchemeId, string[] fieldInputs) {
            this.AddItemNumberAsync(itemMasterId, numberingSchemeId, fieldInputs, null);
        }
        
        /// <summary>
        /// Lazy completion-delegate setup, then the same three-value request sent without blocking.
        /// </summary>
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
                // Results goes into AddItemNumberCompletedEventArgs so subscribers can reach the
                // created ItemNum.
                this.AddItemNumberCompleted(this, new AddItemNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The two XmlArrayItem attributes lay out the jagged fieldInputs: at nesting level 0 each
        /// inner array becomes a StringArray element, and at level 1 each string in it becomes an
        /// Items element. IsNullable false means a null string is left out rather than written as
        /// nil. For example, {{"A","B"},{"C"}} becomes two StringArray elements, the first holding
        /// Items A and B and the second holding Items C.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddItemNumbers", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  ItemNum[] AddItemNumbers(long[] itemMasterIds, long[] numberingSchemeIds, [System.Xml.Serialization.XmlArrayItemAttribute("Items", IsNullable=false, NestingLevel=1)] [System.Xml.Serialization.XmlArrayItemAttribute("StringArray", NestingLevel=0)] string[][] fieldInputs) {
            // The three arrays are sent as given; nothing here checks that their lengths agree.
            object[] results = this.Invoke("AddItemNumbers", new object[] {
                        itemMasterIds,
                        numberingSchemeIds,
                        fieldInputs});
            // The reply is read from index 0 as an ItemNum array.
            return ((ItemNum[])(results[0]));
        }
        
        /// <summary>
        /// This overload has no serialization attributes of its own. The base class finds the
        /// operation by the name AddItemNumbers, so the nested StringArray/Items layout declared on
        /// the blocking method still applies.
        /// </summary>
        public System.IAsyncResult BeginAddItemNumbers(long[] itemMasterIds, long[] numberingSchemeIds, string[][] fieldInputs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddItemNumbers", new object[] {
                        itemMasterIds,
                        numberingSchemeIds,
                        fieldInputs}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault, then reads the ItemNum array from index 0.
        /// </summary>
        public ItemNum[] EndAddItemNumbers(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ItemNum[])(results[0]));
        }
        
        public void AddItemNumbersAsync(long[] itemMasterIds, long[] numberingSchemeIds, string[][] fieldInputs) {
            this.AddItemNumbersAsync(itemMasterIds, numberingSchemeIds, fieldInputs, null);
        }
        
        /// <summary>
        /// As with BeginAddItemNumbers, the jagged array is serialized using the attributes on the
        /// blocking method, because InvokeAsync looks up the operation by name.
        /// </summary>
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
                // Results goes into AddItemNumbersCompletedEventArgs so subscribers can reach the
                // ItemNum array.
                this.AddItemNumbersCompleted(this, new AddItemNumbersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends schemeIds as a long array and returns the NumSchm array from the reply.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/ActivateNumberingSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  NumSchm[] ActivateNumberingSchemes(long[] schemeIds) {
            object[] results = this.Invoke("ActivateNumberingSchemes", new object[] {
                        schemeIds});
            // The scheme array is read from index 0.
            return ((NumSchm[])(results[0]));
        }
        
        /// <summary>
        /// Begin half; EndActivateNumberingSchemes must receive the returned IAsyncResult.
        /// </summary>
        public System.IAsyncResult BeginActivateNumberingSchemes(long[] schemeIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ActivateNumberingSchemes", new object[] {
                        schemeIds}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault, then reads the scheme array from index 0.
        /// </summary>
        public NumSchm[] EndActivateNumberingSchemes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm[])(results[0]));
        }
        
        public void ActivateNumberingSchemesAsync(long[] schemeIds) {
            this.ActivateNumberingSchemesAsync(schemeIds, null);
        }
        
        /// <summary>
        /// Lazy completion-delegate setup, then the same schemeIds request sent without blocking.
        /// </summary>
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
                // Results goes into ActivateNumberingSchemesCompletedEventArgs so subscribers can
                // reach the returned schemes.
                this.ActivateNumberingSchemesCompleted(this, new ActivateNumberingSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Same signature and shape as ActivateNumberingSchemes in every style. Only the SOAP
        /// action and the operation name string tell them apart, so those names must stay matched
        /// in each method of this group.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeactivateNumberingSchemes", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  NumSchm[] DeactivateNumberingSchemes(long[] schemeIds) {
            object[] results = this.Invoke("DeactivateNumberingSchemes", new object[] {
                        schemeIds});
            // The scheme array is read from index 0.
            return ((NumSchm[])(results[0]));
        }
        
        public System.IAsyncResult BeginDeactivateNumberingSchemes(long[] schemeIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeactivateNumberingSchemes", new object[] {
                        schemeIds}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault, then reads the scheme array from index 0.
        /// </summary>
        public NumSchm[] EndDeactivateNumberingSchemes(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm[])(results[0]));
        }
        
        public void DeactivateNumberingSchemesAsync(long[] schemeIds) {
            this.DeactivateNumberingSchemesAsync(schemeIds, null);
        }
        
        /// <summary>
        /// Lazy completion-delegate setup, then the schemeIds request sent without blocking.
        /// </summary>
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
                // Results goes into DeactivateNumberingSchemesCompletedEventArgs so subscribers
                // can reach the returned schemes.
                this.DeactivateNumberingSchemesCompleted(this, new DeactivateNumberingSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends itemMasterIds as a long array; the operation returns no value.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/DeleteUnusedItemNumbers", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  void DeleteUnusedItemNumbers(long[] itemMasterIds) {
            // The result of Invoke is discarded here, but a SOAP fault or transport error is still
            // thrown from Invoke to the caller.
            this.Invoke("DeleteUnusedItemNumbers", new object[] {
                        itemMasterIds});
        }
        
        public System.IAsyncResult BeginDeleteUnusedItemNumbers(long[] itemMasterIds, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeleteUnusedItemNumbers", new object[] {
                        itemMasterIds}, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the call started by BeginDeleteUnusedItemNumbers and rethrows any error; there
        /// is no result to return.
        /// </summary>
        public void EndDeleteUnusedItemNumbers(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void DeleteUnusedItemNumbersAsync(long[] itemMasterIds) {
            this.DeleteUnusedItemNumbersAsync(itemMasterIds, null);
        }
        
        /// <summary>
        /// Lazy completion-delegate setup, then the non-blocking request.
        /// </summary>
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
                // As for the update call, only error, cancel and user-state details go out, in a
                // plain AsyncCompletedEventArgs.
                this.DeleteUnusedItemNumbersCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends a single scheme id; the operation returns no value, so callers learn of success
        /// only from the absence of an exception or error.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/SetDefaultNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  void SetDefaultNumberingScheme(long schemeId) {
            // Invoke still throws on a fault even though its result is ignored.
            this.Invoke("SetDefaultNumberingScheme", new object[] {
                        schemeId});
        }
        
        public System.IAsyncResult BeginSetDefaultNumberingScheme(long schemeId, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetDefaultNumberingScheme", new object[] {
                        schemeId}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any error from the call started by BeginSetDefaultNumberingScheme.
        /// </summary>
        public void EndSetDefaultNumberingScheme(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void SetDefaultNumberingSchemeAsync(long schemeId) {
            this.SetDefaultNumberingSchemeAsync(schemeId, null);
        }
        
        /// <summary>
        /// Lazy completion-delegate setup, then the schemeId request sent without blocking.
        /// </summary>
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
                // A plain AsyncCompletedEventArgs is used because there is no result to pass on.
                this.SetDefaultNumberingSchemeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Sends a NumSchm as nsd and returns the NumSchm from the reply. Only the blocking and
        /// Begin/End styles appear for this operation here.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/04/25/2006/AddNumberingScheme", RequestNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", ResponseNamespace="http://AutodeskDM/Services/ItemService/04/25/2006/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public  NumSchm AddNumberingScheme(NumSchm nsd) {
            object[] results = this.Invoke("AddNumberingScheme", new object[] {
                        nsd});
            // The returned scheme is read from index 0.
            return ((NumSchm)(results[0]));
        }
        
        /// <summary>
        /// Begin half; EndAddNumberingScheme must receive the returned IAsyncResult.
        /// </summary>
        public System.IAsyncResult BeginAddNumberingScheme(NumSchm nsd, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddNumberingScheme", new object[] {
                        nsd}, callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any fault, then reads the NumSchm from index 0 as the blocking method does.
        /// </summary>
        public NumSchm EndAddNumberingScheme(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((NumSchm)(results[0]));
        }
    }
}

#pragma warning restore 1591
