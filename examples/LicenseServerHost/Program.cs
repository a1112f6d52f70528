// Host of the licence server core (022) for runs here. The service program (021) stops after
// SALicSvr.Start, at its hidden resources, so this does its part: it starts SALicSvr with the
// options SAService.OnStart builds when the service's registry key is missing (.NET server, WCF and
// Remoting without HTTPS on the default ports, 10000 sessions) and stops it on Enter. The Remoting
// channel is registered beforehand, bound to 127.0.0.1, and SALicSvr uses it. The usage report's
// configuration file and table are laid out first, so that the report runs.
using System;
using System.Collections;
using System.Data.Common;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using Galtarix.SAL.Server;

namespace LicenseServerHost
{
    internal static class Program
    {
        private static void Main()
        {
            try
            {
                UsageReportSetup.Prepare();
            }
            catch (DbException oException)
            {
                Console.WriteLine("The usage report's database can't be prepared: " + oException.Message);
            }
            SALicSvrOptions options = new SALicSvrOptions
            {
                ServerType = eSALicSvrType.NET,
                WcfServerType = eSALLicSvrWcfType.WITHOUTHTTPS,
                MaxSessionsNonEnterprise = 10000
            };
            ChannelServices.RegisterChannel(new HttpChannel(new Hashtable { ["port"] = options.LegacyServerPort, ["bindTo"] = "127.0.0.1" }, null, null), false);
            SALicSvr server = new SALicSvr();
            server.Init(options);
            server.Start();
            Console.WriteLine($"Licence server running: WCF and REST on localhost:{options.WcfServerPort}, Remoting on 127.0.0.1:{options.LegacyServerPort} ({(SALicInterface.IsUsingDatabase ? "database" : "file")} mode). Enter stops it.");
            Console.ReadLine();
            server.Stop();
            Console.WriteLine("Licence server stopped.");
        }
    }
}
