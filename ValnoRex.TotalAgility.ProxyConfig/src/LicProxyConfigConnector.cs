using System;
using System.Configuration;
using System.ServiceModel;
using System.ServiceModel.Channels;
using ValnoRex.TotalAgility.ProxyConfig.LicenseProxyService;

namespace ValnoRex.TotalAgility.ProxyConfig
{
    /// <summary>
    /// Connector class to access License Proxy configuration website.
    /// </summary>
    public class LicProxyConfigConnector
    {
        #region Constants

        /// <summary>
        /// appSettings key read only by the parameterless constructor. The command line's
        /// /licenseproxyurl skips it by using the string constructor.
        /// </summary>
        private const String LicenseProxyUrlSetting = "LicenseProxyUrl";
        /// <summary>
        /// BasicHttpBinding(string) loads its settings from the binding configuration with this
        /// name. That entry must exist in the application configuration file.
        /// </summary>
        private const String LicenseProxyBindingName = "proxyConfigServiceBinding";

        /// <summary>
        /// Default value for LP retry span time stamp
        /// </summary>
        public static readonly TimeSpan DefaultRetrySpan = TimeSpan.Zero;

        #endregion

        #region Private fields
        /// <summary>
        /// Stores WCF client
        /// </summary>
        private readonly TotalAgilityLicenseProxyConfigurationClient _proxyConfigurationClient;
        #endregion
        #region Public methods

        /// <summary>
        /// Default constructor - gets url for License Proxy configuration service
        /// from the application configuration file.
        /// </summary>
        public LicProxyConfigConnector()
        {
            // Configuration problems surface here as constructor exceptions. MainForm catches them
            // and exits the application.
            _proxyConfigurationClient = ConnectToConfigurationService(GetConfigurationServiceUrlFromConfig());
        }

        /// <summary>
        /// Constructor - useful for unit testing
        /// </summary>
        /// <param name="serviceUrl"></param>
        public LicProxyConfigConnector(String serviceUrl)
        {
            if (String.IsNullOrEmpty(serviceUrl))
            {
                throw new ArgumentException("serviceUrl is null or empty");
            }
            _proxyConfigurationClient = ConnectToConfigurationService(serviceUrl);
        }

        /// <summary>
        /// Sets connection data for LP instance.
        /// </summary>
        /// <param name="totalAgilityUrl">URL for Galtarix TotalAgility server.</param>
        /// <param name="systemSessionId">System session id from the Galtarix TotalAgility Administration/System page.</param>
        /// <param name="retrySpan">Time Span Timeout Value for LP retry</param>
        public void SetConnectionData(String totalAgilityUrl, String systemSessionId, TimeSpan retrySpan)
        {

            // Both values are checked here so that empty input fails with ArgumentException before
            // any service call is made.
            if (String.IsNullOrEmpty(totalAgilityUrl))
            {
                throw new ArgumentException("totalAgilityUrl is null or empty");
            }
            if (String.IsNullOrEmpty(systemSessionId))
            {
                throw new ArgumentException("systemSessionId is null or empty");
            }
            // retrySpan is passed through as given. The form always sends DefaultRetrySpan (zero);
            // only the command line sends another value.
            _proxyConfigurationClient.SetConnectionData(totalAgilityUrl, systemSessionId, retrySpan);
        }

        /// <summary>
        /// Tests connection to TotalAgility REST API
        /// </summary>
        /// <param name="totalAgilityUrl">URL for Galtarix TotalAgility server.</param>
        /// <param name="systemSessionId">System session id from the Galtarix TotalAgility Administration/System page.</param>
        public void Test(String totalAgilityUrl, String systemSessionId)
        {
            if (String.IsNullOrEmpty(totalAgilityUrl))
            {
                throw new ArgumentException("totalAgilityUrl is null or empty");
            }
            if (String.IsNullOrEmpty(systemSessionId))
            {
                throw new ArgumentException("systemSessionId is null or empty");
            }
            _proxyConfigurationClient.Test(totalAgilityUrl, systemSessionId);
        }

        /// <summary>
        /// Get current settings from the License Proxy
        /// </summary>
        /// <returns></returns>
        public ProxySettings GetProxySettings()
        {
            return _proxyConfigurationClient.GetProxySettings();
        }

        /// <summary>
        /// Closes WCF connection
        /// </summary>
        public void Close()
        {
            // A WCF client whose channel has faulted throws from Close. Swallowing it keeps
            // MainForm.Dispose from failing while the form is torn down.
            try
            {
                _proxyConfigurationClient.Close();
            }
            catch (Exception)
            {
                // Exception could be thrown by WCF client, which we should ignore here, as we
                // are only closing connection
            }
        }

        #endregion
        #region Private helper methods

        /// <summary>
        /// Connects to configuration service, using WCF proxy class
        /// </summary>
        /// <param name="serviceUrl">The license proxy web service URL.</param>
        /// <returns></returns>
        private static TotalAgilityLicenseProxyConfigurationClient ConnectToConfigurationService(String serviceUrl)
        {
            if (String.IsNullOrEmpty(serviceUrl))
            {
                throw new ArgumentException("serviceUrl is null or empty");
            }
            // Only the binding settings come from configuration. The endpoint address is always
            // the serviceUrl argument.
            Binding serviceBinding = new BasicHttpBinding(LicenseProxyBindingName);
            return new TotalAgilityLicenseProxyConfigurationClient(
                serviceBinding, new EndpointAddress(serviceUrl));

        }

        /// <summary>
        /// Gets the license proxy url service from the config file.
        /// </summary>
        /// <returns></returns>
        private static String GetConfigurationServiceUrlFromConfig()
        {
            // AppSettings returns null when the key is absent. A missing key and an empty value
            // are both rejected.
            String url = ConfigurationManager.AppSettings[LicenseProxyUrlSetting];
            if (String.IsNullOrEmpty(url))
            {
                throw new ArgumentException("LicenseProxyUrl is null or empty");
            }

            return url;
        }

        #endregion
    }
}
