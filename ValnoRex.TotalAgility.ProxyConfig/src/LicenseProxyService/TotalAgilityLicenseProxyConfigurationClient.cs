/*
 * Client class that implements the contract by forwarding each call to the channel that ClientBase
 * builds from an endpoint and binding. The constructors only choose where those endpoint settings
 * come from. Each operation is a single pass-through with no local logic, so faults and timeouts
 * come straight from the channel.
 */
namespace ValnoRex.TotalAgility.ProxyConfig.LicenseProxyService {


    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class TotalAgilityLicenseProxyConfigurationClient : System.ServiceModel.ClientBase<ITotalAgilityLicenseProxyConfiguration>, ITotalAgilityLicenseProxyConfiguration {
        /// <summary>
        /// With no arguments, ClientBase looks up the endpoint for this contract in the application
        /// configuration file.
        /// </summary>
        public TotalAgilityLicenseProxyConfigurationClient() {
        }
        public TotalAgilityLicenseProxyConfigurationClient(string endpointConfigurationName) : base(endpointConfigurationName) {
        }

        public TotalAgilityLicenseProxyConfigurationClient(string endpointConfigurationName, string remoteAddress) : base(endpointConfigurationName, remoteAddress) {
        }

        public TotalAgilityLicenseProxyConfigurationClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : base(endpointConfigurationName, remoteAddress) {
        }

        /// <summary>
        /// Uses the given binding and address directly, so no configuration entry is needed.
        /// </summary>
        public TotalAgilityLicenseProxyConfigurationClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : base(binding, remoteAddress) {
        }

        /// <summary>
        /// All calls share the ClientBase channel; once a call faults it, later calls on this
        /// instance fail, and a new client is needed.
        /// </summary>
        public void SetConnectionData(string url, string systemSessionId, System.TimeSpan retrySpan) {
            base.Channel.SetConnectionData(url, systemSessionId, retrySpan);
        }

        public void Test(string url, string systemSessionId) {
            base.Channel.Test(url, systemSessionId);
        }

        public ProxySettings GetProxySettings() {
            return base.Channel.GetProxySettings();
        }
    }
}
