#pragma warning disable 1591

namespace ProductstreamItemImport.PackageSvc {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="PackageServiceSoap", Namespace="http://AutodeskDM/Services/PackageService/01/02/2007/")]
    public class PackageService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        private SecurityHeader securityHeaderValueField;
        
        private System.Threading.SendOrPostCallback GetMSMQConfigurationOperationCompleted;
        
        private System.Threading.SendOrPostCallback SetMSMQConfigurationOperationCompleted;
        
        private System.Threading.SendOrPostCallback TestMSMQConfigurationOperationCompleted;
        
        private System.Threading.SendOrPostCallback CheckExportPermissionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback CheckImportPermissionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllImportSystemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllExportSystemsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetImportJobsByDataSystemOperationCompleted;
        
        private System.Threading.SendOrPostCallback CreateItemsAndBOMFromFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback CreateItemsAndBOMFromUploadedFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateItemsAndBOMOperationCompleted;
        
        private System.Threading.SendOrPostCallback CommitItemsAndBOMOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetItemsAndBOMsFromItemIdsOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddPackageFromItemsAndBOMOperationCompleted;
        
        private System.Threading.SendOrPostCallback DownloadPackageOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddPackageOperationCompleted;
        
        private System.Threading.SendOrPostCallback AddUploadedPackageOperationCompleted;
        
        private System.Threading.SendOrPostCallback UploadFilePartOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeletePackageOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllPackagesOperationCompleted;
        
        private System.Threading.SendOrPostCallback DownloadFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback DownloadFilePartOperationCompleted;
        
        private System.Threading.SendOrPostCallback SendEmailOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetPreviewInfoFromFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetPreviewInfoFromJobOperationCompleted;
        
        private System.Threading.SendOrPostCallback ExportItemsAndBOMOperationCompleted;
        
        private System.Threading.SendOrPostCallback CreateItemsAndBOMFromJobOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;
        
        public PackageService() {
            this.Url = global::ProductstreamItemImport.Properties.Settings.Default.ERPBulkUploaderViaDwf_PackageSvc_PackageService;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public SecurityHeader SecurityHeaderValue {
            get {
                return this.securityHeaderValueField;
            }
            set {
                this.securityHeaderValueField = value;
            }
        }
        
        public new string Url {
            get {
                return base.Url;
            }
            set {
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public event GetMSMQConfigurationCompletedEventHandler GetMSMQConfigurationCompleted;
        
        public event SetMSMQConfigurationCompletedEventHandler SetMSMQConfigurationCompleted;
        
        public event TestMSMQConfigurationCompletedEventHandler TestMSMQConfigurationCompleted;
        
        public event CheckExportPermissionsCompletedEventHandler CheckExportPermissionsCompleted;
        
        public event CheckImportPermissionsCompletedEventHandler CheckImportPermissionsCompleted;
        
        public event GetAllImportSystemsCompletedEventHandler GetAllImportSystemsCompleted;
        
        public event GetAllExportSystemsCompletedEventHandler GetAllExportSystemsCompleted;
        
        public event GetImportJobsByDataSystemCompletedEventHandler GetImportJobsByDataSystemCompleted;
        
        public event CreateItemsAndBOMFromFileCompletedEventHandler CreateItemsAndBOMFromFileCompleted;
        
        public event CreateItemsAndBOMFromUploadedFileCompletedEventHandler CreateItemsAndBOMFromUploadedFileCompleted;
        
        public event UpdateItemsAndBOMCompletedEventHandler UpdateItemsAndBOMCompleted;
        
        public event CommitItemsAndBOMCompletedEventHandler CommitItemsAndBOMCompleted;
        
        public event GetItemsAndBOMsFromItemIdsCompletedEventHandler GetItemsAndBOMsFromItemIdsCompleted;
        
        public event AddPackageFromItemsAndBOMCompletedEventHandler AddPackageFromItemsAndBOMCompleted;
        
        public event DownloadPackageCompletedEventHandler DownloadPackageCompleted;
        
        public event AddPackageCompletedEventHandler AddPackageCompleted;
        
        public event AddUploadedPackageCompletedEventHandler AddUploadedPackageCompleted;
        
        public event UploadFilePartCompletedEventHandler UploadFilePartCompleted;
        
        public event DeletePackageCompletedEventHandler DeletePackageCompleted;
        
        public event GetAllPackagesCompletedEventHandler GetAllPackagesCompleted;
        
        public event DownloadFileCompletedEventHandler DownloadFileCompleted;
        
        public event DownloadFilePartCompletedEventHandler DownloadFilePartCompleted;
        
        public event SendEmailCompletedEventHandler SendEmailCompleted;
        
        public event GetPreviewInfoFromFileCompletedEventHandler GetPreviewInfoFromFileCompleted;
        
        public event GetPreviewInfoFromJobCompletedEventHandler GetPreviewInfoFromJobCompleted;
        
        public event ExportItemsAndBOMCompletedEventHandler ExportItemsAndBOMCompleted;
        
        public event CreateItemsAndBOMFromJobCompletedEventHandler CreateItemsAndBOMFromJobCompleted;

        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetMSMQConfiguration", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public MSMQSettings GetMSMQConfiguration() {
            object[] results = this.Invoke("GetMSMQConfiguration", new object[0]);
            return ((MSMQSettings)(results[0]));
        }
        
        public System.IAsyncResult BeginGetMSMQConfiguration(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetMSMQConfiguration", new object[0], callback, asyncState);
        }
        
        public MSMQSettings EndGetMSMQConfiguration(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((MSMQSettings)(results[0]));
        }
        
        public void GetMSMQConfigurationAsync() {
            this.GetMSMQConfigurationAsync(null);
        }
        
        public void GetMSMQConfigurationAsync(object userState) {
            if ((this.GetMSMQConfigurationOperationCompleted == null)) {
                this.GetMSMQConfigurationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetMSMQConfigurationOperationCompleted);
            }
            this.InvokeAsync("GetMSMQConfiguration", new object[0], this.GetMSMQConfigurationOperationCompleted, userState);
        }
        
        private void OnGetMSMQConfigurationOperationCompleted(object arg) {
            if ((this.GetMSMQConfigurationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetMSMQConfigurationCompleted(this, new GetMSMQConfigurationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/SetMSMQConfiguration", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void SetMSMQConfiguration(MSMQSettings config) {
            this.Invoke("SetMSMQConfiguration", new object[] {
                        config});
        }
        
        public System.IAsyncResult BeginSetMSMQConfiguration(MSMQSettings config, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SetMSMQConfiguration", new object[] {
                        config}, callback, asyncState);
        }
        
        public void EndSetMSMQConfiguration(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void SetMSMQConfigurationAsync(MSMQSettings config) {
            this.SetMSMQConfigurationAsync(config, null);
        }
        
        public void SetMSMQConfigurationAsync(MSMQSettings config, object userState) {
            if ((this.SetMSMQConfigurationOperationCompleted == null)) {
                this.SetMSMQConfigurationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSetMSMQConfigurationOperationCompleted);
            }
            this.InvokeAsync("SetMSMQConfiguration", new object[] {
                        config}, this.SetMSMQConfigurationOperationCompleted, userState);
        }
        
        private void OnSetMSMQConfigurationOperationCompleted(object arg) {
            if ((this.SetMSMQConfigurationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SetMSMQConfigurationCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/TestMSMQConfiguration", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public bool TestMSMQConfiguration(MSMQSettings config) {
            object[] results = this.Invoke("TestMSMQConfiguration", new object[] {
                        config});
            return ((bool)(results[0]));
        }
        
        public System.IAsyncResult BeginTestMSMQConfiguration(MSMQSettings config, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("TestMSMQConfiguration", new object[] {
                        config}, callback, asyncState);
        }
        
        public bool EndTestMSMQConfiguration(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        public void TestMSMQConfigurationAsync(MSMQSettings config) {
            this.TestMSMQConfigurationAsync(config, null);
        }
        
        public void TestMSMQConfigurationAsync(MSMQSettings config, object userState) {
            if ((this.TestMSMQConfigurationOperationCompleted == null)) {
                this.TestMSMQConfigurationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnTestMSMQConfigurationOperationCompleted);
            }
            this.InvokeAsync("TestMSMQConfiguration", new object[] {
                        config}, this.TestMSMQConfigurationOperationCompleted, userState);
        }
        
        private void OnTestMSMQConfigurationOperationCompleted(object arg) {
            if ((this.TestMSMQConfigurationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.TestMSMQConfigurationCompleted(this, new TestMSMQConfigurationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/CheckExportPermissions", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void CheckExportPermissions() {
            this.Invoke("CheckExportPermissions", new object[0]);
        }
        
        public System.IAsyncResult BeginCheckExportPermissions(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CheckExportPermissions", new object[0], callback, asyncState);
        }
        
        public void EndCheckExportPermissions(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void CheckExportPermissionsAsync() {
            this.CheckExportPermissionsAsync(null);
        }
        
        public void CheckExportPermissionsAsync(object userState) {
            if ((this.CheckExportPermissionsOperationCompleted == null)) {
                this.CheckExportPermissionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCheckExportPermissionsOperationCompleted);
            }
            this.InvokeAsync("CheckExportPermissions", new object[0], this.CheckExportPermissionsOperationCompleted, userState);
        }
        
        private void OnCheckExportPermissionsOperationCompleted(object arg) {
            if ((this.CheckExportPermissionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CheckExportPermissionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/CheckImportPermissions", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void CheckImportPermissions() {
            this.Invoke("CheckImportPermissions", new object[0]);
        }
        
        public System.IAsyncResult BeginCheckImportPermissions(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CheckImportPermissions", new object[0], callback, asyncState);
        }
        
        public void EndCheckImportPermissions(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void CheckImportPermissionsAsync() {
            this.CheckImportPermissionsAsync(null);
        }
        
        public void CheckImportPermissionsAsync(object userState) {
            if ((this.CheckImportPermissionsOperationCompleted == null)) {
                this.CheckImportPermissionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCheckImportPermissionsOperationCompleted);
            }
            this.InvokeAsync("CheckImportPermissions", new object[0], this.CheckImportPermissionsOperationCompleted, userState);
        }
        
        private void OnCheckImportPermissionsOperationCompleted(object arg) {
            if ((this.CheckImportPermissionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CheckImportPermissionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetAllImportSystems", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public DataSys[] GetAllImportSystems() {
            object[] results = this.Invoke("GetAllImportSystems", new object[0]);
            return ((DataSys[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllImportSystems(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllImportSystems", new object[0], callback, asyncState);
        }
        
        public DataSys[] EndGetAllImportSystems(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((DataSys[])(results[0]));
        }
        
        public void GetAllImportSystemsAsync() {
            this.GetAllImportSystemsAsync(null);
        }
        
        public void GetAllImportSystemsAsync(object userState) {
            if ((this.GetAllImportSystemsOperationCompleted == null)) {
                this.GetAllImportSystemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllImportSystemsOperationCompleted);
            }
            this.InvokeAsync("GetAllImportSystems", new object[0], this.GetAllImportSystemsOperationCompleted, userState);
        }
        
        private void OnGetAllImportSystemsOperationCompleted(object arg) {
            if ((this.GetAllImportSystemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllImportSystemsCompleted(this, new GetAllImportSystemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetAllExportSystems", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public DataSys[] GetAllExportSystems() {
            object[] results = this.Invoke("GetAllExportSystems", new object[0]);
            return ((DataSys[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllExportSystems(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllExportSystems", new object[0], callback, asyncState);
        }
        
        public DataSys[] EndGetAllExportSystems(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((DataSys[])(results[0]));
        }
        
        public void GetAllExportSystemsAsync() {
            this.GetAllExportSystemsAsync(null);
        }
        
        public void GetAllExportSystemsAsync(object userState) {
            if ((this.GetAllExportSystemsOperationCompleted == null)) {
                this.GetAllExportSystemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllExportSystemsOperationCompleted);
            }
            this.InvokeAsync("GetAllExportSystems", new object[0], this.GetAllExportSystemsOperationCompleted, userState);
        }
        
        private void OnGetAllExportSystemsOperationCompleted(object arg) {
            if ((this.GetAllExportSystemsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllExportSystemsCompleted(this, new GetAllExportSystemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetImportJobsByDataSystem", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public ERPJob[] GetImportJobsByDataSystem(DataSys sys) {
            object[] results = this.Invoke("GetImportJobsByDataSystem", new object[] {
                        sys});
            return ((ERPJob[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetImportJobsByDataSystem(DataSys sys, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetImportJobsByDataSystem", new object[] {
                        sys}, callback, asyncState);
        }
        
        public ERPJob[] EndGetImportJobsByDataSystem(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((ERPJob[])(results[0]));
        }
        
        public void GetImportJobsByDataSystemAsync(DataSys sys) {
            this.GetImportJobsByDataSystemAsync(sys, null);
        }
        
        public void GetImportJobsByDataSystemAsync(DataSys sys, object userState) {
            if ((this.GetImportJobsByDataSystemOperationCompleted == null)) {
                this.GetImportJobsByDataSystemOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetImportJobsByDataSystemOperationCompleted);
            }
            this.InvokeAsync("GetImportJobsByDataSystem", new object[] {
                        sys}, this.GetImportJobsByDataSystemOperationCompleted, userState);
        }
        
        private void OnGetImportJobsByDataSystemOperationCompleted(object arg) {
            if ((this.GetImportJobsByDataSystemCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetImportJobsByDataSystemCompleted(this, new GetImportJobsByDataSystemCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/CreateItemsAndBOMFromFile", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PkgItemsAndBOM CreateItemsAndBOMFromFile(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] fileContents) {
            object[] results = this.Invoke("CreateItemsAndBOMFromFile", new object[] {
                        fileFormat,
                        mappingInfo,
                        revisionFormatID,
                        fileContents});
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public System.IAsyncResult BeginCreateItemsAndBOMFromFile(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, byte[] fileContents, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CreateItemsAndBOMFromFile", new object[] {
                        fileFormat,
                        mappingInfo,
                        revisionFormatID,
                        fileContents}, callback, asyncState);
        }
        
        public PkgItemsAndBOM EndCreateItemsAndBOMFromFile(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public void CreateItemsAndBOMFromFileAsync(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, byte[] fileContents) {
            this.CreateItemsAndBOMFromFileAsync(fileFormat, mappingInfo, revisionFormatID, fileContents, null);
        }
        
        public void CreateItemsAndBOMFromFileAsync(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, byte[] fileContents, object userState) {
            if ((this.CreateItemsAndBOMFromFileOperationCompleted == null)) {
                this.CreateItemsAndBOMFromFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCreateItemsAndBOMFromFileOperationCompleted);
            }
            this.InvokeAsync("CreateItemsAndBOMFromFile", new object[] {
                        fileFormat,
                        mappingInfo,
                        revisionFormatID,
                        fileContents}, this.CreateItemsAndBOMFromFileOperationCompleted, userState);
        }
        
        private void OnCreateItemsAndBOMFromFileOperationCompleted(object arg) {
            if ((this.CreateItemsAndBOMFromFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CreateItemsAndBOMFromFileCompleted(this, new CreateItemsAndBOMFromFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/CreateItemsAndBOMFromUploadedFile", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PkgItemsAndBOM CreateItemsAndBOMFromUploadedFile(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, System.Guid uploadIdentifier) {
            object[] results = this.Invoke("CreateItemsAndBOMFromUploadedFile", new object[] {
                        fileFormat,
                        mappingInfo,
                        revisionFormatID,
                        uploadIdentifier});
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public System.IAsyncResult BeginCreateItemsAndBOMFromUploadedFile(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, System.Guid uploadIdentifier, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CreateItemsAndBOMFromUploadedFile", new object[] {
                        fileFormat,
                        mappingInfo,
                        revisionFormatID,
                        uploadIdentifier}, callback, asyncState);
        }
        
        public PkgItemsAndBOM EndCreateItemsAndBOMFromUploadedFile(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public void CreateItemsAndBOMFromUploadedFileAsync(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, System.Guid uploadIdentifier) {
            this.CreateItemsAndBOMFromUploadedFileAsync(fileFormat, mappingInfo, revisionFormatID, uploadIdentifier, null);
        }
        
        public void CreateItemsAndBOMFromUploadedFileAsync(FileFormat fileFormat, Map mappingInfo, long revisionFormatID, System.Guid uploadIdentifier, object userState) {
            if ((this.CreateItemsAndBOMFromUploadedFileOperationCompleted == null)) {
                this.CreateItemsAndBOMFromUploadedFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCreateItemsAndBOMFromUploadedFileOperationCompleted);
            }
            this.InvokeAsync("CreateItemsAndBOMFromUploadedFile", new object[] {
                        fileFormat,
                        mappingInfo,
                        revisionFormatID,
                        uploadIdentifier}, this.CreateItemsAndBOMFromUploadedFileOperationCompleted, userState);
        }
        
        private void OnCreateItemsAndBOMFromUploadedFileOperationCompleted(object arg) {
            if ((this.CreateItemsAndBOMFromUploadedFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CreateItemsAndBOMFromUploadedFileCompleted(this, new CreateItemsAndBOMFromUploadedFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/UpdateItemsAndBOM", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PkgItemsAndBOM UpdateItemsAndBOM(PkgItem[] items, PkgBOM bom, long revisionFormatID) {
            object[] results = this.Invoke("UpdateItemsAndBOM", new object[] {
                        items,
                        bom,
                        revisionFormatID});
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public System.IAsyncResult BeginUpdateItemsAndBOM(PkgItem[] items, PkgBOM bom, long revisionFormatID, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UpdateItemsAndBOM", new object[] {
                        items,
                        bom,
                        revisionFormatID}, callback, asyncState);
        }
        
        public PkgItemsAndBOM EndUpdateItemsAndBOM(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public void UpdateItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, long revisionFormatID) {
            this.UpdateItemsAndBOMAsync(items, bom, revisionFormatID, null);
        }
        
        public void UpdateItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, long revisionFormatID, object userState) {
            if ((this.UpdateItemsAndBOMOperationCompleted == null)) {
                this.UpdateItemsAndBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemsAndBOMOperationCompleted);
            }
            this.InvokeAsync("UpdateItemsAndBOM", new object[] {
                        items,
                        bom,
                        revisionFormatID}, this.UpdateItemsAndBOMOperationCompleted, userState);
        }
        
        private void OnUpdateItemsAndBOMOperationCompleted(object arg) {
            if ((this.UpdateItemsAndBOMCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UpdateItemsAndBOMCompleted(this, new UpdateItemsAndBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/CommitItemsAndBOM", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PkgItemsAndBOM CommitItemsAndBOM(PkgItem[] items, PkgBOM bom, DataSys sys, ERPJob job) {
            object[] results = this.Invoke("CommitItemsAndBOM", new object[] {
                        items,
                        bom,
                        sys,
                        job});
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public System.IAsyncResult BeginCommitItemsAndBOM(PkgItem[] items, PkgBOM bom, DataSys sys, ERPJob job, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CommitItemsAndBOM", new object[] {
                        items,
                        bom,
                        sys,
                        job}, callback, asyncState);
        }
        
        public PkgItemsAndBOM EndCommitItemsAndBOM(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public void CommitItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, DataSys sys, ERPJob job) {
            this.CommitItemsAndBOMAsync(items, bom, sys, job, null);
        }
        
        public void CommitItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, DataSys sys, ERPJob job, object userState) {
            if ((this.CommitItemsAndBOMOperationCompleted == null)) {
                this.CommitItemsAndBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCommitItemsAndBOMOperationCompleted);
            }
            this.InvokeAsync("CommitItemsAndBOM", new object[] {
                        items,
                        bom,
                        sys,
                        job}, this.CommitItemsAndBOMOperationCompleted, userState);
        }
        
        private void OnCommitItemsAndBOMOperationCompleted(object arg) {
            if ((this.CommitItemsAndBOMCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CommitItemsAndBOMCompleted(this, new CommitItemsAndBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetItemsAndBOMsFromItemIds", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PkgItemsAndBOM GetItemsAndBOMsFromItemIds(long[] itemIDs) {
            object[] results = this.Invoke("GetItemsAndBOMsFromItemIds", new object[] {
                        itemIDs});
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public System.IAsyncResult BeginGetItemsAndBOMsFromItemIds(long[] itemIDs, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetItemsAndBOMsFromItemIds", new object[] {
                        itemIDs}, callback, asyncState);
        }
        
        public PkgItemsAndBOM EndGetItemsAndBOMsFromItemIds(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public void GetItemsAndBOMsFromItemIdsAsync(long[] itemIDs) {
            this.GetItemsAndBOMsFromItemIdsAsync(itemIDs, null);
        }
        
        public void GetItemsAndBOMsFromItemIdsAsync(long[] itemIDs, object userState) {
            if ((this.GetItemsAndBOMsFromItemIdsOperationCompleted == null)) {
                this.GetItemsAndBOMsFromItemIdsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsAndBOMsFromItemIdsOperationCompleted);
            }
            this.InvokeAsync("GetItemsAndBOMsFromItemIds", new object[] {
                        itemIDs}, this.GetItemsAndBOMsFromItemIdsOperationCompleted, userState);
        }
        
        private void OnGetItemsAndBOMsFromItemIdsOperationCompleted(object arg) {
            if ((this.GetItemsAndBOMsFromItemIdsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetItemsAndBOMsFromItemIdsCompleted(this, new GetItemsAndBOMsFromItemIdsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/AddPackageFromItemsAndBOM", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public FileNameAndURL AddPackageFromItemsAndBOM(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo) {
            object[] results = this.Invoke("AddPackageFromItemsAndBOM", new object[] {
                        items,
                        bom,
                        fileFormat,
                        mappingInfo});
            return ((FileNameAndURL)(results[0]));
        }
        
        public System.IAsyncResult BeginAddPackageFromItemsAndBOM(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddPackageFromItemsAndBOM", new object[] {
                        items,
                        bom,
                        fileFormat,
                        mappingInfo}, callback, asyncState);
        }
        
        public FileNameAndURL EndAddPackageFromItemsAndBOM(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((FileNameAndURL)(results[0]));
        }
        
        public void AddPackageFromItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo) {
            this.AddPackageFromItemsAndBOMAsync(items, bom, fileFormat, mappingInfo, null);
        }
        
        public void AddPackageFromItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo, object userState) {
            if ((this.AddPackageFromItemsAndBOMOperationCompleted == null)) {
                this.AddPackageFromItemsAndBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddPackageFromItemsAndBOMOperationCompleted);
            }
            this.InvokeAsync("AddPackageFromItemsAndBOM", new object[] {
                        items,
                        bom,
                        fileFormat,
                        mappingInfo}, this.AddPackageFromItemsAndBOMOperationCompleted, userState);
        }
        
        private void OnAddPackageFromItemsAndBOMOperationCompleted(object arg) {
            if ((this.AddPackageFromItemsAndBOMCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddPackageFromItemsAndBOMCompleted(this, new AddPackageFromItemsAndBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/DownloadPackage", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public string DownloadPackage(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] out byte[] fileContents) {
            object[] results = this.Invoke("DownloadPackage", new object[] {
                        items,
                        bom,
                        fileFormat,
                        mappingInfo});
            fileContents = ((byte[])(results[1]));
            return ((string)(results[0]));
        }
        
        public System.IAsyncResult BeginDownloadPackage(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DownloadPackage", new object[] {
                        items,
                        bom,
                        fileFormat,
                        mappingInfo}, callback, asyncState);
        }
        
        public string EndDownloadPackage(System.IAsyncResult asyncResult, out byte[] fileContents) {
            object[] results = this.EndInvoke(asyncResult);
            fileContents = ((byte[])(results[1]));
            return ((string)(results[0]));
        }
        
        public void DownloadPackageAsync(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo) {
            this.DownloadPackageAsync(items, bom, fileFormat, mappingInfo, null);
        }
        
        public void DownloadPackageAsync(PkgItem[] items, PkgBOM bom, FileFormat fileFormat, MapPair[] mappingInfo, object userState) {
            if ((this.DownloadPackageOperationCompleted == null)) {
                this.DownloadPackageOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDownloadPackageOperationCompleted);
            }
            this.InvokeAsync("DownloadPackage", new object[] {
                        items,
                        bom,
                        fileFormat,
                        mappingInfo}, this.DownloadPackageOperationCompleted, userState);
        }
        
        private void OnDownloadPackageOperationCompleted(object arg) {
            if ((this.DownloadPackageCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DownloadPackageCompleted(this, new DownloadPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/AddPackage", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public FileNameAndURL AddPackage([System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] fileContents) {
            object[] results = this.Invoke("AddPackage", new object[] {
                        fileContents});
            return ((FileNameAndURL)(results[0]));
        }
        
        public System.IAsyncResult BeginAddPackage(byte[] fileContents, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddPackage", new object[] {
                        fileContents}, callback, asyncState);
        }
        
        public FileNameAndURL EndAddPackage(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((FileNameAndURL)(results[0]));
        }
        
        public void AddPackageAsync(byte[] fileContents) {
            this.AddPackageAsync(fileContents, null);
        }
        
        public void AddPackageAsync(byte[] fileContents, object userState) {
            if ((this.AddPackageOperationCompleted == null)) {
                this.AddPackageOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddPackageOperationCompleted);
            }
            this.InvokeAsync("AddPackage", new object[] {
                        fileContents}, this.AddPackageOperationCompleted, userState);
        }
        
        private void OnAddPackageOperationCompleted(object arg) {
            if ((this.AddPackageCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddPackageCompleted(this, new AddPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/AddUploadedPackage", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public FileNameAndURL AddUploadedPackage(System.Guid uploadIdentifier) {
            object[] results = this.Invoke("AddUploadedPackage", new object[] {
                        uploadIdentifier});
            return ((FileNameAndURL)(results[0]));
        }
        
        public System.IAsyncResult BeginAddUploadedPackage(System.Guid uploadIdentifier, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("AddUploadedPackage", new object[] {
                        uploadIdentifier}, callback, asyncState);
        }
        
        public FileNameAndURL EndAddUploadedPackage(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((FileNameAndURL)(results[0]));
        }
        
        public void AddUploadedPackageAsync(System.Guid uploadIdentifier) {
            this.AddUploadedPackageAsync(uploadIdentifier, null);
        }
        
        public void AddUploadedPackageAsync(System.Guid uploadIdentifier, object userState) {
            if ((this.AddUploadedPackageOperationCompleted == null)) {
                this.AddUploadedPackageOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddUploadedPackageOperationCompleted);
            }
            this.InvokeAsync("AddUploadedPackage", new object[] {
                        uploadIdentifier}, this.AddUploadedPackageOperationCompleted, userState);
        }
        
        private void OnAddUploadedPackageOperationCompleted(object arg) {
            if ((this.AddUploadedPackageCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddUploadedPackageCompleted(this, new AddUploadedPackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/UploadFilePart", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public System.Guid UploadFilePart(System.Guid uploadIdentifier, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] filePart) {
            object[] results = this.Invoke("UploadFilePart", new object[] {
                        uploadIdentifier,
                        filePart});
            return ((System.Guid)(results[0]));
        }
        
        public System.IAsyncResult BeginUploadFilePart(System.Guid uploadIdentifier, byte[] filePart, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("UploadFilePart", new object[] {
                        uploadIdentifier,
                        filePart}, callback, asyncState);
        }
        
        public System.Guid EndUploadFilePart(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((System.Guid)(results[0]));
        }
        
        public void UploadFilePartAsync(System.Guid uploadIdentifier, byte[] filePart) {
            this.UploadFilePartAsync(uploadIdentifier, filePart, null);
        }
        
        public void UploadFilePartAsync(System.Guid uploadIdentifier, byte[] filePart, object userState) {
            if ((this.UploadFilePartOperationCompleted == null)) {
                this.UploadFilePartOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUploadFilePartOperationCompleted);
            }
            this.InvokeAsync("UploadFilePart", new object[] {
                        uploadIdentifier,
                        filePart}, this.UploadFilePartOperationCompleted, userState);
        }
        
        private void OnUploadFilePartOperationCompleted(object arg) {
            if ((this.UploadFilePartCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.UploadFilePartCompleted(this, new UploadFilePartCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/DeletePackage", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void DeletePackage(string name) {
            this.Invoke("DeletePackage", new object[] {
                        name});
        }
        
        public System.IAsyncResult BeginDeletePackage(string name, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DeletePackage", new object[] {
                        name}, callback, asyncState);
        }
        
        public void EndDeletePackage(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void DeletePackageAsync(string name) {
            this.DeletePackageAsync(name, null);
        }
        
        public void DeletePackageAsync(string name, object userState) {
            if ((this.DeletePackageOperationCompleted == null)) {
                this.DeletePackageOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDeletePackageOperationCompleted);
            }
            this.InvokeAsync("DeletePackage", new object[] {
                        name}, this.DeletePackageOperationCompleted, userState);
        }
        
        private void OnDeletePackageOperationCompleted(object arg) {
            if ((this.DeletePackageCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DeletePackageCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetAllPackages", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public FileNameAndURL[] GetAllPackages() {
            object[] results = this.Invoke("GetAllPackages", new object[0]);
            return ((FileNameAndURL[])(results[0]));
        }
        
        public System.IAsyncResult BeginGetAllPackages(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetAllPackages", new object[0], callback, asyncState);
        }
        
        public FileNameAndURL[] EndGetAllPackages(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((FileNameAndURL[])(results[0]));
        }
        
        public void GetAllPackagesAsync() {
            this.GetAllPackagesAsync(null);
        }
        
        public void GetAllPackagesAsync(object userState) {
            if ((this.GetAllPackagesOperationCompleted == null)) {
                this.GetAllPackagesOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllPackagesOperationCompleted);
            }
            this.InvokeAsync("GetAllPackages", new object[0], this.GetAllPackagesOperationCompleted, userState);
        }
        
        private void OnGetAllPackagesOperationCompleted(object arg) {
            if ((this.GetAllPackagesCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAllPackagesCompleted(this, new GetAllPackagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/DownloadFile", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public FileNameAndURL DownloadFile(string name, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] out byte[] fileContents) {
            object[] results = this.Invoke("DownloadFile", new object[] {
                        name});
            fileContents = ((byte[])(results[1]));
            return ((FileNameAndURL)(results[0]));
        }
        
        public System.IAsyncResult BeginDownloadFile(string name, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DownloadFile", new object[] {
                        name}, callback, asyncState);
        }
        
        public FileNameAndURL EndDownloadFile(System.IAsyncResult asyncResult, out byte[] fileContents) {
            object[] results = this.EndInvoke(asyncResult);
            fileContents = ((byte[])(results[1]));
            return ((FileNameAndURL)(results[0]));
        }
        
        public void DownloadFileAsync(string name) {
            this.DownloadFileAsync(name, null);
        }
        
        public void DownloadFileAsync(string name, object userState) {
            if ((this.DownloadFileOperationCompleted == null)) {
                this.DownloadFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDownloadFileOperationCompleted);
            }
            this.InvokeAsync("DownloadFile", new object[] {
                        name}, this.DownloadFileOperationCompleted, userState);
        }
        
        private void OnDownloadFileOperationCompleted(object arg) {
            if ((this.DownloadFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DownloadFileCompleted(this, new DownloadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/DownloadFilePart", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public byte[] DownloadFilePart(string name, long firstByte, long lastByte) {
            object[] results = this.Invoke("DownloadFilePart", new object[] {
                        name,
                        firstByte,
                        lastByte});
            return ((byte[])(results[0]));
        }
        
        public System.IAsyncResult BeginDownloadFilePart(string name, long firstByte, long lastByte, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("DownloadFilePart", new object[] {
                        name,
                        firstByte,
                        lastByte}, callback, asyncState);
        }
        
        public byte[] EndDownloadFilePart(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((byte[])(results[0]));
        }
        
        public void DownloadFilePartAsync(string name, long firstByte, long lastByte) {
            this.DownloadFilePartAsync(name, firstByte, lastByte, null);
        }
        
        public void DownloadFilePartAsync(string name, long firstByte, long lastByte, object userState) {
            if ((this.DownloadFilePartOperationCompleted == null)) {
                this.DownloadFilePartOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDownloadFilePartOperationCompleted);
            }
            this.InvokeAsync("DownloadFilePart", new object[] {
                        name,
                        firstByte,
                        lastByte}, this.DownloadFilePartOperationCompleted, userState);
        }
        
        private void OnDownloadFilePartOperationCompleted(object arg) {
            if ((this.DownloadFilePartCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DownloadFilePartCompleted(this, new DownloadFilePartCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/SendEmail", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public void SendEmail(string recipient, string sender, string subject, string body, string[] attachments, byte[][] fileContents) {
            this.Invoke("SendEmail", new object[] {
                        recipient,
                        sender,
                        subject,
                        body,
                        attachments,
                        fileContents});
        }
        
        public System.IAsyncResult BeginSendEmail(string recipient, string sender, string subject, string body, string[] attachments, byte[][] fileContents, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SendEmail", new object[] {
                        recipient,
                        sender,
                        subject,
                        body,
                        attachments,
                        fileContents}, callback, asyncState);
        }
        
        public void EndSendEmail(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void SendEmailAsync(string recipient, string sender, string subject, string body, string[] attachments, byte[][] fileContents) {
            this.SendEmailAsync(recipient, sender, subject, body, attachments, fileContents, null);
        }
        
        public void SendEmailAsync(string recipient, string sender, string subject, string body, string[] attachments, byte[][] fileContents, object userState) {
            if ((this.SendEmailOperationCompleted == null)) {
                this.SendEmailOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSendEmailOperationCompleted);
            }
            this.InvokeAsync("SendEmail", new object[] {
                        recipient,
                        sender,
                        subject,
                        body,
                        attachments,
                        fileContents}, this.SendEmailOperationCompleted, userState);
        }
        
        private void OnSendEmailOperationCompleted(object arg) {
            if ((this.SendEmailCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SendEmailCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetPreviewInfoFromFile", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Preview GetPreviewInfoFromFile(FileFormat fileFormat, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] fileContent) {
            object[] results = this.Invoke("GetPreviewInfoFromFile", new object[] {
                        fileFormat,
                        fileContent});
            return ((Preview)(results[0]));
        }
        
        public System.IAsyncResult BeginGetPreviewInfoFromFile(FileFormat fileFormat, byte[] fileContent, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetPreviewInfoFromFile", new object[] {
                        fileFormat,
                        fileContent}, callback, asyncState);
        }
        
        public Preview EndGetPreviewInfoFromFile(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Preview)(results[0]));
        }
        
        public void GetPreviewInfoFromFileAsync(FileFormat fileFormat, byte[] fileContent) {
            this.GetPreviewInfoFromFileAsync(fileFormat, fileContent, null);
        }
        
        public void GetPreviewInfoFromFileAsync(FileFormat fileFormat, byte[] fileContent, object userState) {
            if ((this.GetPreviewInfoFromFileOperationCompleted == null)) {
                this.GetPreviewInfoFromFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetPreviewInfoFromFileOperationCompleted);
            }
            this.InvokeAsync("GetPreviewInfoFromFile", new object[] {
                        fileFormat,
                        fileContent}, this.GetPreviewInfoFromFileOperationCompleted, userState);
        }
        
        private void OnGetPreviewInfoFromFileOperationCompleted(object arg) {
            if ((this.GetPreviewInfoFromFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetPreviewInfoFromFileCompleted(this, new GetPreviewInfoFromFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/GetPreviewInfoFromJob", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public Preview GetPreviewInfoFromJob(ERPJob job) {
            object[] results = this.Invoke("GetPreviewInfoFromJob", new object[] {
                        job});
            return ((Preview)(results[0]));
        }
        
        public System.IAsyncResult BeginGetPreviewInfoFromJob(ERPJob job, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetPreviewInfoFromJob", new object[] {
                        job}, callback, asyncState);
        }
        
        public Preview EndGetPreviewInfoFromJob(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((Preview)(results[0]));
        }
        
        public void GetPreviewInfoFromJobAsync(ERPJob job) {
            this.GetPreviewInfoFromJobAsync(job, null);
        }
        
        public void GetPreviewInfoFromJobAsync(ERPJob job, object userState) {
            if ((this.GetPreviewInfoFromJobOperationCompleted == null)) {
                this.GetPreviewInfoFromJobOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetPreviewInfoFromJobOperationCompleted);
            }
            this.InvokeAsync("GetPreviewInfoFromJob", new object[] {
                        job}, this.GetPreviewInfoFromJobOperationCompleted, userState);
        }
        
        private void OnGetPreviewInfoFromJobOperationCompleted(object arg) {
            if ((this.GetPreviewInfoFromJobCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetPreviewInfoFromJobCompleted(this, new GetPreviewInfoFromJobCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/ExportItemsAndBOM", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public bool ExportItemsAndBOM(PkgItem[] items, PkgBOM bom, DataSys sys, MapPair[] mappingInfo) {
            object[] results = this.Invoke("ExportItemsAndBOM", new object[] {
                        items,
                        bom,
                        sys,
                        mappingInfo});
            return ((bool)(results[0]));
        }
        
        public System.IAsyncResult BeginExportItemsAndBOM(PkgItem[] items, PkgBOM bom, DataSys sys, MapPair[] mappingInfo, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ExportItemsAndBOM", new object[] {
                        items,
                        bom,
                        sys,
                        mappingInfo}, callback, asyncState);
        }
        
        public bool EndExportItemsAndBOM(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        public void ExportItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, DataSys sys, MapPair[] mappingInfo) {
            this.ExportItemsAndBOMAsync(items, bom, sys, mappingInfo, null);
        }
        
        public void ExportItemsAndBOMAsync(PkgItem[] items, PkgBOM bom, DataSys sys, MapPair[] mappingInfo, object userState) {
            if ((this.ExportItemsAndBOMOperationCompleted == null)) {
                this.ExportItemsAndBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnExportItemsAndBOMOperationCompleted);
            }
            this.InvokeAsync("ExportItemsAndBOM", new object[] {
                        items,
                        bom,
                        sys,
                        mappingInfo}, this.ExportItemsAndBOMOperationCompleted, userState);
        }
        
        private void OnExportItemsAndBOMOperationCompleted(object arg) {
            if ((this.ExportItemsAndBOMCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ExportItemsAndBOMCompleted(this, new ExportItemsAndBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/PackageService/01/02/2007/CreateItemsAndBOMFromJob", RequestNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/PackageService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
        public PkgItemsAndBOM CreateItemsAndBOMFromJob(ERPJob job, long revisionFormatID, Map mappingInfo) {
            object[] results = this.Invoke("CreateItemsAndBOMFromJob", new object[] {
                        job,
                        revisionFormatID,
                        mappingInfo});
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public System.IAsyncResult BeginCreateItemsAndBOMFromJob(ERPJob job, long revisionFormatID, Map mappingInfo, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("CreateItemsAndBOMFromJob", new object[] {
                        job,
                        revisionFormatID,
                        mappingInfo}, callback, asyncState);
        }
        
        public PkgItemsAndBOM EndCreateItemsAndBOMFromJob(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((PkgItemsAndBOM)(results[0]));
        }
        
        public void CreateItemsAndBOMFromJobAsync(ERPJob job, long revisionFormatID, Map mappingInfo) {
            this.CreateItemsAndBOMFromJobAsync(job, revisionFormatID, mappingInfo, null);
        }
        
        public void CreateItemsAndBOMFromJobAsync(ERPJob job, long revisionFormatID, Map mappingInfo, object userState) {
            if ((this.CreateItemsAndBOMFromJobOperationCompleted == null)) {
                this.CreateItemsAndBOMFromJobOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCreateItemsAndBOMFromJobOperationCompleted);
            }
            this.InvokeAsync("CreateItemsAndBOMFromJob", new object[] {
                        job,
                        revisionFormatID,
                        mappingInfo}, this.CreateItemsAndBOMFromJobOperationCompleted, userState);
        }
        
        private void OnCreateItemsAndBOMFromJobOperationCompleted(object arg) {
            if ((this.CreateItemsAndBOMFromJobCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CreateItemsAndBOMFromJobCompleted(this, new CreateItemsAndBOMFromJobCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
        
        private bool IsLocalFileSystemWebService(string url) {
            if (((url == null) 
                        || (url == string.Empty))) {
                return false;
            }
            System.Uri wsUri = new System.Uri(url);
            if (((wsUri.Port >= 1024) 
                        && (string.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) == 0))) {
                return true;
            }
            return false;
        }
    }
}

#pragma warning restore 1591
