using System;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using ValnoRex.TotalAgility.ProxyConfig.Properties;

namespace ValnoRex.TotalAgility.ProxyConfig
{
    /// <summary>
    /// Contains program entry point.
    /// </summary>
    internal static class Program
    {
        /// <summary>
        /// Constant with name of command line parameter to display help.
        /// </summary>
        private const String HelpArg = "/help";

        /// <summary>
        /// Constant with name of command line parameter to specify TotalAgility url.
        /// </summary>
        private const String TotalAgilityUrlArg = "/totalagilityurl";

        /// <summary>
        /// Constant with name of command line parameter to specify system session id.
        /// </summary>
        private const String SystemSessionIdArg = "/systemsessionid";

        /// <summary>
        /// Constant with name of command line parameter to specify retry span.
        /// </summary>
        private const String RetrySpanArg = "/retryspan";

        /// <summary>
        /// Constant with name of command line parameter to specify license proxy url.
        /// </summary>
        private const String LicenseProxyUrlArg = "/licenseproxyurl";        

        /// <summary>
        /// Constant for application exit code in case of successfull execution.
        /// </summary>
        private const int ExitSuccess = 0;

        /// <summary>
        /// Constant for application exit code in case of error.
        /// </summary>
        private const int ExitError = 1;

        /// <summary>
        /// Entry point, displays GUI configuration window
        /// </summary>
        /// <param name="args">Command line.</param>
        /// <returns>The exit code that application is going to return.</returns>
        [STAThread]
        private static int Main(string[] args)
        {
            int exitCode = ExitSuccess;

            // Any argument at all selects console mode, even one that is not a known switch. Only
            // an empty command line opens the window.
            if (args.Length == 0)
            {
                // showing window help app to be configured
                System.Windows.Forms.Application.EnableVisualStyles();
                // This must run before the first window is created.
                System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);
                System.Windows.Forms.Application.Run(new MainForm());
                // The window's outcome never changes the exit code. Errors there go to message
                // boxes and the event log.
                exitCode = ExitSuccess;
            }
            else
            {
                // attaching console to output configuration error messages to it
                if (!NativeMethods.AttachConsole(NativeMethods.AttachParentProcess))
                {
                    // AttachConsole fails when no parent console exists, for example when started
                    // from Explorer. A new console is opened so the messages are visible. The
                    // result is not checked.
                    NativeMethods.AllocConsole();
                }
                // processing command line parameters
                exitCode = RunFromCommandline(args);
                NativeMethods.FreeConsole();
            }

            return exitCode;
        }

        /// <summary>
        /// Helper method which implements command line functionality. Can sets TotalAgility Url and System Session ID, or connects
        /// to License proxy
        /// </summary>
        /// <param name="args">Command line arguments</param>
        /// <returns>Exit code.</returns>
        private static int RunFromCommandline(String[] args)
        {
            int exitCode = ExitSuccess;

            try
            {
                // /help anywhere on the line wins over every other switch. Nothing is sent, and
                // the exit code is 0.
                if (args.Contains(HelpArg))
                {
                    ShowUsage();
                    return exitCode;
                }

                String totalAgilityUrl;
                String systemSessionId;
                Boolean retrySpanFound;
                String retrySpan;
                Boolean licenseProxyUrlFound;
                String licenseProxyUrl;
                // Throws ArgumentException for a duplicate switch, a switch without a value, or a
                // missing required switch. The catch below turns that into exit code 1.
                ParseCommandLine(args, out totalAgilityUrl, out systemSessionId, out retrySpanFound, out retrySpan, out licenseProxyUrlFound, out licenseProxyUrl);
                TimeSpan retrySpanValue;
                if (retrySpanFound)
                {
                    int retrySpanMs;
                    // The value is whole milliseconds as Int32 in the current culture. For
                    // example, "/retryspan 30000" gives 30 seconds, while "30s" or "1.5" is
                    // rejected.
                    if (!Int32.TryParse(retrySpan, out retrySpanMs))
                    {
                        throw new ArgumentException(String.Format(CultureInfo.CurrentCulture, Resources.RetrySpanIncorrectFormat, retrySpan));
                    }

                    retrySpanValue = TimeSpan.FromMilliseconds(retrySpanMs);
                }
                else
                {
                    // Without /retryspan, TimeSpan.Zero is sent.
                    retrySpanValue = LicProxyConfigConnector.DefaultRetrySpan;
                }

                // /licenseproxyurl overrides the LicenseProxyUrl setting, which is then not read.
                // An empty value is rejected by the connector.
                LicProxyConfigConnector connector = licenseProxyUrlFound ? new LicProxyConfigConnector(licenseProxyUrl) : new LicProxyConfigConnector();
                connector.SetConnectionData(totalAgilityUrl, systemSessionId, retrySpanValue);
                Console.WriteLine(Resources.ProxyConfiguredSuccess);
            }
            catch (Exception ex)
            {
                exitCode = ExitError; 
                string errMsg = Resources.CommandLineErrorFormat;
                // The console shows only ex.Message. The event log gets the full exception text
                // formatted into the same {0} placeholder.
                Console.WriteLine(errMsg, ex.Message);
                EventLog.WriteEntry("License Proxy Config", string.Format(CultureInfo.InvariantCulture, errMsg, ex),
                    EventLogEntryType.Error);
            }

            return exitCode;
        }

        /// <summary>
        /// Parses command line to extract TotalAgility URI and Session id.
        /// </summary>
        /// <param name="args">Command line parameters</param>
        /// <param name="totalAgilityUrl">TotalAgility URI</param>
        /// <param name="systemSessionId">TotalAgility Session id</param>
        /// <param name="retrySpanFound">Retry span found</param>
        /// <param name="retrySpan">Retry span value</param>
        /// <param name="licenseProxyUrlFound">License Proxy URL found</param>
        /// <param name="licenseProxyUrl">License Proxy URL</param>
        private static void ParseCommandLine(String[] args, out String totalAgilityUrl, out String systemSessionId, out Boolean retrySpanFound, out String retrySpan, out Boolean licenseProxyUrlFound, out String licenseProxyUrl)
        {
            bool totalAgilityUrlFound = false;
            totalAgilityUrl = String.Empty;
            bool sessionIdFound = false;
            systemSessionId = String.Empty;
            retrySpanFound = false;
            retrySpan = String.Empty;
            licenseProxyUrlFound = false;
            licenseProxyUrl = String.Empty;

            // Switch names match ignoring case. Unknown arguments and stray values are skipped. A
            // consumed value never matches a switch on the next pass because it cannot start with
            // "/".
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i].Equals(TotalAgilityUrlArg, StringComparison.OrdinalIgnoreCase))
                {
                    // A repeated switch is rejected even when both values are equal.
                    if (totalAgilityUrlFound)
                    {
                        throw new ArgumentException(Resources.MultipleTotalAgilityUrls);
                    }
                    totalAgilityUrl = TryGetNextArg(args, i);
                    totalAgilityUrlFound = true;
                }

                if (args[i].Equals(SystemSessionIdArg, StringComparison.OrdinalIgnoreCase))
                {
                    if (sessionIdFound)
                    {
                        throw new ArgumentException(Resources.MultipleSessionIds);
                    }
                    systemSessionId = TryGetNextArg(args, i);
                    sessionIdFound = true;
                }

                if (args[i].Equals(RetrySpanArg, StringComparison.OrdinalIgnoreCase))
                {
                    if (retrySpanFound)
                    {
                        throw new ArgumentException(Resources.MultipleRetrySpans);
                    }
                    retrySpan = TryGetNextArg(args, i);
                    retrySpanFound = true;
                }

                if (args[i].Equals(LicenseProxyUrlArg, StringComparison.OrdinalIgnoreCase))
                {
                    if (licenseProxyUrlFound)
                    {
                        throw new ArgumentException(Resources.MultipleLicenseProxyUrls);
                    }
                    licenseProxyUrl = TryGetNextArg(args, i);
                    licenseProxyUrlFound = true;
                }
            }
            // Only these two switches are required; /retryspan and /licenseproxyurl are optional.
            if (!totalAgilityUrlFound)
            {
                throw new ArgumentException(Resources.NoTotalAgilityUrl);
            }
            if (!sessionIdFound)
            {
                throw new ArgumentException(Resources.NoSystemSessionId);
            }
        }

        /// <summary>
        /// Shows application command line help message.
        /// </summary>
        private static void ShowUsage()
        {
            Console.WriteLine(Environment.NewLine + Resources.CommandLineHelp);
        }

        /// <summary>
        /// Helper method for ParseCommandLine(.). Tries to get next value in arguments stream.
        /// </summary>
        /// <param name="args">Arguments.</param>
        /// <param name="index">Current index.</param>
        /// <returns>Argument value.</returns>
        private static String TryGetNextArg(String[] args, int index)
        {
            // moving on to the argument after current
            if (index + 1 < args.Length)
            {
                // argument for command line switch can not begin with "/"
                if (!args[index + 1].StartsWith("/", StringComparison.OrdinalIgnoreCase))
                {
                    return args[index + 1];
                }

                // The next argument starts with "/", so it is taken as another switch. For
                // example, "/totalagilityurl /systemsessionid x" fails on /totalagilityurl.
                throw new ArgumentException(String.Format(CultureInfo.CurrentCulture, Resources.NoValueForSwitch, args[index]), args[index]);
            }

            // The switch is the last argument, so it has no value.
            throw new ArgumentException(String.Format(CultureInfo.CurrentCulture, Resources.NoValueForSwitch, args[index]), args[index]);
        }
    }
}
