/*
 * Declares the WCF service contract for a license proxy configuration service. It has three
 * operations: SetConnectionData sends a URL, a system session id and a retry interval, Test sends
 * a URL and a session id, and GetProxySettings returns the current settings as a ProxySettings
 * object.
 */
namespace ValnoRex.TotalAgility.ProxyConfig.LicenseProxyService {
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [global::System.ServiceModel.ServiceContractAttribute(Namespace="http://proxy.SAL.example", ConfigurationName="LicenseProxyService.ITotalAgilityLicenseProxyConfiguration")]
    public interface ITotalAgilityLicenseProxyConfiguration {
        
        /// <summary>
        /// The Action and ReplyAction strings must match the service's SOAP actions exactly; the
        /// split literals are joined at compile time into one string.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://proxy.SAL.example/ITotalAgilityLicenseProxyConfiguration/SetConnectionData", ReplyAction="http://proxy.SAL.example/ITotalAgilityLicenseProxyConfiguration/SetConnectionD" +
            "ataResponse")]
        void SetConnectionData(string url, string systemSessionId, global::System.TimeSpan retrySpan);
        
        /// <summary>
        /// IsOneWay is not set, so this void call still waits for a reply, and a service fault
        /// reaches the caller as an exception.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://proxy.SAL.example/ITotalAgilityLicenseProxyConfiguration/Test", ReplyAction="http://proxy.SAL.example/ITotalAgilityLicenseProxyConfiguration/TestResponse")]
        void Test(string url, string systemSessionId);
        
        [global::System.ServiceModel.OperationContractAttribute(Action="http://proxy.SAL.example/ITotalAgilityLicenseProxyConfiguration/Get" +
            "ProxySettings", ReplyAction="http://proxy.SAL.example/ITotalAgilityLicenseProxyConfiguration/GetProxySettingsRespons" +
            "e")]
        ProxySettings GetProxySettings();
    }
}
