/*
 * Picks one of three run modes from the command line. With the single argument "-runlocally" it
 * hosts the service in this process until the service's stop handle is signaled. With
 * "-stopservice" it sets a named global event. Otherwise it hands the service to the Windows
 * service control manager. Any exception that escapes is logged and makes the exit code -1.
 */
using ValnoRex.TotalAgility.ProxyCommon.Logging;
using System;
using System.ServiceProcess;
using System.Threading;
using System.Security.AccessControl;

namespace ValnoRex.TotalAgility.Proxy
{
    static class Program
    {
        private static readonly Logger Logger = Logger.GetAssemblyLogger<ProxyWindowsService>();

        private const string RunLocally = "-runlocally";
        private const string StopService = "-stopservice";

        static int Main(string[] args)
        {
            int res = 0;
            try
            {
                // Matching is case-insensitive and needs exactly one argument; any other count,
                // including none, falls through to the service control manager branch.
                if (args.Length == 1 && args[0].Equals(RunLocally, StringComparison.OrdinalIgnoreCase))
                {
                    RunServiceLocally();
                }                
                else if (args.Length == 1 && args[0].Equals(StopService, StringComparison.OrdinalIgnoreCase))
                {
                    try
                    {
                        // Modify rights are enough to call Set, and the "Global\" prefix looks the
                        // event up across sessions; if no such event exists, OpenExisting throws
                        // the handled WaitHandleCannotBeOpenedException.
                        EventWaitHandle stopSignaler = EventWaitHandle.OpenExisting(@"Global\TAProxyStopSignalEvent", EventWaitHandleRights.Modify);
                        stopSignaler.Set();

                        Console.WriteLine("Sent command to stop the windows service.");
                    }
                    catch(WaitHandleCannotBeOpenedException)
                    {
                        Console.WriteLine("Proxy windows service has to be running for this command to be effective.");
                    }
                    catch(UnauthorizedAccessException uae)
                    {
                        Console.WriteLine("Access level insufficient to send command to existing windows service. Error details:" + uae.Message);
                    }
                }
                else
                {
                    ServiceBase.Run(new ServiceBase[] { new ProxyWindowsService() });
                }
            }
            catch (Exception ex)
            {
                Logger.LogError("Exception thrown in TotalAgilityProxy.Program.Main() routine: {0}", ex.ToString());
                res = -1;
            }

            return res;
        }
               
        /// <summary>
        /// Runs the windows service embedded in this application. Used for debugging.
        /// </summary>
        private static void RunServiceLocally()
        {
            using (Logger.StartNewActivity("Running with -runlocally flag"))
            {
                using (var newService = new ProxyWindowsService())
                {
                    newService.OnDebug();
                    // Blocks the calling thread until the service's StopSignaler is signaled;
                    // cleanUp then runs before the using block disposes the service.
                    newService.StopSignaler.WaitOne();

                    newService.cleanUp();
                }
            }
        }
    }
}
