using System;
using System.ServiceModel;
using ValnoRex.TotalAgility.ProxyCommon;

namespace ValnoRex.TotalAgility.Proxy
{
    /// <summary>
    /// The configuration service that LicProxyConfig calls. Namespace, names and parameter names
    /// make its actions and messages, so they match the tool's client copy.
    /// </summary>
    [ServiceContract(Namespace = "http://proxy.SAL.example")]
    public interface ITotalAgilityLicenseProxyConfiguration
    {
        [OperationContract]
        void SetConnectionData(string url, string systemSessionId, TimeSpan retrySpan);

        [OperationContract]
        void Test(string url, string systemSessionId);

        [OperationContract]
        ProxySettings GetProxySettings();
    }
}
