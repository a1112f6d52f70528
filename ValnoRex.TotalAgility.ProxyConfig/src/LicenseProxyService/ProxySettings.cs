namespace ValnoRex.TotalAgility.ProxyConfig.LicenseProxyService {
    using System.Runtime.Serialization;
    using System;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ProxySettings", Namespace="http://schemas.datacontract.org/2004/07/ValnoRex.TotalAgility.Pr" +
        "oxyCommon")]
    public class ProxySettings : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string SystemSessionIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string TotalAgilityUrlField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SystemSessionId {
            get {
                return this.SystemSessionIdField;
            }
            set {
                if ((object.ReferenceEquals(this.SystemSessionIdField, value) != true)) {
                    this.SystemSessionIdField = value;
                    this.RaisePropertyChanged("SystemSessionId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TotalAgilityUrl {
            get {
                return this.TotalAgilityUrlField;
            }
            set {
                if ((object.ReferenceEquals(this.TotalAgilityUrlField, value) != true)) {
                    this.TotalAgilityUrlField = value;
                    this.RaisePropertyChanged("TotalAgilityUrl");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
