/*
 * SOAP client proxy for the invoice consultation service. The constructor reads the endpoint from
 * application settings, and CallConsultaNFe posts CNPJ, token and access key synchronously and
 * returns the single string result. The Async pair raises CallConsultaNFeCompleted through a
 * callback created on first use. The Url and UseDefaultCredentials overrides share a flag
 * recording whether credentials were set by hand, so leaving a localhost endpoint turns default
 * credentials off only when they were switched on automatically.
 */
#pragma warning disable 1591

namespace E050INTEGRANFE.WSIntegraNFe {
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    [global::System.Web.Services.WebServiceBindingAttribute(Name="ConsultaNFeSoap", Namespace="http://tempuri.org/")]
    public partial class ConsultaNFe : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback CallConsultaNFeOperationCompleted;

        private bool useDefaultCredentialsSetExplicitly;

        /// <remarks/>
        public ConsultaNFe() {
            this.Url = global::E050INTEGRANFE.Properties.Settings.Default.E050INTEGRANFE_WSIntegraNFe_ConsultaNFe;
            // Default credentials are switched on automatically only for a local endpoint, and the
            // flag records that this was not the caller's choice.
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
                // Moving from an automatic localhost setup to a non-local URL turns default
                // credentials off before the new URL is stored. A caller's explicit choice is left
                // alone.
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
                // Any explicit set, true or false, marks the choice as the caller's.
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }

        /// <remarks/>
        public event CallConsultaNFeCompletedEventHandler CallConsultaNFeCompleted;
        
        /// <remarks/>
        [global::System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultaNFe", RequestElementName="ConsultaNFe", RequestNamespace="http://tempuri.org/", ResponseElementName="ConsultaNFeResponse", ResponseNamespace="http://tempuri.org/", Use=global::System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=global::System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: global::System.Xml.Serialization.XmlElementAttribute("ConsultaNFeResult")]
        public string CallConsultaNFe(string CNPJ, string Token, string chDOC) {
            // Invoke sends the wrapped literal request and returns the ConsultaNFeResult element
            // as the first array entry.
            object[] results = this.Invoke("CallConsultaNFe", new object[] {
                        CNPJ,
                        Token,
                        chDOC});
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void CallConsultaNFeAsync(string CNPJ, string Token, string chDOC) {
            this.CallConsultaNFeAsync(CNPJ, Token, chDOC, null);
        }
        
        /// <remarks/>
        public void CallConsultaNFeAsync(string CNPJ, string Token, string chDOC, object userState) {
            // The completion callback is created once and reused by later async calls.
            if ((this.CallConsultaNFeOperationCompleted == null)) {
                this.CallConsultaNFeOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCallConsultaNFeOperationCompleted);
            }
            this.InvokeAsync("CallConsultaNFe", new object[] {
                        CNPJ,
                        Token,
                        chDOC}, this.CallConsultaNFeOperationCompleted, userState);
        }
        
        private void OnCallConsultaNFeOperationCompleted(object arg) {
            if ((this.CallConsultaNFeCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Completion is forwarded only when a handler is attached, passing on the results,
                // error, cancel flag and user state.
                this.CallConsultaNFeCompleted(this, new CallConsultaNFeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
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
            // True only for host localhost, compared case-insensitively, on port 1024 or above:
            // localhost:8080 counts as local, and localhost on port 80 does not. A relative or
            // malformed URL makes new Uri throw.
            if (((wsUri.Port >= 1024) 
                        && (string.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) == 0))) {
                return true;
            }
            return false;
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void CallConsultaNFeCompletedEventHandler(object sender, CallConsultaNFeCompletedEventArgs e);
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class CallConsultaNFeCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal CallConsultaNFeCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public string Result {
            get {
                // Reading Result rethrows the call's error, or throws if the call was cancelled,
                // before returning the first result string.
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
}

#pragma warning restore 1591
