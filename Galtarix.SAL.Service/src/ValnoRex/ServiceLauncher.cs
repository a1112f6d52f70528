/*
 * Entry point of the executable. When the first argument matches a decoded flag, it runs SAService
 * in-process: it starts the service, sets a named "running" event, and waits for a named stop
 * event on a background task that ends the message loop, then stops the service in finally. A
 * second matching flag runs the loop without a window; otherwise LicenseNoticeForm is shown.
 * Without the flag, the service is handed to ServiceBase.Run for the control manager.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.ServiceProcess;

namespace ValnoRex
{
    static class ServiceLauncher
    {
        static void Main(string[] args)
        {
            var debugMode = false;
            var noWf = false;
            if (args.Length > 0 && args[0] == StringDecoder.Decode("ᒖᓍᓎᓋᓞᓐ"))
            {
                debugMode = true;

                if (args.Length > 1 && args[1] == StringDecoder.Decode("ᒖᓜᓒᓕᓎᓗᓝ"))
                {
                    noWf = true;
                }
            }

            if (debugMode)
            {
                Galtarix.SAL.Server.SAService Service = new Galtarix.SAL.Server.SAService();
                try
                {
                    // Startup service
                    Service.DebugStart(args);

                    // Signal service is a now running in debug mode
                    using (EventWaitHandle running = new EventWaitHandle(false, EventResetMode.ManualReset, StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᓅᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒼᓎᓛᓟᓎᓛᒼᓝᓊᓛᓝ")))
                    {
                        running.Set();
                    }
                    using (EventWaitHandle serverStopEvent = new EventWaitHandle(false, EventResetMode.ManualReset, StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᓅᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒼᓎᓛᓟᓎᓛᒼᓝᓘᓙ")))
                    {
                        // Clears a stop signal that may still be set on the shared named event, so
                        // the loop does not end as soon as it starts.
                        serverStopEvent.Reset();
                        Task.Run(new Action(
                            delegate
                            {
                                // Wait for the stop event to be signalled, then end the message loop
                                serverStopEvent.WaitOne();
                                // Application.Exit ends whichever loop Application.Run started,
                                // which lets control reach the finally block.
                                Application.Exit();
                            }
                        ));
                        if (noWf)
                        {
                            Application.Run();
                        }
                        else
                        {
                            Application.Run(new LicenseNoticeForm());
                        }
                    }
                }
                catch (Exception e)
                {
                    // OnStart handles its own failures by exiting the process, so this catch sees
                    // the exceptions raised by the event or message-loop code.
                    MessageBox.Show(Galtarix.SAL.Server.SAServiceResource.StartupFailure + e.Message);
                }
                finally
                {
                    // Stop service
                    Service.DebugStop();
                }
            }
            else
            {
                // Normal path when the service is started by the service control manager.
                ServiceBase.Run(new ServiceBase[] { new Galtarix.SAL.Server.SAService() });
            }
        }
    }
}
