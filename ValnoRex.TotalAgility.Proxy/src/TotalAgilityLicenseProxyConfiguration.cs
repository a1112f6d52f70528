/*
 * A single service instance keeps the connection settings in three fields, loaded from appSettings
 * when it is constructed and guarded by one lock. SetConnectionData writes new values to the
 * executable's configuration file and then to the fields. GetProxySettings reads the fields and
 * unprotects the session id. Test uses the stored retry span with the URL and id it is passed, and
 * turns HTTP failures into the WCF exceptions that RetryOnBusy treats as busy.
 */
using System;
using System.Configuration;
using System.Net;
using System.ServiceModel;
using System.Threading;
using ValnoRex.TotalAgility.ProxyCommon;
using ValnoRex.TotalAgility.ProxyCommon.Logging;

namespace ValnoRex.TotalAgility.Proxy
{
    /// <summary>
    /// Keeps the proxy's connection settings, the system session id protected for this machine,
    /// and stores them in the appSettings of its configuration file, from which the next start
    /// reads them. Failures reach the tool with their message.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true)]
    public class TotalAgilityLicenseProxyConfiguration : ITotalAgilityLicenseProxyConfiguration
    {
        private static readonly Logger Log = Logger.GetAssemblyLogger<TotalAgilityLicenseProxyConfiguration>();

        private const string TotalAgilityUrlSetting = "TotalAgilityUrl";
        private const string SystemSessionIdSetting = "SystemSessionId";
        private const string RetrySpanSetting = "RetrySpan";
        /// <summary>
        /// Request header that carries the system session id to TotalAgility.
        /// </summary>
        private const string SessionIdHeader = "SystemSessionId";

        /// <summary>
        /// Readers share this lock, and SetConnectionData holds it exclusively across the file
        /// write and the field updates.
        /// </summary>
        private readonly ReaderWriterLockSlim _settingsLock = new ReaderWriterLockSlim();
        private string _totalAgilityUrl = ConfigurationManager.AppSettings[TotalAgilityUrlSetting];
        private string _protectedSystemSessionId = ConfigurationManager.AppSettings[SystemSessionIdSetting];
        /// <summary>
        /// TimeSpan.Zero is passed as the default for a missing setting.
        /// </summary>
        private TimeSpan _retrySpan = LicenseUtilities.GetAppSetting<TimeSpan>(RetrySpanSetting, TimeSpan.TryParse, TimeSpan.Zero);

        public void SetConnectionData(string url, string systemSessionId, TimeSpan retrySpan)
        {
            using (Log.StartNewActivity("Setting connection data for {0}", url))
            using (var scope = new ReadWriteLockScope(_settingsLock))
            {
                scope.EnterWrite();
                // Protect runs before the file is touched, so a failure here leaves both the file
                // and the fields unchanged.
                string protectedSystemSessionId = LicenseUtilities.Protect(systemSessionId);
                Configuration config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                KeyValueConfigurationCollection settings = config.AppSettings.Settings;
                // Each key is removed before it is added, so the key holds only the new value.
                settings.Remove(TotalAgilityUrlSetting);
                settings.Add(TotalAgilityUrlSetting, url);
                settings.Remove(SystemSessionIdSetting);
                settings.Add(SystemSessionIdSetting, protectedSystemSessionId);
                settings.Remove(RetrySpanSetting);
                // TimeSpan.ToString gives the constant format, for example "00:00:30" for 30
                // seconds, which TimeSpan.TryParse reads back at the next start.
                settings.Add(RetrySpanSetting, retrySpan.ToString());
                config.Save(ConfigurationSaveMode.Modified);

                // The fields change only after Save returns, so a failed save keeps the old
                // in-memory settings.
                _totalAgilityUrl = url;
                _protectedSystemSessionId = protectedSystemSessionId;
                _retrySpan = retrySpan;
            }
        }

        public void Test(string url, string systemSessionId)
        {
            TimeSpan retrySpan;
            using (var scope = new ReadWriteLockScope(_settingsLock))
            {
                scope.EnterRead();
                // The span is copied and the lock is released before the network call, so a slow
                // test does not block SetConnectionData.
                retrySpan = _retrySpan;
            }
            LicenseUtilities.RetryOnBusy(() => RequestTotalAgility(url, systemSessionId), retrySpan, "Test " + url);
        }

        public ProxySettings GetProxySettings()
        {
            using (var scope = new ReadWriteLockScope(_settingsLock))
            {
                scope.EnterRead();
                return new ProxySettings
                {
                    TotalAgilityUrl = _totalAgilityUrl,
                    SystemSessionId = String.IsNullOrEmpty(_protectedSystemSessionId) ? null : LicenseUtilities.Unprotect(_protectedSystemSessionId)
                };
            }
        }

        /// <summary>
        /// Any answer but a success status fails. An unreachable or busy server fails as it does
        /// for a WCF client, so that RetryOnBusy retries it within the retry span.
        /// </summary>
        private static void RequestTotalAgility(string url, string systemSessionId)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            // The session id is sent as given, not in its protected form.
            request.Headers[SessionIdHeader] = systemSessionId;
            try
            {
                // Error statuses other than 503, such as 404 or 500, raise a WebException that
                // passes through unmapped.
                request.GetResponse().Close();
            }
            catch (WebException ex) when (ex.Status == WebExceptionStatus.ConnectFailure)
            {
                throw new EndpointNotFoundException(ex.Message, ex);
            }
            catch (WebException ex) when ((ex.Response as HttpWebResponse)?.StatusCode == HttpStatusCode.ServiceUnavailable)
            {
                throw new ServerTooBusyException(ex.Message, ex);
            }
        }
    }
}
