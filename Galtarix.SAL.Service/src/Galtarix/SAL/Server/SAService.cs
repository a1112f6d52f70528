/*
 * Runs the license server as a Windows service. OnStart builds a SALicSvrOptions from values under
 * a LocalMachine registry key, using defaults when the key or a value is absent, then calls Init
 * and Start on the single SALicSvr held in m_oLicServer. OnStop and OnShutdown stop that same
 * instance and write the outcome to the event log. DebugStart and DebugStop let the launcher drive
 * the same start and stop code without the service control manager. Any exception during startup
 * is logged and ends the process with exit code -1.
 */
using System;
using System.ServiceProcess;
using System.IO;
using System.IO.Pipes;
using System.Runtime.Remoting;
using System.Diagnostics;
using ValnoRex;

namespace Galtarix.SAL.Server
{
    public class SAService : ServiceBase
    {
        public const string SERVICE_REGKEY = @"SOFTWARE\Galtarix\SALic";
        public const string SERVICE_NAME = @"KSALicenseService";
        /// <summary>
        /// Created on the first OnStart and kept for the life of the service; OnStop treats null as
        /// never started.
        /// </summary>
        private SALicSvr m_oLicServer;
        private System.ComponentModel.IContainer components;

        public SAService()
        {
            SAServiceResource.Culture = System.Globalization.CultureInfo.CurrentCulture; ;
            InitializeComponent();
        }

        // Debugs the specified command line args.
        public void DebugStart(string[] args)
        {
            this.OnStart(args);
        }

        /// <summary>
        /// Exposes the protected OnStop so the debug launcher can stop the server it started
        /// through DebugStart.
        /// </summary>
        public void DebugStop()
        {
            this.OnStop();
        }

        // called when the service is starting
        protected override void OnStart(string[] args)
        {
                try
                {                    
                    // Creating the server only when null lets a repeated OnStart reuse the
                    // existing instance instead of replacing it.
                    if (this.m_oLicServer == null)
                    {
                        this.m_oLicServer = new SALicSvr();
                    }

                //read the regkey if it exists, to indicate whether we must use the legacy server or not
                    SALicSvrOptions options = new SALicSvrOptions();
                    using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StringDecoder.Decode("ᒼᓘᓏᓝᓠᓊᓛᓎᓅᒴᓘᓏᓊᓡᓅᒼᒪᒵᓒᓌ"), false))
                    {
                        // With no key present, the ports and the HTTPS flag keep whatever defaults
                        // SALicSvrOptions sets.
                        if (key == null)
                        {
                            options.ServerType = eSALicSvrType.NET;
                            options.WcfServerType = eSALLicSvrWcfType.WITHOUTHTTPS;
                        }
                        else
                        {
                        //Read if Either .NET or Legacy
                            if (1 == (int)key.GetValue(StringDecoder.Decode("ᒪᓕᓕᓘᓠᒻᓎᓖᓘᓝᓎ"), 1))
                            {
                                // The value defaults to 1 when missing, so a key without it still
                                // selects NET; any other integer selects WP.
                                options.ServerType = eSALicSvrType.NET;
                            }
                            else
                            {
                                options.ServerType = eSALicSvrType.WP;
                            }
                            // Set before the HTTPS check as the starting type, which the branches
                            // below may override.
                            options.WcfServerType = eSALLicSvrWcfType.WITHOUTHTTPS;
                        //Read if Https or Without Https
                            if (1 == (int)key.GetValue(StringDecoder.Decode("ᒮᓗᓊᓋᓕᓎᒱᓝᓝᓙᓜ"), 0))
                            {
                                options.EnableHttps = true;
                                options.WcfServerType = eSALLicSvrWcfType.WITHHTTPS;
                                // The (int) casts unbox the stored value, so a value that is not a
                                // DWORD throws InvalidCastException and ends up in the startup
                                // catch below.
                                options.WcfServerPort = (int)key.GetValue(StringDecoder.Decode("ᓀᓌᓏᒼᓎᓛᓟᓎᓛᒹᓘᓛᓝ"), SALicSvr.WCF_HTTPS_DEFAULT_PORT);
                                // A stored 0 falls back to the HTTPS default port rather than
                                // turning the listener off.
                                if (options.WcfServerPort == 0) options.WcfServerPort = SALicSvr.WCF_HTTPS_DEFAULT_PORT;
                            }
                            else
                            {
                                options.WcfServerPort = (int)key.GetValue(StringDecoder.Decode("ᓀᓌᓏᒼᓎᓛᓟᓎᓛᒹᓘᓛᓝ"), SALicSvr.WCF_DEFAULT_PORT);
                                // Here 0 turns the WCF listener off: a stored WCF port of 0 with a
                                // legacy port of 9000 leaves the type LEGACY and LegacyServerPort
                                // 9000.
                                if (options.WcfServerPort == 0) options.WcfServerType = eSALLicSvrWcfType.LEGACY;
                                options.LegacyServerPort = (int)key.GetValue(StringDecoder.Decode("ᒵᓎᓐᓊᓌᓢᒼᓎᓛᓟᓎᓛᒹᓘᓛᓝ"), SALicSvr.DEFAULT_PORT);
                                if (options.LegacyServerPort == 0) options.WcfServerType = eSALLicSvrWcfType.WITHHTTPS;
                                // With both ports 0 there is nothing to listen on, so startup is
                                // aborted through the catch block.
                                if (options.LegacyServerPort == 0 && options.WcfServerPort == 0)
                                {
                                    throw new Exception(SAServiceResource.ConfigurationError);
                                }
                            }
                        }
                    }
                    // Fixed here whatever the registry holds.
                    options.MaxSessionsNonEnterprise = 10000;
                    // Init must receive the completed options before Start is called.
                    m_oLicServer.Init(options);
                    m_oLicServer.Start();
                }
                catch (Exception oException)
                {
                    Galtarix.SAL.Common.SAEventLogger.WriteErrorToEventLog(SAServiceResource.StartupFailure + oException.Message);
                    // Environment.Exit ends the process at once, so the started message below is
                    // written only after a successful Start.
                    this.ExitCode = -1;
                    Environment.Exit(-1);
                }
            // The mode text is read from SALicInterface.IsUsingDatabase after Start has run.
            Galtarix.SAL.Common.SAEventLogger.WriteToEventLog(SAServiceResource.ServiceStartedPrefix + StringDecoder.Decode("ᒉ") +
                 SAServiceResource.VersionLabel + StringDecoder.Decode("ᒉᒦᒉᒋ") +
                 ((SALicInterface.IsUsingDatabase)? SAServiceResource.DatabaseMode : SAServiceResource.FileMode) + StringDecoder.Decode("ᒋᒒ"),
                 EventLogEntryType.Information);
        }

        // called when the service is stopping.
        protected override void OnStop()
        {
            // Exceptions from Stop are logged and not rethrown, so OnStop still returns normally.
            if (m_oLicServer != null)
            {
                try
                {
                    m_oLicServer.Stop();
                    Galtarix.SAL.Common.SAEventLogger.WriteToEventLog(SAServiceResource.ServiceStoppedMessage,
                        EventLogEntryType.Information);
                }
                catch(Exception oException)
                {
                    Galtarix.SAL.Common.SAEventLogger.WriteErrorToEventLog(SAServiceResource.StopFailedMessage + StringDecoder.Decode("ᒉ") + oException.Message);
                }
            }
            else
            {
                // Reached when OnStop runs without a server having been created by OnStart.
                Galtarix.SAL.Common.SAEventLogger.WriteErrorToEventLog(SAServiceResource.StopFailedMessage);
            }
        }

        protected override void OnShutdown()
        {
            // Shutdown reuses the normal stop path, so the server is stopped and logged the same
            // way.
            this.OnStop();
            base.OnShutdown();
        } 

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// ServiceName uses the same Decode argument as SAServiceInstaller.
        /// </summary>
        void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.ServiceName = StringDecoder.Decode("ᒴᒼᒪᒵᓒᓌᓎᓗᓜᓎᒼᓎᓛᓟᓒᓌᓎ");
        }
    }
}
