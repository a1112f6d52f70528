/*
 * Each test starts the proxy's entry point with "-runlocally" on a background thread in this
 * process. The constructor then polls the shared connector until the configuration service
 * answers, so every test begins against a live proxy. Tests drive the configuration tool through
 * its Main, its MainForm and that connector, and check what the proxy stores and returns. Run
 * captures a Main's console output by swapping Console.Out for the call. Dispose closes the
 * connector and, only while the proxy thread still runs, sets the global stop event and joins the
 * thread, so a test that already stopped the proxy skips that step.
 */
using System;
using System.Configuration;
using System.IO;
using System.Reflection;
using System.Resources;
using System.ServiceModel;
using System.Threading;
using System.Windows.Forms;
using TotalAgility.StandIn;
using ValnoRex.TotalAgility.Proxy;
using ValnoRex.TotalAgility.ProxyConfig;
using ValnoRex.TotalAgility.ProxyConfig.LicenseProxyService;
using Xunit;

namespace LicenseProxy.Tests
{
    /// <summary>
    /// The proxy (017) started as "-runlocally" does, configured by LicProxyConfig (014) through
    /// its command line, its window and its connector; both programs' settings are in this test
    /// assembly's App.config.
    /// </summary>
    public class LicenseProxyTests : IDisposable
    {
        private const string TotalAgilityUrl = "http://localhost:19111/TotalAgility/";
        private const string StopSignalEventName = @"Global\TAProxyStopSignalEvent";
        /// <summary>
        /// One address serves the shared connector, the fresh connector in the stop test and the
        /// tool's /licenseproxyurl switch, so all of them reach the proxy that the constructor
        /// hosts.
        /// </summary>
        private static readonly string sm_strProxyUrl = ConfigurationManager.AppSettings["LicenseProxyUrl"];
        /// <summary>
        /// Expected messages are read from the tool's own resource strings, so the assertions
        /// follow whatever text those resources hold.
        /// </summary>
        private static readonly ResourceManager sm_toolResources = new ResourceManager("ValnoRex.TotalAgility.ProxyConfig.Properties.Resources", typeof(LicProxyConfigConnector).Assembly);

        private readonly Thread m_proxy;
        /// <summary>
        /// Stays -99 until the proxy's Main returns, so reading 0 proves Main really returned 0 and
        /// did not just go unobserved.
        /// </summary>
        private int m_nProxyExitCode = -99;
        private readonly LicProxyConfigConnector m_connector = new LicProxyConfigConnector(sm_strProxyUrl);

        public LicenseProxyTests()
        {
            // The entry point takes one string[] argument, so it is wrapped in an object[]; the
            // cast to int expects Main to return int. The field is written on the proxy thread and
            // read only after Join.
            m_proxy = new Thread(() => m_nProxyExitCode = (int)typeof(ProxyWindowsService).Assembly.EntryPoint.Invoke(null, new object[] { new[] { "-runlocally" } }));
            m_proxy.Start();
            // Attempts 0 to 99 catch and wait 100 ms each, about 10 s in all; on attempt 100 the
            // filter is false and EndpointNotFoundException leaves the constructor, failing the
            // test.
            for (int attempt = 0; ; attempt++)
            {
                try
                {
                    m_connector.GetProxySettings();
                    break;
                }
                catch (EndpointNotFoundException) when (attempt < 100)
                {
                    Thread.Sleep(100);
                }
            }
        }

        public void Dispose()
        {
            m_connector.Close();
            // OpenExisting needs the event that the running proxy created, so a proxy that already
            // stopped is not signalled again.
            if (m_proxy.IsAlive)
            {
                using (EventWaitHandle stopSignal = EventWaitHandle.OpenExisting(StopSignalEventName))
                {
                    stopSignal.Set();
                }
                // Join has no timeout and waits until the proxy's Main returns.
                m_proxy.Join();
            }
        }

        /// <summary>Runs a program's Main in this process and gives its exit code and console output, less the last line end.</summary>
        private static Tuple<int, string> Run(Type programType, params string[] args)
        {
            TextWriter console = Console.Out;
            var output = new StringWriter();
            Console.SetOut(output);
            try
            {
                object exitCode = programType.Assembly.EntryPoint.Invoke(null, new object[] { args });
                // TrimEnd drops every trailing CR and LF, so output ending in blank lines loses
                // those as well.
                return Tuple.Create((int)exitCode, output.ToString().TrimEnd('\r', '\n'));
            }
            finally
            {
                // Runs even when Main throws, so a failing call cannot leave later output going
                // into this StringWriter.
                Console.SetOut(console);
            }
        }

        private static Tuple<int, string> RunTool(params string[] args)
        {
            return Run(typeof(LicProxyConfigConnector), args);
        }

        private static string ToolError(string key, params object[] args)
        {
            // The key's message is formatted with args first, and the result is then passed as the
            // argument of CommandLineErrorFormat.
            return string.Format(sm_toolResources.GetString("CommandLineErrorFormat"), string.Format(sm_toolResources.GetString(key), args));
        }

        [Fact]
        public void RunLocallyHostsTheConfigurationServiceUntilStopServiceSignalsIt()
        {
            m_connector.SetConnectionData(TotalAgilityUrl, "session-4711", TimeSpan.Zero);

            ProxySettings settings = m_connector.GetProxySettings();
            Assert.Equal(TotalAgilityUrl, settings.TotalAgilityUrl);
            Assert.Equal("session-4711", settings.SystemSessionId);
            // The proxy runs in this process, so it writes this test domain's configuration file:
            // the URL must appear there, but the session id must not appear in plain text.
            string stored = File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile);
            Assert.Contains(TotalAgilityUrl, stored);
            Assert.DoesNotContain("session-4711", stored);

            // Run in this process, "-stopservice" only signals the stop event; the assertions
            // after it check that the hosted proxy then ends.
            Assert.Equal("Sent command to stop the windows service.", Run(typeof(ProxyWindowsService), "-stopservice").Item2);
            // Allows the proxy 10 s to return from Main after the signal.
            Assert.True(m_proxy.Join(10000));
            Assert.Equal(0, m_nProxyExitCode);
            // A new connector must fail to communicate once the proxy no longer hosts the service.
            Assert.ThrowsAny<CommunicationException>(() => new LicProxyConfigConnector(sm_strProxyUrl).GetProxySettings());

            // -stopservice's own process would end here and close its handle on the event.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // With the event gone, a second "-stopservice" finds no running proxy and reports that
            // instead.
            Assert.Equal("Proxy windows service has to be running for this command to be effective.", Run(typeof(ProxyWindowsService), "-stopservice").Item2);
        }

        [Fact]
        public void CommandLineStoresTheSettingsInTheRunningProxy()
        {
            Tuple<int, string> result = RunTool("/totalagilityurl", TotalAgilityUrl, "/systemsessionid", "session-0815", "/retryspan", "1500", "/licenseproxyurl", sm_strProxyUrl);

            Assert.Equal(0, result.Item1);
            Assert.Equal(sm_toolResources.GetString("ProxyConfiguredSuccess"), result.Item2);
            Assert.Equal("session-0815", m_connector.GetProxySettings().SystemSessionId);
        }

        [Fact]
        public void CommandLineRejectsRepeatedMissingAndMalformedValues()
        {
            // Switch names match regardless of case, so /totalagilityurl and /TotalAgilityUrl
            // count as the same switch given twice; each rejection gives exit code 1.
            Assert.Equal(Tuple.Create(1, ToolError("MultipleTotalAgilityUrls")), RunTool("/totalagilityurl", "a", "/TotalAgilityUrl", "b", "/systemsessionid", "s"));
            Assert.Equal(Tuple.Create(1, ToolError("NoTotalAgilityUrl")), RunTool("/systemsessionid", "s", "/licenseproxyurl", sm_strProxyUrl));
            Assert.Equal(Tuple.Create(1, ToolError("RetrySpanIncorrectFormat", "30s")), RunTool("/totalagilityurl", "a", "/systemsessionid", "s", "/retryspan", "30s"));

            // The next argument is itself a switch, so /totalagilityurl has no value; StartsWith
            // is used because more text follows the error.
            Tuple<int, string> result = RunTool("/totalagilityurl", "/systemsessionid", "s");
            Assert.Equal(1, result.Item1);
            Assert.StartsWith(ToolError("NoValueForSwitch", "/totalagilityurl"), result.Item2);
        }

        [Fact]
        public void CommandLineHelpWinsOverEverySwitch()
        {
            // /help after other switches still yields help with exit code 0; the printed text
            // begins with a line end.
            Assert.Equal(Tuple.Create(0, Environment.NewLine + sm_toolResources.GetString("CommandLineHelp")), RunTool("/totalagilityurl", "a", "/help"));
        }

        [Fact]
        public void TestReachesTotalAgilityWithTheSessionIdAndFailsOtherwise()
        {
            // The server listens at TotalAgilityUrl and, as the assertions expect, accepts only
            // "session-4711".
            using (new TotalAgilityServer(TotalAgilityUrl, "session-4711"))
            {
                m_connector.Test(TotalAgilityUrl, "session-4711");

                // A wrong session id reaches this client as FaultException<ExceptionDetail>.
                Assert.Throws<FaultException<ExceptionDetail>>(() => m_connector.Test(TotalAgilityUrl, "another session"));
            }
        }

        [Fact]
        public void TestRetriesAnUnreachableTotalAgilityForTheStoredRetrySpan()
        {
            // Nothing is expected to listen on port 19112, so Test keeps retrying for at least the
            // stored 1.5 s before it faults.
            m_connector.SetConnectionData(TotalAgilityUrl, "session-4711", TimeSpan.FromSeconds(1.5));
            DateTime start = DateTime.Now;

            Assert.Throws<FaultException<ExceptionDetail>>(() => m_connector.Test("http://localhost:19112/TotalAgility/", "session-4711"));
            Assert.True(DateTime.Now - start >= TimeSpan.FromSeconds(1.5));
        }

        [Fact]
        public void WindowGetSettingsFillsTheBoxesAndOkAndTestNeedBoth()
        {
            m_connector.SetConnectionData(TotalAgilityUrl, "session-4711", TimeSpan.Zero);
            // The form runs in this process; Show followed by DoEvents lets it finish loading
            // before the buttons are checked.
            using (var form = new MainForm())
            {
                form.Show();
                Application.DoEvents();
                Control.ControlCollection controls = form.Controls;
                // Both buttons start disabled while the boxes are empty.
                Assert.False(controls["btnOK"].Enabled);
                Assert.False(controls["btnTest"].Enabled);

                ((Button)controls["btnGetSettings"]).PerformClick();

                Assert.Equal(TotalAgilityUrl, controls["tbTotalAgilityUrl"].Text);
                Assert.Equal("session-4711", controls["tbSystemSessionId"].Text);
                Assert.True(controls["btnOK"].Enabled);
                Assert.True(controls["btnTest"].Enabled);

                // A session id of only white space disables both buttons again, just as an empty
                // one does.
                controls["tbSystemSessionId"].Text = " ";
                Assert.False(controls["btnOK"].Enabled);
                Assert.False(controls["btnTest"].Enabled);
            }
        }
    }
}
