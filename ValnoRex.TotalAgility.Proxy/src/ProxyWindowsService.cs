using System;
using System.ServiceModel;
using System.ServiceProcess;
using System.Threading;
using ValnoRex.TotalAgility.ProxyCommon.Logging;

namespace ValnoRex.TotalAgility.Proxy
{
    /// <summary>
    /// The licence proxy's Windows service. It hosts the configuration service at the address
    /// that the configuration file's system.serviceModel section gives it.
    /// </summary>
    public class ProxyWindowsService : ServiceBase
    {
        private static readonly Logger Log = Logger.GetAssemblyLogger<ProxyWindowsService>();

        /// <summary>
        /// The name that Program's -stopservice opens.
        /// </summary>
        private const string StopSignalEventName = @"Global\TAProxyStopSignalEvent";

        private ServiceHost _configurationHost;
        private RegisteredWaitHandle _stopSignalWait;

        public ProxyWindowsService()
        {
            ServiceName = "TotalAgilityLicenseProxy";
            StopSignaler = LicenseUtilities.CreateSharedEvent(StopSignalEventName);
        }

        /// <summary>
        /// Set to stop the proxy, by -stopservice or, in a console run, by Ctrl+C.
        /// </summary>
        public EventWaitHandle StopSignaler { get; }

        /// <summary>
        /// Starts the proxy in a console, as OnStart does for the service control manager. The
        /// caller waits on StopSignaler and then calls cleanUp.
        /// </summary>
        public void OnDebug()
        {
            Console.CancelKeyPress += (sender, e) =>
            {
                e.Cancel = true;
                StopSignaler.Set();
            };
            OpenConfigurationHost();
        }

        /// <summary>
        /// Closes the configuration service.
        /// </summary>
        public void cleanUp()
        {
            using (Log.StartNewActivity("Stopping the License Proxy"))
            {
                _stopSignalWait?.Unregister(null);
                _stopSignalWait = null;
                if (_configurationHost != null)
                {
                    _configurationHost.Close();
                    _configurationHost = null;
                }
            }
        }

        protected override void OnStart(string[] args)
        {
            OpenConfigurationHost();
            // As a service nobody waits on the stop signal but the service itself.
            _stopSignalWait = ThreadPool.RegisterWaitForSingleObject(StopSignaler, (state, timedOut) => Stop(), null, Timeout.Infinite, true);
        }

        protected override void OnStop()
        {
            cleanUp();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                StopSignaler.Dispose();
            }
            base.Dispose(disposing);
        }

        private void OpenConfigurationHost()
        {
            using (Log.StartNewActivity("Starting the License Proxy"))
            {
                _configurationHost = new ServiceHost(new TotalAgilityLicenseProxyConfiguration());
                _configurationHost.Open();
                foreach (var endpoint in _configurationHost.Description.Endpoints)
                {
                    Log.LogVerbose("Configuration service listening at {0}", endpoint.Address);
                }
            }
        }
    }
}
