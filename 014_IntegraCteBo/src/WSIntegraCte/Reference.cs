namespace IntegraCteBo.WSIntegraCte {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ConsultaCTeSoap", Namespace="http://tempuri.org/")]
    public partial class ConsultaCTe : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback CallConsultaCTeOperationCompleted;
        
        private System.Threading.SendOrPostCallback ConsultaCTeBase64OperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;
        
        /// <remarks/>
        public ConsultaCTe() {
            this.Url = global::IntegraCteBo.Properties.Settings.Default.IntegraCteBo_WSIntegraCte_ConsultaCTe;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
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
        
        /// <remarks/>
        public event CallConsultaCTeCompletedEventHandler CallConsultaCTeCompleted;
        
        /// <remarks/>
        public event ConsultaCTeBase64CompletedEventHandler ConsultaCTeBase64Completed;
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultaCTe", RequestElementName="ConsultaCTe", RequestNamespace="http://tempuri.org/", ResponseElementName="ConsultaCTeResponse", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute("ConsultaCTeResult")]
        public string CallConsultaCTe(string CNPJ, string Token, string chDOC) {
            object[] results = this.Invoke("CallConsultaCTe", new object[] {
                        CNPJ,
                        Token,
                        chDOC});
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void CallConsultaCTeAsync(string CNPJ, string Token, string chDOC) {
            this.CallConsultaCTeAsync(CNPJ, Token, chDOC, null);
        }
        
        /// <remarks/>
        public void CallConsultaCTeAsync(string CNPJ, string Token, string chDOC, object userState) {
            if ((this.CallConsultaCTeOperationCompleted == null)) {
                this.CallConsultaCTeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCallConsultaCTeOperationCompleted);
            }
            this.InvokeAsync("CallConsultaCTe", new object[] {
                        CNPJ,
                        Token,
                        chDOC}, this.CallConsultaCTeOperationCompleted, userState);
        }
        
        private void OnCallConsultaCTeOperationCompleted(object arg) {
            if ((this.CallConsultaCTeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.CallConsultaCTeCompleted(this, new CallConsultaCTeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultaCTeBase64", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ConsultaCTeBase64(string CNPJ, string Token, string chDOC, string mask) {
            object[] results = this.Invoke("ConsultaCTeBase64", new object[] {
                        CNPJ,
                        Token,
                        chDOC,
                        mask});
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ConsultaCTeBase64Async(string CNPJ, string Token, string chDOC, string mask) {
            this.ConsultaCTeBase64Async(CNPJ, Token, chDOC, mask, null);
        }
        
        /// <remarks/>
        public void ConsultaCTeBase64Async(string CNPJ, string Token, string chDOC, string mask, object userState) {
            if ((this.ConsultaCTeBase64OperationCompleted == null)) {
                this.ConsultaCTeBase64OperationCompleted = new System.Threading.SendOrPostCallback(this.OnConsultaCTeBase64OperationCompleted);
            }
            this.InvokeAsync("ConsultaCTeBase64", new object[] {
                        CNPJ,
                        Token,
                        chDOC,
                        mask}, this.ConsultaCTeBase64OperationCompleted, userState);
        }
        
        private void OnConsultaCTeBase64OperationCompleted(object arg) {
            if ((this.ConsultaCTeBase64Completed != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConsultaCTeBase64Completed(this, new ConsultaCTeBase64CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")]
    public delegate void CallConsultaCTeCompletedEventHandler(object sender, CallConsultaCTeCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class CallConsultaCTeCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal CallConsultaCTeCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")]
    public delegate void ConsultaCTeBase64CompletedEventHandler(object sender, ConsultaCTeBase64CompletedEventArgs e);

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class ConsultaCTeBase64CompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal ConsultaCTeBase64CompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
}

#pragma warning restore 1591
