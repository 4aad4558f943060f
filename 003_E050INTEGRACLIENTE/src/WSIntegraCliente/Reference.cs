namespace E050INTEGRACLIENTE.WSIntegraCliente {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Xml.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="ConsultaCadastroSoap", Namespace="http://tempuri.org/")]
    public partial class ConsultaCadastro : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback ConsultarCadastroOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetConsultaCadastroXmlDocumentOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;
        
        /// <remarks/>
        public ConsultaCadastro() {
            this.Url = global::E050INTEGRACLIENTE.Properties.Settings.Default.E050INTEGRACLIENTE_WSIntegraCliente_consultaCliente;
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
        public event ConsultarCadastroCompletedEventHandler ConsultarCadastroCompleted;
        
        /// <remarks/>
        public event GetConsultaCadastroXmlDocumentCompletedEventHandler GetConsultaCadastroXmlDocumentCompleted;
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarCadastro", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ConsultarCadastro(string xml) {
            object[] results = this.Invoke("ConsultarCadastro", new object[] {
                        xml});
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ConsultarCadastroAsync(string xml) {
            this.ConsultarCadastroAsync(xml, null);
        }
        
        /// <remarks/>
        public void ConsultarCadastroAsync(string xml, object userState) {
            if ((this.ConsultarCadastroOperationCompleted == null)) {
                this.ConsultarCadastroOperationCompleted = new System.Threading.SendOrPostCallback(this.OnConsultarCadastroOperationCompleted);
            }
            this.InvokeAsync("ConsultarCadastro", new object[] {
                        xml}, this.ConsultarCadastroOperationCompleted, userState);
        }
        
        private void OnConsultarCadastroOperationCompleted(object arg) {
            if ((this.ConsultarCadastroCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConsultarCadastroCompleted(this, new ConsultarCadastroCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetConsultaCadastroXmlDocument", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Xml.XmlNode GetConsultaCadastroXmlDocument(string xml) {
            object[] results = this.Invoke("GetConsultaCadastroXmlDocument", new object[] {
                        xml});
            return ((System.Xml.XmlNode)(results[0]));
        }
        
        /// <remarks/>
        public void GetConsultaCadastroXmlDocumentAsync(string xml) {
            this.GetConsultaCadastroXmlDocumentAsync(xml, null);
        }
        
        /// <remarks/>
        public void GetConsultaCadastroXmlDocumentAsync(string xml, object userState) {
            if ((this.GetConsultaCadastroXmlDocumentOperationCompleted == null)) {
                this.GetConsultaCadastroXmlDocumentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetConsultaCadastroXmlDocumentOperationCompleted);
            }
            this.InvokeAsync("GetConsultaCadastroXmlDocument", new object[] {
                        xml}, this.GetConsultaCadastroXmlDocumentOperationCompleted, userState);
        }
        
        private void OnGetConsultaCadastroXmlDocumentOperationCompleted(object arg) {
            if ((this.GetConsultaCadastroXmlDocumentCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetConsultaCadastroXmlDocumentCompleted(this, new GetConsultaCadastroXmlDocumentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void ConsultarCadastroCompletedEventHandler(object sender, ConsultarCadastroCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class ConsultarCadastroCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal ConsultarCadastroCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetConsultaCadastroXmlDocumentCompletedEventHandler(object sender, GetConsultaCadastroXmlDocumentCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetConsultaCadastroXmlDocumentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        internal GetConsultaCadastroXmlDocumentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public System.Xml.XmlNode Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((System.Xml.XmlNode)(this.results[0]));
            }
        }
    }
}
#pragma warning restore 1591
