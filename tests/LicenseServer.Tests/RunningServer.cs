using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.ServiceModel;
using Galtarix.SAL.Server;
using LicenseServerHost;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace LicenseServer.Tests
{
    /// <summary>
    /// The licence server started in-process with the options SAService.OnStart builds from its
    /// registry key (ports from this test assembly's range), with the usage report's configuration
    /// file and table laid out as the example host lays them out. The Remoting channel is registered
    /// beforehand, bound to 127.0.0.1 (which its clients then name), and SALicSvr uses it. Endpoint addresses are hidden names in
    /// the code, so they are read from the running server.
    /// </summary>
    internal sealed class RunningServer : IDisposable
    {
        internal const int WcfPort = 19201;
        internal const int LegacyPort = 19202;

        static RunningServer()
        {
            ChannelServices.RegisterChannel(new HttpChannel(new Hashtable { ["port"] = LegacyPort, ["bindTo"] = "127.0.0.1" }, null, null), false);
            UsageReportSetup.Prepare();
        }

        internal readonly SALicSvr Server = new SALicSvr();

        internal RunningServer(eSALicSvrType eServerType = eSALicSvrType.NET, int nMaxSessionsNonEnterprise = 10000)
        {
            Server.Init(new SALicSvrOptions
            {
                ServerType = eServerType,
                WcfServerType = eSALLicSvrWcfType.WITHOUTHTTPS,
                WcfServerPort = WcfPort,
                LegacyServerPort = LegacyPort,
                MaxSessionsNonEnterprise = nMaxSessionsNonEnterprise
            });
            Server.Start();
        }

        internal SALicInterface Interface => (SALicInterface)Field("m_oLicInterface");

        internal string RemotingUrl => $"http://127.0.0.1:{LegacyPort}/" + ((ObjRef)Field("m_objRef")).URI.TrimStart('/');

        internal Uri Address<TContract>() =>
            ((ServiceHost)Field("m_WcfServiceHost")).Description.Endpoints.Single(e => e.Contract.ContractType == typeof(TContract)).Address.Uri;

        public void Dispose() => Server.Stop();

        private object Field(string strName) => typeof(SALicSvr).GetField(strName, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Server);
    }
}
