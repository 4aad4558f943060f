/*
 * Exposes application settings through one shared instance. Its single setting supplies the
 * web-service address that the generated SOAP client assigns to its Url when constructed.
 */
namespace IntegraCteBo.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// Synchronized wraps the instance so that concurrent access through Default is serialized.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://ws.cte-provider.example/ConsultaCTe/ConsultaCTe.asmx")]
        public string IntegraCteBo_WSIntegraCte_ConsultaCTe {
            get {
                // Read through the indexer under a key equal to the property name. Being
                // application-scoped, the property has no setter; the value comes from
                // configuration, or else from the default attribute.
                return ((string)(this["IntegraCteBo_WSIntegraCte_ConsultaCTe"]));
            }
        }
    }
}
